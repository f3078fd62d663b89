' A modal prompt that collects a category name and reports whether the user accepted it. Callers
' set CatName, call ShowDialog, then read OKCancel and CatName. The flag is reset to False on
' load, and only OK or Enter set it True, so closing the window any other way counts as cancel.
Imports System.Windows
Imports System.Windows.Input

Public Class CategoryPrompt
    Private boolOkCancelFlag As Boolean

    Public Property CatName As String
        Get
            ' Empty text returns Nothing, which the category window stores as DBNull instead of an
            ' empty string.
            If Len(txtCatName.Text) > 0 Then Return txtCatName.Text Else Return Nothing
        End Get
        Set(value As String)
            txtCatName.Text = value
        End Set
    End Property

    Public Property OKCancel As Boolean
        Get
            Return boolOkCancelFlag
        End Get
        Set(value As Boolean)
            boolOkCancelFlag = value
        End Set
    End Property

    Private Sub cmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click
        boolOkCancelFlag = True
        Me.Close()
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        boolOkCancelFlag = False
        txtCatName.Focus()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        boolOkCancelFlag = False
        Me.Close()
    End Sub

    Private Sub txtCatName_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles txtCatName.KeyDown
        ' Pressing Enter accepts the name, just like clicking OK.
        If e.Key = Key.Enter Then
            boolOkCancelFlag = True
            Me.Close()
        End If
    End Sub

    Private Sub winMain_ContentRendered(sender As Object, e As EventArgs) Handles winMain.ContentRendered
        ' Now that content is rendered, lock resolution to current window size
        SizeToContent = Windows.SizeToContent.Manual
        MinWidth = ActualWidth
        MinHeight = ActualHeight
        MaxHeight = ActualHeight             ' Lock to window size now that content is rendered
        ' Width is left unlocked, unlike height, and the column's width cap is lifted so it can
        ' widen with the window.
        Col1.MaxWidth = Double.PositiveInfinity
    End Sub
End Class
