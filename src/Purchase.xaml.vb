Imports System.Net
Imports System.ComponentModel
Imports System.Windows

Public Class Purchase

    ''' <summary>
    ''' Whitespace-separated tokens from the server, filled by worker_DoWork. Tokens 0 and 1 build
    ''' the price text, and tokens 2 to 5 are two URL and button-id pairs read by BuyNow_Click.
    ''' </summary>
    Private parts() As String
    Private worker As New BackgroundWorker
    ''' <summary>
    ''' Created once with the window and shared by worker_DoWork and Window_Closing, so closing can
    ''' Abort a GetResponse that is still blocked.
    ''' </summary>
    Dim request As WebRequest = WebRequest.Create("http://www.foodplanner.example/paypal/paypal_id.php")

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        txtPriceBox.Visibility = Visibility.Hidden
        txtBuyNowBox.Visibility = Visibility.Hidden

        ' CancelAsync in Window_Closing throws unless this is True.
        worker.WorkerSupportsCancellation = True 'must allow you to stop your thread!
        AddHandler worker.DoWork, AddressOf worker_DoWork
        AddHandler worker.RunWorkerCompleted, AddressOf worker_OnRunWorkerCompleted
        worker.RunWorkerAsync() 'run your worker 
    End Sub

    Private Sub worker_DoWork(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Dim response As WebResponse

        Try
            ' Runs on the background thread and blocks until the server answers or the request is
            ' aborted.
            response = request.GetResponse
        Catch ex As WebException
            ' Abort from Window_Closing ends up here with RequestCanceled, so the worker stops
            ' without showing an error.
            If ex.Status = WebExceptionStatus.RequestCanceled Then
                e.Cancel = True
                Return
            End If
            MsgBox("An error occurred loading the payment information. Please check your internet connection and try again!" & vbNewLine & vbNewLine & ex.Message, vbOKOnly + vbCritical, Title:="Connection Error")
            e.Cancel = True
            Return
        End Try

        ' The window may have started closing after the response arrived, so parsing is skipped.
        If worker.CancellationPending Then
            e.Cancel = True
            Return
        End If

        ' Get the stream containing content returned by the server.
        Dim dataStream As IO.Stream = response.GetResponseStream()
        ' Open the stream using a StreamReader for easy access.
        Dim reader As New IO.StreamReader(dataStream)
        ' Read the content.
        Dim responseFromServer As String = reader.ReadToEnd()

        ' Split() with no arguments splits on any whitespace, so a body like "$ 1999 a b c d"
        ' gives six tokens.
        parts = responseFromServer.Split()

        ' Clean up the streams.
        reader.Close()
        response.Close()
        dataStream.Close()
    End Sub

    Private Sub worker_OnRunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs)
        ' Both a connection error and a close request end here as Cancelled, and the window is
        ' closed.
        If e.Cancelled = True Then
            Me.Close()
            Return
        End If

        ' parts(1) holds the price in hundredths: "1999" becomes 19.99, which is appended to
        ' parts(0). Val gives 0 for text that is not numeric.
        txtPrice.Text = parts(0) & (CDbl(Val(parts(1))) / 100)
        txtLoadingText.Visibility = Visibility.Hidden
        ctlLoadingLoop.Visibility = Visibility.Collapsed
        txtPriceBox.Visibility = Visibility.Visible
        txtBuyNowBox.Visibility = Visibility.Visible
    End Sub

    Private Sub BuyNow_Click(sender As Object, e As RoutedEventArgs) Handles BuyNow.Click
        ' When txtTest is visible, the second pair is used (URL parts(4), id parts(5)). Otherwise
        ' parts(2) and parts(3) are used.
        Dim index As Integer = If(txtTest.Visibility = Visibility.Visible, 2, 0)
        Dim postData As String = "cmd=_s-xclick&hosted_button_id=" & parts(3 + index) & "&custom=" & TrialVersion.GetActivationID()

        Try
            browser.Navigate(parts(2 + index), "_blank", System.Text.Encoding.Default.GetBytes(postData), "")
        Catch ex As System.Runtime.InteropServices.COMException
            ' This one COM code gets a wait-and-retry message, and any other code shows its own
            ' text.
            If ex.HResult = -2147023706 Then
                MsgBox("A previous browser window hasn't completely shutdown yet. Please wait a few seconds and try again.", vbOKOnly + vbExclamation, "Browser Error")
            Else
                MsgBox("The following error occured opening the browser. Please try again." & vbNewLine & vbNewLine & ex.Message, vbOKOnly + vbExclamation, "Browser Error")
            End If
        End Try

    End Sub

    Private Sub uriFoodPlanner_RequestNavigate(sender As Object, e As Navigation.RequestNavigateEventArgs) Handles uriFoodPlanner.RequestNavigate
        ' Opens the link with the system's default handler.
        Process.Start(e.Uri.ToString())
    End Sub

    Private Sub uriEmail_RequestNavigate(sender As Object, e As Navigation.RequestNavigateEventArgs) Handles uriEmail.RequestNavigate
        Process.Start(e.Uri.ToString())
    End Sub

    Private Sub cmdActivate_Click(sender As Object, e As RoutedEventArgs) Handles cmdActivate.Click
        ' The purchase window closes before the code entry starts.
        Me.Close()
        TrialVersion.EnterCode()
    End Sub

    Private Sub Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs)
        ' CancelAsync only sets a flag. Abort breaks a blocked GetResponse, which then reports
        ' RequestCanceled.
        worker.CancelAsync()
        request.Abort()
    End Sub

    Private Sub Window_ContentRendered(sender As Object, e As EventArgs)
        ' Switching to Manual and pinning the min and max sizes to the rendered size keeps the
        ' window from being resized.
        Me.SizeToContent = SizeToContent.Manual
        Me.MinWidth = Me.ActualWidth
        Me.MinHeight = Me.ActualHeight
        Me.MaxWidth = Me.ActualWidth
        Me.MaxHeight = Me.ActualHeight
    End Sub

    Private Sub txtPurchase_MouseRightButtonUp(sender As Object, e As Input.MouseButtonEventArgs) Handles txtPurchase.MouseRightButtonUp
        ' Right-click toggles txtTest, which chooses the URL and button-id pair that BuyNow_Click
        ' posts.
        If txtTest.Visibility = Visibility.Visible Then
            txtTest.Visibility = Visibility.Hidden
        Else
            txtTest.Visibility = Visibility.Visible
        End If
    End Sub
End Class
