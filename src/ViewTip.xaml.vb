Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents

Public Class ViewTip
    Property stream As MemoryStream
    Private Sub cmdPrintTip_Click(sender As Object, e As RoutedEventArgs) Handles cmdPrintTip.Click
        'Print Tip
        Dim Printdialog As PrintDialog = New PrintDialog()
        If Printdialog.ShowDialog() = True Then
            Dim flow = New FlowDocument()
            ' ColumnWidth equal to the page width keeps the tip in a single column.
            flow.PageWidth = Printdialog.PrintableAreaWidth
            flow.ColumnWidth = Printdialog.PrintableAreaWidth
            flow.PageHeight = Printdialog.PrintableAreaHeight
            Dim range As TextRange = New TextRange(flow.ContentStart, flow.ContentEnd)
            ' The stream property is set from outside this page and must hold RTF. It is read from
            ' the start, so the tip prints again on a second try.
            stream.Position = 0
            range.Load(stream, DataFormats.Rtf)
            Dim paginator = DirectCast(flow, IDocumentPaginatorSource)
            Dim winTitle As String
            ' Used as the print job name, e.g. "FoodPlanner Tip (3 of 12)".
            winTitle = "FoodPlanner Tip (" & txtTip1.Text & " of " & txtTip2.Text & ")"
            Printdialog.PrintDocument(paginator.DocumentPaginator, winTitle)
        End If
    End Sub
End Class
