#!/usr/bin/env bash
# Builds src/, stubs/ and tests/, runs the tests under Mono with the xunit console runner and
# ends with one line "N passed, N failed". Run from anywhere: bash tests/run.sh
set -u
cd "$(dirname "$0")/.."
dotnet build tests/belsavex.Tests.vbproj -nologo -v q || exit 1

out=tests/bin/Debug/net48
# System.Data.SQLite loads the native e_sqlite3 from beside the test assembly.
case "$(uname -m)" in
  aarch64|arm64) rid=linux-arm64 ;;
  *) rid=linux-x64 ;;
esac
cp "$out/runtimes/$rid/native/libe_sqlite3.so" "$out/" || exit 1

packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: *//')
runner="$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
rm -f "$out/results.xml"
# No display (MsgBox must not wait for one) and no MONO_IOMAP (SQLite's own open would not follow it).
env -u DISPLAY -u MONO_IOMAP mono "$runner" "$out/belsavex.Tests.dll" -noshadow -xml "$out/results.xml"
rc=$?

[ -f "$out/results.xml" ] || { echo "0 passed, 1 failed"; exit 1; }
passed=$(grep -o ' passed="[0-9]*"' "$out/results.xml" | head -n 1 | tr -dc 0-9)
failed=$(grep -o ' failed="[0-9]*"' "$out/results.xml" | head -n 1 | tr -dc 0-9)
echo "${passed:-0} passed, ${failed:-0} failed"
[ "$rc" -eq 0 ] && [ "${failed:-1}" -eq 0 ] && [ "${passed:-0}" -gt 0 ]
