' Stand-in for LiveCharts.Wpf's LineSeries: holds the title, points and look (font, point size,
' line thickness) of one line of a chart. Draws nothing.

Imports System.Windows.Controls

Namespace LiveCharts.Wpf

    Public Class LineSeries
        Inherits Control
        Implements ISeriesView

        Public Property Title As String Implements ISeriesView.Title

        Public Property Values As IChartValues Implements ISeriesView.Values

        Public Property PointGeometrySize As Double

        Public Property StrokeThickness As Double

    End Class

End Namespace
