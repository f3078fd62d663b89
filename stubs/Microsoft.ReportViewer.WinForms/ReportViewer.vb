' Stand-in for the WinForms ReportViewer: a plain control holding its LocalReport, display mode
' and zoom. It renders no report.

Imports System.Windows.Forms

Namespace Microsoft.Reporting.WinForms

    Public Enum DisplayMode
        Normal
        PrintLayout
    End Enum

    Public Enum ZoomMode
        Percent
        PageWidth
        FullPage
    End Enum

    Public Class ReportViewer
        Inherits Control

        Public ReadOnly Property LocalReport As New LocalReport()

        Public ReadOnly Property DisplayMode As DisplayMode = DisplayMode.Normal

        Public Property ZoomMode As ZoomMode = ZoomMode.Percent

        Public Property ZoomPercent As Integer = 100

        ''' <summary>Drops the report and its data sources.</summary>
        Public Sub Reset()
            _LocalReport = New LocalReport()
        End Sub

        Public Sub SetDisplayMode(mode As DisplayMode)
            _DisplayMode = mode
        End Sub

        Public Sub RefreshReport()
        End Sub

    End Class

End Namespace
