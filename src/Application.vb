''' <summary>
''' Handles unhandled UI-thread exceptions by gathering the message of each nested exception into
''' one dialog, optionally showing the stack trace, then marking the exception handled and shutting
''' the application down. It also exposes assembly metadata for the running executable through a
''' read-only property.
''' </summary>
Class Application

    ' Application-level events, such as Startup, Exit, and DispatcherUnhandledException
    ' can be handled in this file.

    Private Sub Application_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs)

        'Retrieve exception and exception message
        '---------------------------------------
        Dim ex As Exception = e.Exception
        Dim strMsg As String = ""

        ' Walks the InnerException chain from outermost to innermost, putting each message on its
        ' own line, so a wrapped root cause is still shown.
        Do While ex IsNot Nothing
            strMsg = strMsg & ex.Message & vbNewLine
            ex = ex.InnerException
        Loop

        'Issue message box
        '-----------------
        If MsgBox("The following error has occured: " & e.Exception.GetType.ToString & vbCrLf & vbCrLf & strMsg & vbCrLf & "Would you like to view the Stack Trace?", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkCancel, "Application Error") = MsgBoxResult.Ok Then
            ' Shown only when the user answers OK; Cancel goes straight to shutdown.
            MsgBox(e.Exception.StackTrace)
        End If

        ' Marking it handled stops the default crash handling, so the explicit Shutdown is what
        ' ends the process.
        e.Handled = True
        Application.Current.Shutdown()

    End Sub

    <System.Diagnostics.DebuggerHidden()>
    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            ' A new AssemblyInfo is built on every read.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
