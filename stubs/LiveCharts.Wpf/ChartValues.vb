' Stand-in for LiveCharts' ChartValues(Of T) and IChartValues: the points of a series, an
' observable list built empty or from the values given.

Imports System.Collections
Imports System.Collections.Generic
Imports System.Collections.ObjectModel

Namespace LiveCharts

    ''' <summary>The points of a series, whatever their type.</summary>
    Public Interface IChartValues
        Inherits IList
    End Interface

    Public Class ChartValues(Of T)
        Inherits ObservableCollection(Of T)
        Implements IChartValues

        Public Sub New()
        End Sub

        Public Sub New(values As IEnumerable(Of T))
            MyBase.New(values)
        End Sub

    End Class

End Namespace
