' Stand-in for the Extended WPF Toolkit's IntegerUpDown: a text box holding a whole number
' (Integer?) in Value, with Minimum.

Namespace Xceed.Wpf.Toolkit

    Public Class IntegerUpDown
        Inherits NumericUpDown(Of Integer)

        Protected Overrides Function TryParseValue(text As String, ByRef result As Integer) As Boolean
            Return Integer.TryParse(text, result)
        End Function

    End Class

End Namespace
