' Scales the window's MainGrid by the saved layout size divided by the main window's DPI factor,
' then, unless the window sizes to content, sets its size and minimum size from the "width,height"
' in its Tag.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class LayoutSize

    Public Sub Update(w As Window)
        Dim mainGrid As Grid = w.FindName("MainGrid")
        Dim dpiInfo As Matrix = PresentationSource.FromVisual(Application.Current.MainWindow).CompositionTarget.TransformToDevice
        Dim layoutSize As Double = My.Settings.LayoutSize
        ' Dividing by the DPI factor cancels system scaling: layout size 1.5 at 150% DPI, where
        ' M11 is 1.5, gives a scale of 1.0.
        Dim t As New ScaleTransform(layoutSize / dpiInfo.M11, layoutSize / dpiInfo.M22)
        mainGrid.LayoutTransform = t

        If w.SizeToContent <> SizeToContent.WidthAndHeight Then
            Dim wh() As String = Split(w.Tag, ",")
            Dim tw As Double = CDbl(wh(0))
            Dim th As Double = CDbl(wh(1))

            w.MinWidth = tw * (layoutSize / dpiInfo.M11)
            w.Width = tw * (layoutSize / dpiInfo.M11)
            w.MinHeight = th * (layoutSize / dpiInfo.M22)
            w.Height = th * (layoutSize / dpiInfo.M22)
        End If


    End Sub

End Class
