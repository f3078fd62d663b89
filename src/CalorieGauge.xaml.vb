Imports System.Windows

Public Class CalorieGauge
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Sub Update_Gauge(dblCalExcess As Double)
        If dblCalExcess < -1000 Then dblCalExcess = -1000     ' Trap limits
        If dblCalExcess > 1000 Then dblCalExcess = 1000
        ' Maps -1000..+1000 to 2..147 pixels; 0 gives 74.5, which CType rounds to 74.
        Dim lngPosition As Integer = CType((dblCalExcess + 1000) * 0.0725 + 2, Integer)
        ProgNeedle.Margin = New Thickness(lngPosition, 0, 0, 0)        ' Adjust the graph
    End Sub
End Class
