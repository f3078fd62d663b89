' Stand-in for LiveCharts.Wpf's CartesianChart: holds the series, the X and Y axes, the legend
' place and the animation speed it is given. Draws nothing.

Imports System.Windows.Controls

Namespace LiveCharts.Wpf

    Public Class CartesianChart
        Inherits UserControl

        Public Property Series As SeriesCollection = New SeriesCollection()

        ' The XAML adds its Axis elements to these.
        Public Property AxisX As AxesCollection = New AxesCollection()

        Public Property AxisY As AxesCollection = New AxesCollection()

        Public Property LegendLocation As LegendLocation = LegendLocation.None

        Public Property AnimationsSpeed As TimeSpan

    End Class

End Namespace
