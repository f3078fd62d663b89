' Exposes application settings as a read-only Settings property in the My namespace, which hands
' back MySettings.Default.
Option Strict On
Option Explicit On


Namespace My

    ''' <summary>
    ''' HideModuleName lets callers write My.Settings without naming MySettingsProperty.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.belsavex.My.MySettings
            Get
                ' No instance is created or cached here; each read defers to Default.
                Return Global.belsavex.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
