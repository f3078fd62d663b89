' Stand-in for LiveCharts.Wpf's Axis and AxesCollection: an axis holds its title and the labels
' it would write along itself; a chart's AxisX and AxisY are collections of them, so the XAML
' can list axes as property elements.

Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Windows

Namespace LiveCharts.Wpf

    Public Class Axis
        Inherits FrameworkElement

        Public Property Title As String

        Public Property Labels As IList(Of String)

    End Class

    Public Class AxesCollection
        Inherits ObservableCollection(Of Axis)
    End Class

End Namespace
