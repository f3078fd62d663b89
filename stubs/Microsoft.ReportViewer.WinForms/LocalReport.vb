' Stand-in for the ReportViewer's LocalReport: holds the name of the embedded report definition
' (.rdlc) and the data sources given to it. Renders nothing.

Namespace Microsoft.Reporting.WinForms

    Public Class LocalReport

        Public Property ReportEmbeddedResource As String

        Public ReadOnly Property DataSources As New ReportDataSourceCollection()

    End Class

End Namespace
