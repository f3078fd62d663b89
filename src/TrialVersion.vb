' Decides whether the program runs as a trial, how many of its 30 days remain, and shows the
' purchase and code-entry dialogs. CheckTrial compares the stored activation code with the last
' six characters of a hardware ID. It keeps first- and last-run dates in user settings and sets
' the shared IsTrial and DaysLeft properties. EnterCode calls CheckTrial after its dialog closes,
' so those properties and the main page's trial banner reflect a newly entered code.
Option Explicit On
Imports System.Windows
Imports System.Net.NetworkInformation
Imports System.IO.Path

Module TrialVersion

    Public Property DaysLeft As Integer
    Public Property IsTrial As Boolean

    Public Sub CheckTrial()
        ' Only the first row of the Config table is read, so that table must hold at least one
        ' row.
        Dim config As DataRow = Data_Plans.Dataset.Tables("Config").Rows(0)
        Dim ActivationCode As String = ""
        Dim ActivationID As String = GetActivationID()

        If Not IsDBNull(config("ActivationCode")) Then
            ActivationCode = config("ActivationCode")
        End If

        ' A null column leaves the code empty, and any code not equal to the hardware-derived ID
        ' keeps trial mode.
        If ActivationCode = ActivationID Then
            IsTrial = False
        Else
            IsTrial = True
        End If

        ' A setting of zero means no date is stored yet; dates are kept as DateTime.ToBinary
        ' values.
        If My.Settings.FirstRun = 0 Then
            My.Settings.FirstRun = DateTime.Today.ToBinary
        End If

        If My.Settings.LastRun = 0 Then
            My.Settings.LastRun = DateTime.Today.ToBinary
        End If

        ' A last-run date later than today means the clock went back, so the trial ends at once
        ' and LastRun is left unchanged.
        If DateTime.FromBinary(My.Settings.LastRun) > DateTime.Today Then
            DaysLeft = 0
        Else
            ' DateDiff gives FirstRun minus today in days; a first run 10 days ago gives -10 + 30
            ' = 20.
            DaysLeft = DateDiff(DateInterval.Day, Date.Today, DateTime.FromBinary(My.Settings.FirstRun)) + 30

            If DaysLeft < 0 Then DaysLeft = 0
            My.Settings.LastRun = DateTime.Today.ToBinary

        End If

        My.Settings.Save()

    End Sub

    Public Function GetActivationID() As String

        UniqueHardwareID.UseMACAddress = False
        Return Strings.Right(UniqueHardwareID.CalculateHardwareID(), 6)

    End Function

    Public Sub EndOfTrial()
        MsgBox("The 30-Day trial period as expired. To unlock belsavex to the full version, please purchase an activation code.", MsgBoxStyle.Exclamation, "Trial Expiration")

        Dim ShopWindow As New Purchase
        Dim MainApp As MainWindow = CType(Application.Current.MainWindow, MainWindow)
        ShopWindow.Owner = MainApp
        ShopWindow.WindowStartupLocation = WindowStartupLocation.CenterOwner

        'Resize window
        Dim WindowSize As New LayoutSize
        WindowSize.Update(ShopWindow)

        ShopWindow.ShowDialog()
    End Sub

    Public Sub TrialWarning()
        MsgBox("During the 30-Day trial period, you may only enter up to 10 journal entries. To unlock belsavex to the full version, please purchase an activation code.", MsgBoxStyle.Exclamation, "Trial Version")

        Dim ShopWindow As New Purchase
        Dim MainApp As MainWindow = CType(Application.Current.MainWindow, MainWindow)
        ShopWindow.Owner = MainApp
        ShopWindow.WindowStartupLocation = WindowStartupLocation.CenterOwner

        'Resize window
        Dim WindowSize As New LayoutSize
        WindowSize.Update(ShopWindow)

        ShopWindow.ShowDialog()
    End Sub

    Public Sub EnterCode()
        Dim EnterWindow As New EnterCode
        Dim MainApp As MainWindow = CType(Application.Current.MainWindow, MainWindow)
        EnterWindow.Owner = MainApp
        EnterWindow.WindowStartupLocation = WindowStartupLocation.CenterOwner

        Dim WindowSize As New LayoutSize
        WindowSize.Update(EnterWindow)

        EnterWindow.ShowDialog()

        'Hide Buy Button if Activation Code was successfully entered
        Call CheckTrial()

        ' The CheckTrial call above refreshed IsTrial and DaysLeft from the stored code, so the
        ' banner follows whatever the dialog left in Config.
        If IsTrial = True Then
            MainApp.page1.borderTrial.Visibility = Visibility.Visible
            MainApp.page1.txtDaysLeft.Text = DaysLeft
        Else
            MainApp.page1.borderTrial.Visibility = Visibility.Hidden
            MainApp.FramePage.Content = MainApp.page1
        End If
    End Sub
End Module
