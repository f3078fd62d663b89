Imports System.Data.SQLite
Imports Microsoft.Win32
Imports System.IO
Imports System.IO.Compression
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Markup

Public Class MainWindow
    Inherits Window

    Public page1 As Welcome
    Public page2 As Journal
    Public page3 As Page3

    Private Sub tbToolBar_Loaded(sender As Object, e As RoutedEventArgs) Handles tbToolBar.Loaded

    End Sub

    Private Sub FoodPlannerMain_Loaded(sender As Object, e As RoutedEventArgs) Handles FoodPlannerMain.Loaded

        'Set application Language for Spell check to current culture
        Language = XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.Name)

        'Change Layout size to custom settings
        Dim LayoutSize As New LayoutSize
        ' Every window is passed through LayoutSize.Update before it is shown, so it opens at the
        ' saved scale.
        LayoutSize.Update(Me)

        'Display Welcome page upon loading application
        page1 = New Welcome()
        FramePage.Content = page1

        'Set Layout Size Marker
        Select Case My.Settings.LayoutSize
            ' 1.25 and 1.5 are exact in binary, so these equality cases match the values saved by
            ' the Level handlers. Any other stored value leaves the markers as declared in XAML.
            Case 1
                picLevel1.Visibility = Visibility.Visible
                picLevel2.Visibility = Visibility.Hidden
                picLevel3.Visibility = Visibility.Hidden

            Case 1.25
                picLevel1.Visibility = Visibility.Hidden
                picLevel2.Visibility = Visibility.Visible
                picLevel3.Visibility = Visibility.Hidden

            Case 1.5
                picLevel1.Visibility = Visibility.Hidden
                picLevel2.Visibility = Visibility.Hidden
                picLevel3.Visibility = Visibility.Visible

        End Select

        'Set Tips Display size
        picShowTips.Visibility = My.Settings.TipsVisibility

    End Sub


    Private Sub cmdMainOverView_Click(sender As Object, e As RoutedEventArgs) Handles cmdMainOverView.Click
        FramePage.Content = page1

    End Sub

    Private Sub cmdPlanJournal_Click(sender As Object, e As RoutedEventArgs) Handles cmdPlanJournal.Click

        'Check Trial Version Time limit
        If TrialVersion.IsTrial And TrialVersion.DaysLeft = 0 Then
            TrialVersion.EndOfTrial()
            Return
        End If

        'Proceed if not in Trial mode
        'Check if there is a current plan page
        If IsNothing(page2) Then
            Msgbox_NoCurrentPlan()
            Return

        End If

        FramePage.Content = page2

    End Sub

    Private Sub cmdAddNewPlan_Click(sender As Object, e As RoutedEventArgs) Handles cmdAddNewPlan.Click

        'Check Trial Version Time limit
        If TrialVersion.IsTrial And TrialVersion.DaysLeft = 0 Then
            TrialVersion.EndOfTrial()
            Return
        End If

        'Proceed if not in Trial mode
        'Transfer user to Journal page.
        If page1.Open_Add_PlanWizard Then
            FramePage.Content = page1

        End If

    End Sub

    Private Sub cmdEditCurrentPlan_Click(sender As Object, e As RoutedEventArgs) Handles cmdEditCurrentPlan.Click

        'Check Trial Version Time limit
        If TrialVersion.IsTrial And TrialVersion.DaysLeft = 0 Then
            TrialVersion.EndOfTrial()
            Return
        End If

        'Proceed if not in Trial mode
        'Check if there is a current plan page
        If IsNothing(page2) Then
            Msgbox_NoCurrentPlan()
            Return
        End If

        'Transfer user to Journal page.
        page1.Open_Edit_Planwizard()

    End Sub

    Private Sub cmdDeleteCurrentPlan_Click(sender As Object, e As RoutedEventArgs) Handles cmdDeleteCurrentPlan.Click

        'Check Trial Version Time limit
        If TrialVersion.IsTrial And TrialVersion.DaysLeft = 0 Then
            TrialVersion.EndOfTrial()
            Return
        End If

        'Proceed if not in Trial mode
        'Check if there is a current plan page
        If IsNothing(page2) Then
            Msgbox_NoCurrentPlan()
            Return
        End If

        'Delete selected plan 
        page1.Delete_Plan()

    End Sub

    Private Sub cmdImportPlan_Click(sender As Object, e As RoutedEventArgs) Handles cmdImportPlan.Click

        'Check Trial Version Time limit
        If TrialVersion.IsTrial And TrialVersion.DaysLeft = 0 Then
            TrialVersion.EndOfTrial()
            Return
        End If

        'Proceed if not in Trial mode
        Dim ImportDiet As New ImportDietPlan
        ImportDiet.Owner = Me  'Change Owner so that can't click on main page
        ImportDiet.WindowStartupLocation = WindowStartupLocation.CenterOwner

        'Change Layout size
        Dim LayoutSize As New LayoutSize
        LayoutSize.Update(ImportDiet)

        ImportDiet.ShowDialog()

    End Sub

    Private Sub cmdMealsRecipes_Click(sender As Object, e As RoutedEventArgs) Handles cmdMealsRecipes.Click

        'Check Trial Version Time limit
        If TrialVersion.IsTrial And TrialVersion.DaysLeft = 0 Then
            TrialVersion.EndOfTrial()
            Return
        End If

        'Proceed if not in Trial mode
        If IsNothing(page3) Then
            ' The Recipes page is created once and reused, so its state persists between visits
            ' until backup or restore clears it.
            page3 = New Page3
        End If
        FramePage.Content = page3

    End Sub

    Private Sub Update_UserDatabases()

    End Sub

    Sub Msgbox_NoCurrentPlan()

        MsgBox("There is no currently selected plan." & vbCrLf &
               "Select a plan from the list or create a new plan.", vbExclamation, "No Current Plan")

        ' After the warning, the user is always sent back to the Welcome page.
        FramePage.Content = page1

    End Sub

    Private Sub cmdDailySummary_Click(sender As Object, e As RoutedEventArgs) Handles cmdDailySummary.Click

        'Check if there is a current plan page
        If IsNothing(page2) Then
            Msgbox_NoCurrentPlan()
            Return
        End If

        'Open dialog window to select dates for report
        Dim DateSelector As New DateSelector
        DateSelector.SetDates(page1.FirstDate, page1.LastDate)
        DateSelector.txtReportName.Text = "Daily Summary Report"
        DateSelector.Owner = Me  'Change Owner so that can't click on main page
        DateSelector.WindowStartupLocation = WindowStartupLocation.CenterOwner

        'Change Layout size
        Dim LayoutSize As New LayoutSize
        LayoutSize.Update(DateSelector)

        DateSelector.ShowDialog()

        'open report and pass date range to report
        If DateSelector.OKCancel Then
            Dim datefirst As DateTime = DateSelector.ctlStartDate.Value
            Dim datelast As DateTime = DateSelector.ctlLastDate.Value

            'Get basic info for current plan for first page of report
            Dim TableCurrentPlan = GetCurrentPlan(datefirst, datelast)

            'Open Daily Summary Report
            Dim DailySummaryReport As New DailySummaryReport
            DailySummaryReport.Load_Report(Data_User.Connection, TableCurrentPlan, datefirst, datelast, DateSelector.ticExclude.IsChecked)
            DailySummaryReport.Owner = Me
            DailySummaryReport.WindowStartupLocation = WindowStartupLocation.CenterOwner
            ' Reports open modeless, so several can stay open. As owned windows, they close with
            ' the main window.
            DailySummaryReport.Show()

        End If

    End Sub

    Private Sub cmdWeeklySummary_Click(sender As Object, e As RoutedEventArgs) Handles cmdWeeklySummary.Click

        'Check if there is a current plan page
        If IsNothing(page2) Then
            Msgbox_NoCurrentPlan()
            Return
        End If

        'Open dialog window to select dates for report
        Dim DateSelector As New DateSelector
        DateSelector.SetDates(page1.FirstDate, page1.LastDate)
        DateSelector.txtReportName.Text = "Weekly Summary Report"
        DateSelector.Owner = Me
        DateSelector.WindowStartupLocation = WindowStartupLocation.CenterOwner

        'Change Layout size
        Dim LayoutSize As New LayoutSize
        LayoutSize.Update(DateSelector)

        DateSelector.ShowDialog()

        'open report and pass date range to report
        If DateSelector.OKCancel Then

            Dim datefirst As DateTime = DateSelector.ctlStartDate.Value
            Dim datelast As DateTime = DateSelector.ctlLastDate.Value

            'Get basic info for first page of report
            Dim TableCurrentPlan = GetCurrentPlan(datefirst, datelast)

            'Open Weekly Summary Report
            Dim WeeklySummaryReport As New WeeklySummaryReport
            ' The last argument is the weekday of the plan's first date (VB Weekday, Sunday = 1),
            ' not of the chosen report start date.
            WeeklySummaryReport.Load_Report(Data_User.Connection, TableCurrentPlan, datefirst, datelast, DateSelector.ticExclude.IsChecked, Weekday(page1.FirstDate))
            WeeklySummaryReport.Owner = Me
            WeeklySummaryReport.WindowStartupLocation = WindowStartupLocation.CenterOwner
            WeeklySummaryReport.Show()

        End If

    End Sub

    ''' <summary>
    ''' Builds the single-row CurrentPlan table shown on the first page of both summary reports.
    ''' Values come from the Welcome page and from DailySum rows within the date range.
    ''' </summary>
    Private Function GetCurrentPlan(datefirst As Date, datelast As Date) As DataTable

        Dim TableCurrentPlan As New DataTable
        TableCurrentPlan.TableName = "CurrentPlan"
        TableCurrentPlan.Columns.Add("PlanName", Type.GetType("System.String"))
        TableCurrentPlan.Columns.Add("PlanDesc", Type.GetType("System.String"))
        TableCurrentPlan.Columns.Add("FullName", Type.GetType("System.String"))
        TableCurrentPlan.Columns.Add("ActivityLevel", Type.GetType("System.String"))
        TableCurrentPlan.Columns.Add("FirstDate", Type.GetType("System.String"))
        TableCurrentPlan.Columns.Add("LastDate", Type.GetType("System.String"))
        TableCurrentPlan.Columns.Add("TotalDays", Type.GetType("System.String"))
        TableCurrentPlan.Columns.Add("PlannedDays", Type.GetType("System.Double"))
        TableCurrentPlan.Columns.Add("MaxCals", Type.GetType("System.Double"))
        TableCurrentPlan.Columns.Add("AvgCals", Type.GetType("System.Double"))
        TableCurrentPlan.Columns.Add("ratioProtein", Type.GetType("System.Double"))
        TableCurrentPlan.Columns.Add("ratioCarbs", Type.GetType("System.Double"))
        TableCurrentPlan.Columns.Add("ratioFat", Type.GetType("System.Double"))
        TableCurrentPlan.Columns.Add("ratioAlcohol", Type.GetType("System.Double"))

        'Create Table records with the first page information
        Dim CurrentPlanRow As DataRow = TableCurrentPlan.NewRow
        CurrentPlanRow("PlanName") = page1.cbPlans.Text
        CurrentPlanRow("PlanDesc") = page1.txtPlanDesc.Text
        CurrentPlanRow("FullName") = page1.txtFullName.Text
        CurrentPlanRow("ActivityLevel") = page1.txtActivityLevel.Text
        ' Both bounds are written at midnight in sortable yyyy-MM-dd form, and both filters are
        ' inclusive.
        Dim SQLDateFormat As String = "yyyy-MM-dd 00:00:00"

        Dim AvgCals As Double
        Dim DaysPlanned As Double
        Dim TotalDays As Double

        Dim TableDailySum As DataTable = Data_User.Dataset.Tables("DailySum")
        Dim TableOptions As DataTable = Data_User.Dataset.Tables("Options")
        ' The count is inclusive. For example, 1 to 10 Jan gives 10 days.
        TotalDays = DateDiff(DateInterval.Day, datefirst, datelast) + 1

        'Get average cals in selected range
        DaysPlanned = TableDailySum.Compute("Count(Day_ID)", "SumCals IS NOT NULL AND (DayDate >= '" & datefirst.ToString(SQLDateFormat) & "') AND (DayDate <= '" & datelast.ToString(SQLDateFormat) & "')")
        ' With no planned days the average is 0, which avoids a division by zero.
        If DaysPlanned = 0 Then
            AvgCals = 0
        Else
            ' Example: planned days of 1800, 2000 and 2200 give 6000 / 3 = 2000. Math.Round rounds
            ' midpoints to even, so 2000.5 becomes 2000.
            AvgCals = Math.Round(TableDailySum.Compute("Sum(SumCals)", "(SumCals IS NOT NULL) AND (DayDate >= '" & datefirst.ToString(SQLDateFormat) & "') AND (DayDate <= '" & datelast.ToString(SQLDateFormat) & "')") / DaysPlanned)

        End If

        CurrentPlanRow("FirstDate") = datefirst.ToLongDateString()
        CurrentPlanRow("LastDate") = datelast.ToLongDateString
        ' Example: 17 days gives "17 (2 weeks and 3 days)".
        CurrentPlanRow("TotalDays") = TotalDays & " (" & Int(TotalDays / 7) & " weeks and " & TotalDays - Int(TotalDays / 7) * 7 & " days)"
        CurrentPlanRow("PlannedDays") = DaysPlanned
        ' The column is typed Double, so txtMaxCals must hold text that converts to a number.
        CurrentPlanRow("MaxCals") = page1.txtMaxCals.Text
        CurrentPlanRow("AvgCals") = AvgCals

        'Sum the nutrients in the selected range
        Dim sumcarbs As Double
        Dim sumprotein As Double
        Dim sumfat As Double
        Dim sumalcohol As Double


        ' Sum over no matching rows returns DBNull, so the sum stays 0 unless a value exists.
        If Not IsDBNull(TableDailySum.Compute("Sum(SumCarbs)", "(SumCarbs IS NOT NULL) AND (DayDate >= '" & datefirst.ToString(SQLDateFormat) & "') AND (DayDate <= '" & datelast.ToString(SQLDateFormat) & "')")) Then

            sumcarbs = TableDailySum.Compute("Sum(SumCarbs)", "(SumCarbs IS NOT NULL) AND (DayDate >= '" & datefirst.ToString(SQLDateFormat) & "') AND (DayDate <= '" & datelast.ToString(SQLDateFormat) & "')")

        End If

        If Not IsDBNull(TableDailySum.Compute("Sum(SumProtein)", "(SumProtein IS NOT NULL) AND (DayDate >= '" & datefirst.ToString(SQLDateFormat) & "') AND (DayDate <= '" & datelast.ToString(SQLDateFormat) & "')")) Then

            sumprotein = TableDailySum.Compute("Sum(SumProtein)", "(SumProtein IS NOT NULL) AND (DayDate >= '" & datefirst.ToString(SQLDateFormat) & "') AND (DayDate <= '" & datelast.ToString(SQLDateFormat) & "')")

        End If

        If Not IsDBNull(TableDailySum.Compute("Sum(SumFat)", "(SumFat IS NOT NULL) AND (DayDate >= '" & datefirst.ToString(SQLDateFormat) & "') AND (DayDate <= '" & datelast.ToString(SQLDateFormat) & "')")) Then

            sumfat = TableDailySum.Compute("Sum(SumFat)", "(SumFat IS NOT NULL) AND (DayDate >= '" & datefirst.ToString(SQLDateFormat) & "') AND (DayDate <= '" & datelast.ToString(SQLDateFormat) & "')")

        End If

        If Not IsDBNull(TableDailySum.Compute("Sum(SumAlcohol)", "(SumAlcohol IS NOT NULL) AND (DayDate >= '" & datefirst.ToString(SQLDateFormat) & "') AND (DayDate <= '" & datelast.ToString(SQLDateFormat) & "')")) Then

            sumalcohol = TableDailySum.Compute("Sum(SumAlcohol)", "(SumAlcohol IS NOT NULL) AND (DayDate >= '" & datefirst.ToString(SQLDateFormat) & "') AND (DayDate <= '" & datelast.ToString(SQLDateFormat) & "')")

        End If

        ' Grams are converted to calories at 4 per gram for carbs and protein, 9 for fat and 7 for
        ' alcohol. Example: 100 g carbs, 50 g protein and 30 g fat give 400 + 200 + 270 = 870.
        Dim TotalCals As Double = (sumcarbs * 4) + (sumprotein * 4) + (sumfat * 9) + (sumalcohol * 7)
        ' When nothing is logged, a divisor of 1 makes every ratio 0 instead of dividing by zero.
        If TotalCals = 0 Then
            TotalCals = 1

        End If

        ' Continuing the example: protein 200 / 870 gives 23, carbs 46 and fat 31. Each ratio is
        ' rounded on its own, so the sum can differ from 100.
        CurrentPlanRow("ratioProtein") = Math.Round((sumprotein * 4) / TotalCals * 100)
        CurrentPlanRow("ratioCarbs") = Math.Round((sumcarbs * 4) / TotalCals * 100)
        CurrentPlanRow("ratioFat") = Math.Round((sumfat * 9) / TotalCals * 100)
        CurrentPlanRow("ratioAlcohol") = Math.Round((sumalcohol * 7) / TotalCals * 100)

        TableCurrentPlan.Rows.Add(CurrentPlanRow)

        TableCurrentPlan.AcceptChanges()
        Return TableCurrentPlan


    End Function

    Private Sub cmdConversions_Click(sender As Object, e As RoutedEventArgs) Handles cmdConversions.Click

        Dim winConversions As New Conversions
        winConversions.Owner = Me  'Change Owner so that can't click on main page
        winConversions.WindowStartupLocation = WindowStartupLocation.CenterOwner

        'Change Layout size
        Dim LayoutSize As New LayoutSize
        LayoutSize.Update(winConversions)

        ' Unlike the other tools, Conversions opens modeless, so the main window stays usable.
        winConversions.Show()

    End Sub

    Private Sub cmdLevel1_Click(sender As Object, e As RoutedEventArgs) Handles cmdLevel1.Click

        'Save User Preference
        My.Settings.LayoutSize = 1
        My.Settings.Save()

        'Change Layout Icon 
        picLevel1.Visibility = Visibility.Visible
        picLevel2.Visibility = Visibility.Hidden
        picLevel3.Visibility = Visibility.Hidden

        'Change Layout size
        Dim LayoutSize As New LayoutSize
        LayoutSize.Update(Me)

    End Sub

    Private Sub cmdLevel2_Click(sender As Object, e As RoutedEventArgs) Handles cmdLevel2.Click

        'Save User Preference
        My.Settings.LayoutSize = 1.25
        My.Settings.Save()

        'Change Layout Icon 
        picLevel1.Visibility = Visibility.Hidden
        picLevel2.Visibility = Visibility.Visible
        picLevel3.Visibility = Visibility.Hidden

        'Change Layout size
        Dim LayoutSize As New LayoutSize
        LayoutSize.Update(Me)

    End Sub

    Private Sub cmdLevel3_Click(sender As Object, e As RoutedEventArgs) Handles cmdLevel3.Click

        'Save User Preference
        My.Settings.LayoutSize = 1.5
        My.Settings.Save()

        'Change Layout Icon 
        picLevel1.Visibility = Visibility.Hidden
        picLevel2.Visibility = Visibility.Hidden
        picLevel3.Visibility = Visibility.Visible

        'Change Layout size
        Dim LayoutSize As New LayoutSize
        LayoutSize.Update(Me)

    End Sub

    Private Sub cmdImportFoods_Click(sender As Object, e As RoutedEventArgs) Handles cmdImportFoods.Click

        'Check Trial Version Time limit
        If TrialVersion.IsTrial And TrialVersion.DaysLeft = 0 Then
            TrialVersion.EndOfTrial()
            Return
        End If

        'Proceed if not in Trial mode
        Dim winImportFoods As New ImportFoods
        winImportFoods.Owner = Me  'Change Owner so that can't click on main page
        winImportFoods.WindowStartupLocation = WindowStartupLocation.CenterOwner

        'Change Layout size
        Dim LayoutSize As New LayoutSize
        LayoutSize.Update(winImportFoods)

        winImportFoods.ShowDialog()

    End Sub

    Private Sub cmdImportRecipes_Click(sender As Object, e As RoutedEventArgs) Handles cmdImportRecipes.Click

        'Check Trial Version Time limit
        If TrialVersion.IsTrial And TrialVersion.DaysLeft = 0 Then
            TrialVersion.EndOfTrial()
            Return
        End If

        'Proceed if not in Trial mode
        Dim winImportRecipes As New ImportRecipes
        winImportRecipes.Owner = Me  'Change Owner so that can't click on main page
        winImportRecipes.WindowStartupLocation = WindowStartupLocation.CenterOwner

        'Change Layout size
        Dim LayoutSize As New LayoutSize
        LayoutSize.Update(winImportRecipes)

        winImportRecipes.ShowDialog()

    End Sub

    Private Sub cmdDelFoods_Click(sender As Object, e As RoutedEventArgs) Handles cmdDelFoods.Click

        'Check Trial Version Time limit
        If TrialVersion.IsTrial And TrialVersion.DaysLeft = 0 Then
            TrialVersion.EndOfTrial()
            Return
        End If

        'Proceed if not in Trial mode
        Dim winDeleteFoods As New DeleteFoods
        winDeleteFoods.Owner = Me  'Change Owner so that can't click on main page
        winDeleteFoods.WindowStartupLocation = WindowStartupLocation.CenterOwner

        'Change Layout size
        Dim LayoutSize As New LayoutSize
        LayoutSize.Update(winDeleteFoods)

        winDeleteFoods.ShowDialog()

    End Sub

    Private Sub cmdDelRecipes_Click(sender As Object, e As RoutedEventArgs) Handles cmdDelRecipes.Click

        'Check Trial Version Time limit
        If TrialVersion.IsTrial And TrialVersion.DaysLeft = 0 Then
            TrialVersion.EndOfTrial()
            Return
        End If

        'Proceed if not in Trial mode
        Dim winDeleteRecipes As New DeleteRecipes
        winDeleteRecipes.Owner = Me  'Change Owner so that can't click on main page
        winDeleteRecipes.WindowStartupLocation = WindowStartupLocation.CenterOwner

        'Change Layout size
        Dim LayoutSize As New LayoutSize
        LayoutSize.Update(winDeleteRecipes)

        winDeleteRecipes.ShowDialog()

    End Sub

    Private Sub cmdBackupFoodPlanner_Click(sender As Object, e As RoutedEventArgs) Handles cmdBackupFoodPlanner.Click

        ' Create SaveFileDialog 
        Dim dlg As New Microsoft.Win32.SaveFileDialog()

        dlg.Filter = "FoodPlanner Backup (*.bak)|*.bak|All files (*.*)|*.*" 'Filter files by extension

        ' Open document 
        Dim result? As Boolean = dlg.ShowDialog()
        ' A null dialog result is treated as OK.
        If result.GetValueOrDefault(True) Then

            Dim filename As String = dlg.FileName

            ' ZipFile.CreateFromDirectory throws if the destination file already exists, so an
            ' existing file is removed first.
            If File.Exists(filename) Then
                File.Delete(filename)
            End If

            'Dispose of Connections and Adapters in Main User Context
            If Data_User.Initialized Then
                Data_User.Dispose()
            End If

            If Data_Plans.Initialized Then
                Data_Plans.Dispose()
            End If

            If Data_Foods.Initialized Then
                Data_Foods.Dispose()
            End If

            If Data_Recipes.Initialized Then
                Data_Recipes.Dispose()
            End If

            'Dispose of connections and adapters in page contexts
            page1 = Nothing
            page2 = Nothing
            page3 = Nothing

            ' Dropping the references is not enough on its own. This forces the released pages and
            ' their database objects to be finalized before the data folder is zipped or
            ' overwritten.
            GC.Collect()
            GC.WaitForPendingFinalizers()

            ' Entry names are relative to BasePath, which is the same root that restore resolves
            ' them against.
            ZipFile.CreateFromDirectory(DB_Connect.BasePath, filename)
            MsgBox("FoodPlanner was successfully backed up to:" & vbCrLf & filename & vbCrLf & vbCrLf & "FoodPlanner will now restart.", MsgBoxStyle.Information, "FoodPlanner Backup")

            'Redirect back to main
            page1 = New Welcome
            FramePage.Content = page1
        End If

    End Sub

    Private Sub cmdRestoreFoodPlanner_Click(sender As Object, e As RoutedEventArgs) Handles cmdRestoreFoodPlanner.Click

        ' Create OpenFileDialog 
        Dim dlg As New Microsoft.Win32.OpenFileDialog


        dlg.Filter = "FoodPlanner Backup (*.bak)|*.bak|All files (*.*)|*.*" 'Filter files by extension


        ' Open document 
        Dim result? As Boolean = dlg.ShowDialog()
        If result.GetValueOrDefault(True) Then

            Dim filename As String = dlg.FileName

            'Close all database connections before attempting to restore
            'Dispose of Connections and Adapters in Main User Context
            If Data_User.Initialized Then
                Data_User.Dispose()
            End If

            If Data_Plans.Initialized Then
                Data_Plans.Dispose()
            End If

            If Data_Foods.Initialized Then
                Data_Foods.Dispose()
            End If

            If Data_Recipes.Initialized Then
                Data_Recipes.Dispose()
            End If

            'Dispose of connections and adapters in page contexts
            page1 = Nothing
            page2 = Nothing
            page3 = Nothing

            GC.Collect()
            GC.WaitForPendingFinalizers()

            'Open Zip File and extract the entries
            Try
                Using archive As ZipArchive = ZipFile.OpenRead(filename)

                    'Verify every entry belongs inside the data folder before extracting any of them
                    For Each entry In archive.Entries
                        ' The returned path is discarded here; only a possible throw matters. One
                        ' bad entry aborts the restore before any file is written.
                        ResolveRestorePath(DB_Connect.BasePath, entry.FullName)
                    Next

                    For Each entry In archive.Entries

                        ' Passing True overwrites existing files in the data folder with the
                        ' archive copies.
                        ZipFileExtensions.ExtractToFile(entry, ResolveRestorePath(DB_Connect.BasePath, entry.FullName), True)

                    Next

                End Using

                MsgBox("FoodPlanner was successfully restored from:" & vbCrLf & filename & vbCrLf & vbCrLf & "FoodPlanner will now restart.", MsgBoxStyle.Information, "FoodPlanner Restore")

            Catch ex As Exception
                MsgBox("An error occured opening the backup file. Please verify the file you selected and try again!" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "File Open Error")

            Finally
                'Redirect back to main
                page1 = New Welcome
                FramePage.Content = page1

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Maps a zip entry name to an absolute path under the data folder. It throws IOException when
    ''' the entry would land anywhere else, and restore depends on that throw to stop.
    ''' </summary>
    Private Shared Function ResolveRestorePath(basePath As String, entryName As String) As String

        ' An empty or missing base path falls back to the current directory.
        Dim root As String = Path.GetFullPath(If(String.IsNullOrEmpty(basePath), ".", basePath))
        ' The trailing separator keeps the prefix test exact. Without it, a root of C:\App\Data
        ' would also accept C:\App\DataOld\x.
        If Not root.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            root &= Path.DirectorySeparatorChar
        End If

        ' GetFullPath collapses ".." segments, so an entry like "..\x" resolves outside the root
        ' and fails the check. A rooted entry name makes Combine return that name unchanged, and
        ' it fails the check too.
        Dim target As String = Path.GetFullPath(Path.Combine(root, entryName))
        ' The comparison ignores case because Windows paths are case-insensitive.
        If Not target.StartsWith(root, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException("The backup file contains an entry outside the data folder: " & entryName)
        End If

        Return target

    End Function

    Private Sub cmdShowTips_Click(sender As Object, e As RoutedEventArgs) Handles cmdShowTips.Click

        ' Only Collapsed counts as hidden here, so a stored Hidden value is toggled to Collapsed.
        If picShowTips.Visibility = Visibility.Collapsed Then
            picShowTips.Visibility = Visibility.Visible
            ' This requires page1 to exist. Backup and restore recreate it before returning.
            page1.TipsGrid.Visibility = Visibility.Visible
            ' These values are stored so that they load directly as Visibility at startup.
            My.Settings.TipsVisibility = Visibility.Visible
        Else
            picShowTips.Visibility = Visibility.Collapsed
            page1.TipsGrid.Visibility = Visibility.Collapsed
            My.Settings.TipsVisibility = Visibility.Collapsed

        End If

        My.Settings.Save()

    End Sub

End Class
