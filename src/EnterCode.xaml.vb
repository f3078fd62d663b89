Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input

Public Class EnterCode
    Private boolInternetError As Boolean
    Private strECode As String
    Private strParts() As String
    Public Property ActivationSuccessful As Boolean
    Private worker As New BackgroundWorker
    Private request As Net.WebRequest
    Private Sub winMain_Loaded(sender As Object, e As RoutedEventArgs) Handles winMain.Loaded
        'Clear out the text box, set focus to the text box,
        'and set the loading indicator to invisible
        txtCode.Text = ""
        txtCode.Focus()
        ActivationSuccessful = False
        ctlLoadingLoop.Visibility = Visibility.Collapsed

        'Set up the background worker fields
        worker.WorkerSupportsCancellation = True
        AddHandler worker.DoWork, AddressOf worker_DoWork
        AddHandler worker.RunWorkerCompleted, AddressOf worker_OnRunWorkerCompleted
    End Sub
    Private Sub worker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        'Building the web request and pass to the web method
        request = Net.WebRequest.Create("https://www.activation-vendor.example/paypal/paypal_ec.php")
        request.Method = "POST"
        Dim strPost As String = "code=YOUR_ACCESS_CODE&strECode=" + strECode
        Dim bytePost As Byte() = Text.Encoding.UTF8.GetBytes(strPost)
        request.ContentType = "application/x-www-form-urlencoded"
        request.ContentLength = bytePost.Length
        Dim response As Net.WebResponse
        Dim dataStream As IO.Stream
        Dim reader As IO.StreamReader
        Dim responseFromServer As String
        Try
            Dim requestStream As IO.Stream = request.GetRequestStream
            requestStream.Write(bytePost, 0, bytePost.Length)
            requestStream.Close()
            response = request.GetResponse()
        Catch exw As Net.WebException
            If exw.Status = Net.WebExceptionStatus.RequestCanceled Then
                e.Cancel = True
            Else
                MsgBox("An error occurred verifying the emergency code. Please check your internet connection and try again!" + vbCrLf + vbCrLf + exw.Message, MsgBoxStyle.Critical, "Connection Error")
                boolInternetError = True
            End If
            Exit Sub
        End Try

        'This is the async worker checking if the cancellation has
        'been called
        If worker.CancellationPending Then
            e.Cancel = True
            Exit Sub
        End If


        'Process the response from the website
        dataStream = response.GetResponseStream
        reader = New IO.StreamReader(dataStream)
        responseFromServer = reader.ReadToEnd

        'Split it at whitespace such as newlines or carriage returns
        strParts = responseFromServer.Split()
        reader.Close()
        response.Close()
        dataStream.Close()
    End Sub
    Private Sub worker_OnRunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs)
        If e.Cancelled = True Then
            Close()
            Exit Sub
        End If

        'This is the completed event handler sent here after
        'the background worker passes it back when it has completed.
        ctlLoadingLoop.Visibility = Visibility.Collapsed
        cmdOK.IsEnabled = True
        If boolInternetError Then
            txtLabel.Text = "Enter Activation Code"
            txtCode.Text = ""
            txtCode.Focus()
            Exit Sub
        End If

        'Now check the results. If no internet error was noted
        'we compare the request with the response lines and
        'if there are any matches, the purchase was indeed
        'validated.
        Dim boolValidated As Boolean = False
        For Each strPart In strParts
            If strECode = strPart Then
                'There is a match, so show this to the user
                txtCode.Text = TrialVersion.GetActivationID()
                txtCode.FontWeight = FontWeights.Bold
                txtCode.BorderThickness = New Thickness(0)
                txtCode.Background = Nothing
                txtCode.IsReadOnly = True
                txtLabel.Text = "Here is your Activation Code..."
                boolValidated = True
            End If
        Next
        If Not boolValidated Then
            'No validation was found so reset for another try
            txtLabel.Text = "Enter Activation Code"
            txtCode.Text = ""
            txtCode.Focus()
        End If
    End Sub
    Private Sub cmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click
        'Simulate the Enter Key
        CheckCode()
    End Sub
    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        'Escape key pressed, close the form
        Close()
    End Sub
    Private Sub txtCode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtCode.KeyDown
        'Trap for the Enter Key
        If e.Key = Key.Enter Then
            CheckCode()
        End If
    End Sub

    Private Sub CheckCode()
        'Check the code entered
        Dim strCode As String = txtCode.Text
        If Len(strCode) > 0 Then
            'See if they want an activation code, this is only available to the 
            'website in a REST file in real time. Support only...
            If strCode.Substring(0, 1) = "+" Then
                If worker.IsBusy Then
                    Exit Sub
                End If
                'See if we can get one but firstly we have to have one
                'Extract the paypay code for this activation
                ctlLoadingLoop.Visibility = Visibility.Visible
                txtLabel.Text = "Obtaining Activation Code..."
                cmdOK.IsEnabled = False

                Me.strECode = strCode.Substring(1, Len(strCode) - 1)
                boolInternetError = False
                worker.RunWorkerAsync()
                Exit Sub
            End If
        End If

        Dim strECode As String = TrialVersion.GetActivationID()
        If strCode = strECode Then
            Data_Plans.Dataset.Tables("Config").Rows(0).Item("ActivationCode") = strECode
            MsgBox("FoodPlanner successfully activated!", MsgBoxStyle.Exclamation, "Activation")
            ActivationSuccessful = True
            Close()
        Else
            MsgBox("Invalid Code! Please try again.", MsgBoxStyle.Critical, "Activation")
            txtCode.Text = ""
            txtCode.Focus()
        End If
    End Sub

    Private Sub winMain_ContentRendered(sender As Object, e As EventArgs) Handles winMain.ContentRendered
        'Code to resize the window to suit its contents and then 
        'seal its minimum size to that of its own contents at the time of sizing.
        SizeToContent = SizeToContent.Manual
        MinWidth = ActualWidth
        MinHeight = ActualHeight
        MaxHeight = ActualHeight
        Col1.MaxWidth = Double.PositiveInfinity
    End Sub

    Private Sub winMain_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles winMain.Closing
        'Ensure that the background worker is cancelled on window closures
        worker.CancelAsync()
        If Not IsNothing(request) Then
            request.Abort()
        End If
    End Sub
End Class
