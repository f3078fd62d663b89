' Stand-in for the Extended WPF Toolkit's CalculatorUpDown: a text box holding a Decimal? in
' Value, with Minimum. IsOpen opens the real control's calculator pop-up; here it only holds the
' flag.

Namespace Xceed.Wpf.Toolkit

    Public Class CalculatorUpDown
        Inherits NumericUpDown(Of Decimal)

        Public Property IsOpen As Boolean

        Protected Overrides Function TryParseValue(text As String, ByRef result As Decimal) As Boolean
            Return Decimal.TryParse(text, result)
        End Function

    End Class

End Namespace
