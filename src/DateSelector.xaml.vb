' Dialog in which the user adjusts a start date and an end date. SetDates seeds both before the
' dialog is shown, OKCancel tells the caller which button closed it, and OK restores any date the
' user cleared. After the first render the window is fixed at its measured size.
Imports System.Windows

Public Class DateSelector

    Public Property OKCancel As Boolean

    Private startdate2 As Date
    Private lastdate2 As Date

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Keeps copies of both dates so cmdOK_Click can put back a value the user cleared.
    ''' </summary>
    Sub SetDates(startdate As Date, lastdate As Date)
        ctlStartDate.Value = startdate
        ctlLastDate.Value = lastdate
        startdate2 = startdate
        lastdate2 = lastdate
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As RoutedEventArgs) Handles cmdOK.Click

        OKCancel = True

        If IsNothing(ctlStartDate.Value) Then
            ctlStartDate.Value = startdate2
        End If
        If IsNothing(ctlLastDate.Value) Then
            ctlLastDate.Value = lastdate2
        End If
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click

        OKCancel = False
        Me.Close()

    End Sub

    Private Sub Window_ContentRendered(sender As Object, e As EventArgs)
        ' Set the Window Sizing.
        Me.SizeToContent = System.Windows.SizeToContent.Manual

        ' Setting the minimum and maximum to the current size stops the user from resizing the
        ' window.
        Me.MinWidth = Me.ActualWidth
        Me.MinHeight = Me.ActualHeight
        Me.MaxWidth = Me.ActualWidth
        Me.MaxHeight = Me.ActualHeight

    End Sub

End Class
