' Stand-in for LiveCharts' SeriesCollection and ISeriesView: the series a chart shows, each
' with a title and its points.

Imports System.Collections.ObjectModel

Namespace LiveCharts

    ''' <summary>One series of a chart.</summary>
    Public Interface ISeriesView
        Property Title As String
        Property Values As IChartValues
    End Interface

    Public Class SeriesCollection
        Inherits ObservableCollection(Of ISeriesView)
    End Class

End Namespace
