' Stand-in for the ReportViewer's ReportDataSource: a named set of rows (a DataView or DataTable)
' handed to a report; the name matches a dataset of the report definition.

Imports System.Collections.ObjectModel

Namespace Microsoft.Reporting.WinForms

    Public Class ReportDataSource

        Public Property Name As String

        Public Property Value As Object

    End Class

    Public Class ReportDataSourceCollection
        Inherits Collection(Of ReportDataSource)
    End Class

End Namespace
