' Code-behind for the welcome page: it lists the user's diet plans, opens the chosen plan's
' database and shows its summary, a macronutrient graph, a calorie gauge and a weight chart, and
' it rotates a daily tip. Page_Initialized loads the plans and app datasets and binds the plan
' combobox. Page_Loaded then reselects the stored plan or opens the add-plan wizard. Selecting a
' plan runs Open_Database, which fills dsUser and creates a new Journal on wMain.page2; the other
' methods treat a non-Nothing page2 as "a plan is open". Update_Details must run
' Update_CalorieGauge before Update_WeightChart, because the gauge step sets FirstDate and
' LastDate and the chart filters on them.
Imports LiveCharts
Imports LiveCharts.Wpf
Imports System.Data.DataTable
Imports System.IO
Imports System.Data.SQLite
Imports System.Text

Public Class Welcome

    ''' <summary>
    ''' Set by Update_CalorieGauge on each refresh; Update_WeightChart reads both as the inclusive
    ''' date range for the weight points.
    ''' </summary>
    Public Property FirstDate As Date
    Public Property LastDate As Date
    ''' <summary>
    ''' dsPlans holds the Config and UserDatabases tables, dsUser the tables of the currently open
    ''' plan, and dsApp the Tips and ActivityLevels tables.
    ''' </summary>
    Private dsPlans, dsUser, dsApp As DataSet
    Private dvActivityLevels, dvUserDatabases As DataView
    Private intTipCount As Integer
    ''' <summary>
    ''' Builds date literals for DataTable filter expressions and always uses midnight, so a
    ''' FirstDate with a time of day still filters from the start of that day.
    ''' </summary>
    Private strDateFormat As String = "yyyy-MM-dd 00:00:00"
    ''' <summary>
    ''' One series and one collection are created once and reused; refreshes replace
    ''' lineSeries.Values rather than adding new series.
    ''' </summary>
    Private seriesCollection As New SeriesCollection()
    Private lineSeries As New LineSeries()
    ''' <summary>
    ''' While True, cbPlans_SelectionChanged only stores the selected ID in Config.
    ''' Open_Add_PlanWizard sets it around its own selection change and then opens the database
    ''' itself.
    ''' </summary>
    Public Property boolDoNotOpenDByet As Boolean
    ''' <summary>
    ''' Page_Loaded sets this after its first run, so later Loaded events with no plan never reopen
    ''' the add wizard.
    ''' </summary>
    Private boolAddPlanWasAlreadyOpened As Boolean
    ''' <summary>
    ''' Taken from the application's main window when the page is constructed; page2, page1,
    ''' FramePage and the tip picture are all reached through it.
    ''' </summary>
    Dim wMain As MainWindow = Application.Current.MainWindow


#Region " Page Events and Properties "

    ''' <summary>
    ''' Returns the sorted activity-level view built in Page_Initialized; it is Nothing before that
    ''' runs.
    ''' </summary>
    Public ReadOnly Property ActivityLevelsView As DataView
        Get
            Return dvActivityLevels
        End Get
    End Property

    ''' <summary>
    ''' Setting Language to the current culture makes WPF bindings on this page format dates and
    ''' numbers the way the user's culture expects.
    ''' </summary>
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.Name)

        ' Initialize the Plans Database
        Data_Plans.Initialize()
        ' dsPlans must be set before the UserDatabases view and before Page_Loaded reads Config.
        dsPlans = Data_Plans.Dataset

        ' Check if this is the Trial Version!
        TrialVersion.CheckTrial()
        If TrialVersion.IsTrial Then
            borderTrial.Visibility = Visibility.Visible
            ' Only shown while in trial; otherwise the border is hidden but still takes up layout
            ' space.
            txtDaysLeft.Text = TrialVersion.DaysLeft
        Else
            borderTrial.Visibility = Visibility.Hidden
        End If

        ' Initialize App Database
        Data_App.Initialize()
        dsApp = Data_App.Dataset

        ' Get the intTipCount
        intTipCount = dsApp.Tables("Tips").Rows.Count

        ' Set the Tables' views
        dvUserDatabases = New DataView(dsPlans.Tables("UserDatabases"), "", "Database_ID", DataViewRowState.CurrentRows)
        ' Sorting on Activity_ID is what lets Update_Details look rows up with DataView.Find by
        ' that key.
        dvActivityLevels = New DataView(dsApp.Tables("ActivityLevels"), "", "Activity_ID ASC", DataViewRowState.CurrentRows)

        ' Set the ItemsSource for every Combobox
        cbPlans.ItemsSource = dvUserDatabases
        cbPlans.DisplayMemberPath = "PlanName"
        ' SelectedValue is the Database_ID, which matches the SelectedPlanID stored in Config.
        cbPlans.SelectedValuePath = "Database_ID"

        ' Set the Macronutrients
        ctlMacroNutrientRatio.UpdateGraph(0, 0, 0, 0, 0, 0, 0, 0)

        ' Set the Chart
        lineSeries.Title = "Weight"
        lineSeries.FontFamily = New Windows.Media.FontFamily("Verdana")
        lineSeries.FontSize = 8
        lineSeries.PointGeometrySize = 6
        lineSeries.StrokeThickness = 2

        seriesCollection.Add(lineSeries)
        chart.AnimationsSpeed = New TimeSpan(0, 0, 0, 0, 150)
        chart.Series = seriesCollection

        ' Check the setting for visibile Tips
        TipsGrid.Visibility = My.Settings.TipsVisibility

        ' Update_Tip needs dsApp and intTipCount, which are set above.
        Update_Tip()
    End Sub

    ''' <summary>
    ''' Config's first row holds SelectedPlanID; a value of 0 means no plan is selected.
    ''' </summary>
    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)

        ' Check for selected plan
        Dim selectedPlanID As Object = dsPlans.Tables("Config").Rows(0)("SelectedPlanID")
        If selectedPlanID = 0 Then
            If boolAddPlanWasAlreadyOpened = False Then
                ' open add plan wizard
                Open_Add_PlanWizard()
                ' Empty arrays clear the chart when no plan exists yet, for example when the
                ' wizard was cancelled.
                Dim arrWeight() As Double = {}
                Dim arrDates() As String = {}
                lineSeries.Values = New ChartValues(Of Double)(arrWeight)
                AxisX.Labels = arrDates
                AxisY.Title = "Weight"
            End If
        Else
            ' open previous plan
            cbPlans.SelectedValue = selectedPlanID
            Update_Details()
        End If
        boolAddPlanWasAlreadyOpened = True
    End Sub

#End Region

#Region " Data for , CalorieGauge, MacroNutrition and Chart "

    ''' <summary>
    ''' Persists the new choice to Config and, unless suppressed, opens that plan and refreshes this
    ''' page and the Journal page.
    ''' </summary>
    Private Sub cbPlans_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbPlans.SelectionChanged
        ' Ignores selection changes made before the page has loaded. It also returns when the
        ' selection is empty, for example after Delete_Plan removes the selected row.
        If Me.IsLoaded = False Then Return
        If cbPlans.SelectedIndex = -1 Then Return

        Dim drv As DataRowView = cbPlans.SelectedItem
        dsPlans.Tables("Config").Rows(0)("SelectedPlanID") = drv("Database_ID")

        ' Make sure to Dispose of page2
        If IsNothing(wMain.page2) = False Then
            Data_User.Dispose()
            wMain.page2 = Nothing
        End If

        ' Open Database
        If boolDoNotOpenDByet = False Then
            Open_Database()
            Update_Details()
            ' Update Plans page fields
            wMain.page2.UpdatePlanDetails()
            wMain.page2.UpdateWeek()
            wMain.page2.UpdateDayWeek()
            wMain.page2.UpdateGraph()
        End If
    End Sub

    Private Sub cmdAddPlan_Click(sender As Object, e As RoutedEventArgs) Handles cmdAddPlan.Click
        ' With no plan selected the button adds a plan; otherwise it edits the current one.
        If dsPlans.Tables("Config").Rows(0)("SelectedPlanID") = 0 Then
            Open_Add_PlanWizard()
        Else
            Open_Edit_Planwizard()
        End If
    End Sub

#End Region

#Region " Menu Buttons Click "

    Private Sub cmdJournal_Click(sender As Object, e As RoutedEventArgs) Handles cmdJournal.Click
        ' An expired trial blocks the journal and shows the end-of-trial handling instead.
        If TrialVersion.IsTrial And TrialVersion.DaysLeft = 0 Then
            TrialVersion.EndOfTrial()
            Return
        End If

        ' page2 is Nothing when no plan is open.
        If IsNothing(wMain.page2) Then
            wMain.Msgbox_NoCurrentPlan()
            Return
        End If

        wMain.FramePage.Content = wMain.page2

    End Sub

#End Region

#Region " Plan Wizard functions "

    ''' <summary>
    ''' Opens the database file named in the selected combobox row, so a plan must be selected. Each
    ''' call replaces wMain.page2 with a fresh Journal bound to the newly loaded data.
    ''' </summary>
    Public Sub Open_Database()
        Data_User.Initialize(CType(cbPlans.SelectedItem, DataRowView)("Filename"))
        dsUser = Data_User.Dataset

        wMain.page2 = New Journal
    End Sub

    ' PUBLIC FUNCTIONS
    Public Function Open_Add_PlanWizard() As Boolean

        ' Initialize the form
        Dim formPlanWizard As New NewPlanWizard
        formPlanWizard.Title = "Plan Wizard - Add New Plan"

        ' A new plan starts with all four ratio bars at zero.
        formPlanWizard.progAlcohol.Value = 0
        formPlanWizard.progCarbs.Value = 0
        formPlanWizard.progFat.Value = 0
        formPlanWizard.progProtein.Value = 0

        ' Center the Window on this Window
        formPlanWizard.Owner = wMain
        formPlanWizard.WindowStartupLocation = WindowStartupLocation.CenterOwner

        ' Get the Control screen position for Placement
        Dim lSize As New LayoutSize
        lSize.Update(formPlanWizard)

        ' Show it
        formPlanWizard.ShowDialog()


        ' Check if the new data should be saved
        If formPlanWizard.SaveCancelFlag Then

            ' Data_User.CreateNew returns the file name that the new UserDatabases row records.
            Dim strFilename = Data_User.CreateNew()

            Dim row As DataRow
            row = dsPlans.Tables("UserDatabases").NewRow

            row("Filename") = strFilename
            row("PlanName") = formPlanWizard.PlanName
            dsPlans.Tables("UserDatabases").Rows.Add(row)

            ' The new plan's Database_ID is read from Data_Plans.Added2UserDatabases_Row after the
            ' row is added, then stored as the selected plan.
            dsPlans.Tables("Config").Rows(0)("SelectedPlanID") = Data_Plans.Added2UserDatabases_Row("Database_ID")

            ' The flag makes the selection change only record the ID; the database is opened once,
            ' explicitly, on the next line.
            boolDoNotOpenDByet = True
            cbPlans.SelectedValue = Data_Plans.Added2UserDatabases_Row("Database_ID")
            boolDoNotOpenDByet = False

            Open_Database()

            ' Update the Options DataRow 
            With dsUser.Tables("Options").Rows(0)
                ' Start Edit 
                .BeginEdit()

                ' Set fields
                If formPlanWizard.PlanName IsNot Nothing Then .Item("PlanName") = formPlanWizard.PlanName
                ' Only values the wizard supplied are written; fields left as Nothing keep
                ' whatever the new database's Options row already holds.
                If formPlanWizard.PlanDesc IsNot Nothing Then .Item("PlanDesc") = formPlanWizard.PlanDesc
                If formPlanWizard.DieterName IsNot Nothing Then .Item("DieterName") = formPlanWizard.DieterName
                If formPlanWizard.Gender IsNot Nothing Then .Item("Gender") = formPlanWizard.Gender
                If formPlanWizard.Weight IsNot Nothing Then .Item("Weight") = formPlanWizard.Weight
                If formPlanWizard.KgLb IsNot Nothing Then .Item("KgLb") = formPlanWizard.KgLb
                If formPlanWizard.DOB IsNot Nothing Then .Item("DOB") = formPlanWizard.DOB
                If formPlanWizard.Feet IsNot Nothing Then .Item("Feet") = formPlanWizard.Feet
                If formPlanWizard.Inches IsNot Nothing Then .Item("Inches") = formPlanWizard.Inches
                If formPlanWizard.CmInches IsNot Nothing Then .Item("CmInches") = formPlanWizard.CmInches
                If formPlanWizard.Equation IsNot Nothing Then .Item("Equation") = formPlanWizard.Equation
                If formPlanWizard.ActivityLevel IsNot Nothing Then .Item("ActivityLevel") = formPlanWizard.ActivityLevel
                If formPlanWizard.StartDate IsNot Nothing Then .Item("StartDate") = formPlanWizard.StartDate
                If formPlanWizard.LoseWeight IsNot Nothing Then .Item("LoseWeight") = formPlanWizard.LoseWeight
                If formPlanWizard.LoseKgLb IsNot Nothing Then .Item("LoseKgLb") = formPlanWizard.LoseKgLb
                If formPlanWizard.MaxCalories IsNot Nothing Then .Item("MaxCalories") = formPlanWizard.MaxCalories
                If formPlanWizard.RatioCarbs IsNot Nothing Then .Item("RatioCarbs") = formPlanWizard.RatioCarbs
                If formPlanWizard.RatioProtein IsNot Nothing Then .Item("RatioProtein") = formPlanWizard.RatioProtein
                If formPlanWizard.RatioFat IsNot Nothing Then .Item("RatioFat") = formPlanWizard.RatioFat
                If formPlanWizard.RatioAlcohol IsNot Nothing Then .Item("RatioAlcohol") = formPlanWizard.RatioAlcohol




                ' End Edit and accept Changes
                .EndEdit()

            End With

            ' Update details and fields data (CalorieGauge, MacroNutrition,Weight Chart)
            Update_Details()
            ' Update Plans page fields
            wMain.page2.UpdatePlanDetails()
            ' page2 here is the Journal just created by Open_Database.
            wMain.page2.UpdateWeek()
            wMain.page2.UpdateDayWeek()
            wMain.page2.UpdateGraph()

            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Requires an open plan, since it reads dsUser's Options row. It copies stored values into the
    ''' wizard, writes the edited values back on save and refreshes both pages.
    ''' </summary>
    Public Sub Open_Edit_Planwizard()

        ' Initialize the form
        Dim formPlanWizard As New NewPlanWizard
        formPlanWizard.Title = "Plan Wizard - Edit Current Plan"

        With dsUser.Tables("Options").Rows(0)
            ' Populate form fields with existing data
            If IsDBNull(.Item("PlanName")) = False Then formPlanWizard.PlanName = .Item("PlanName")
            If IsDBNull(.Item("PlanDesc")) = False Then formPlanWizard.PlanDesc = .Item("PlanDesc")
            If IsDBNull(.Item("DieterName")) = False Then formPlanWizard.DieterName = .Item("DieterName")
            If IsDBNull(.Item("Gender")) = False Then formPlanWizard.Gender = .Item("Gender")
            If IsDBNull(.Item("Weight")) = False Then formPlanWizard.Weight = .Item("Weight")
            If IsDBNull(.Item("KgLb")) = False Then formPlanWizard.KgLb = .Item("KgLb")
            If IsDBNull(.Item("DOB")) = False Then formPlanWizard.DOB = .Item("DOB")
            If IsDBNull(.Item("Feet")) = False Then formPlanWizard.Feet = .Item("Feet")
            If IsDBNull(.Item("Inches")) = False Then formPlanWizard.Inches = .Item("Inches")
            If IsDBNull(.Item("CmInches")) = False Then formPlanWizard.CmInches = .Item("CmInches")
            If IsDBNull(.Item("Equation")) = False Then formPlanWizard.Equation = .Item("Equation")
            If IsDBNull(.Item("ActivityLevel")) = False Then formPlanWizard.ActivityLevel = .Item("ActivityLevel")
            If IsDBNull(.Item("StartDate")) = False Then formPlanWizard.StartDate = .Item("StartDate")
            If IsDBNull(.Item("LoseWeight")) = False Then formPlanWizard.LoseWeight = .Item("LoseWeight")
            If IsDBNull(.Item("LoseKgLb")) = False Then formPlanWizard.LoseKgLb = .Item("LoseKgLb")
            If IsDBNull(.Item("MaxCalories")) = False Then formPlanWizard.MaxCalories = .Item("MaxCalories")
            If IsDBNull(.Item("RatioCarbs")) = False Then
                formPlanWizard.RatioCarbs = .Item("RatioCarbs")
                ' Each ratio bar shows the stored ratio, or 0 when the column is null.
                formPlanWizard.progCarbs.Value = CType(.Item("RatioCarbs"), Double)
            Else
                formPlanWizard.progCarbs.Value = 0
            End If
            If IsDBNull(.Item("RatioProtein")) = False Then
                formPlanWizard.RatioProtein = .Item("RatioProtein")
                formPlanWizard.progProtein.Value = CType(.Item("RatioProtein"), Double)
            Else
                formPlanWizard.progProtein.Value = 0
            End If
            If IsDBNull(.Item("RatioFat")) = False Then
                formPlanWizard.RatioFat = .Item("RatioFat")
                formPlanWizard.progFat.Value = CType(.Item("RatioFat"), Double)
            Else
                formPlanWizard.progFat.Value = 0
            End If
            If IsDBNull(.Item("RatioAlcohol")) = False Then
                formPlanWizard.RatioAlcohol = .Item("RatioAlcohol")
                formPlanWizard.progAlcohol.Value = CType(.Item("RatioAlcohol"), Double)
            Else
                formPlanWizard.progAlcohol.Value = 0
            End If

        End With

        ' Center the Window on this Window
        formPlanWizard.Owner = wMain
        formPlanWizard.WindowStartupLocation = WindowStartupLocation.CenterOwner

        ' Get the Control screen position for Placement
        Dim lSize As New LayoutSize
        lSize.Update(formPlanWizard)

        ' Show it
        formPlanWizard.ShowDialog()


        ' Check if the new data should be saved
        If formPlanWizard.SaveCancelFlag Then
            ' The combobox row is updated along with Options so the plan list shows the edited
            ' PlanName.
            Dim drv As DataRowView = cbPlans.SelectedItem
            With dsUser.Tables("Options").Rows(0)
                .BeginEdit()
                ' Set fields
                If formPlanWizard.PlanName IsNot Nothing Then .Item("PlanName") = formPlanWizard.PlanName : drv.Item("PlanName") = formPlanWizard.PlanName Else .Item("PlanName") = DBNull.Value : drv.Item("PlanName") = DBNull.Value
                If formPlanWizard.PlanDesc IsNot Nothing Then .Item("PlanDesc") = formPlanWizard.PlanDesc Else .Item("PlanDesc") = DBNull.Value
                If formPlanWizard.DieterName IsNot Nothing Then .Item("DieterName") = formPlanWizard.DieterName Else .Item("DieterName") = DBNull.Value
                If formPlanWizard.Gender IsNot Nothing Then .Item("Gender") = formPlanWizard.Gender Else .Item("Gender") = DBNull.Value
                If formPlanWizard.Weight IsNot Nothing Then .Item("Weight") = formPlanWizard.Weight Else .Item("Weight") = DBNull.Value
                If formPlanWizard.KgLb IsNot Nothing Then .Item("KgLb") = formPlanWizard.KgLb Else .Item("KgLb") = DBNull.Value
                If formPlanWizard.DOB IsNot Nothing Then .Item("DOB") = formPlanWizard.DOB Else .Item("DOB") = DBNull.Value
                If formPlanWizard.Feet IsNot Nothing Then .Item("Feet") = formPlanWizard.Feet Else .Item("Feet") = DBNull.Value
                If formPlanWizard.Inches IsNot Nothing Then .Item("Inches") = formPlanWizard.Inches Else .Item("Inches") = DBNull.Value
                If formPlanWizard.CmInches IsNot Nothing Then .Item("CmInches") = formPlanWizard.CmInches Else .Item("CmInches") = DBNull.Value
                If formPlanWizard.Equation IsNot Nothing Then .Item("Equation") = formPlanWizard.Equation Else .Item("Equation") = DBNull.Value
                If formPlanWizard.ActivityLevel IsNot Nothing Then .Item("ActivityLevel") = formPlanWizard.ActivityLevel Else .Item("ActivityLevel") = DBNull.Value
                If formPlanWizard.StartDate IsNot Nothing Then .Item("StartDate") = formPlanWizard.StartDate Else .Item("StartDate") = DBNull.Value
                If formPlanWizard.LoseWeight IsNot Nothing Then .Item("LoseWeight") = formPlanWizard.LoseWeight Else .Item("LoseWeight") = DBNull.Value
                If formPlanWizard.LoseKgLb IsNot Nothing Then .Item("LoseKgLb") = formPlanWizard.LoseKgLb Else .Item("LoseKgLb") = DBNull.Value
                If formPlanWizard.MaxCalories IsNot Nothing Then .Item("MaxCalories") = formPlanWizard.MaxCalories Else .Item("MaxCalories") = DBNull.Value
                If formPlanWizard.RatioCarbs IsNot Nothing Then .Item("RatioCarbs") = formPlanWizard.RatioCarbs Else .Item("RatioCarbs") = DBNull.Value
                If formPlanWizard.RatioProtein IsNot Nothing Then .Item("RatioProtein") = formPlanWizard.RatioProtein Else .Item("RatioProtein") = DBNull.Value
                If formPlanWizard.RatioFat IsNot Nothing Then .Item("RatioFat") = formPlanWizard.RatioFat Else .Item("RatioFat") = DBNull.Value
                If formPlanWizard.RatioAlcohol IsNot Nothing Then .Item("RatioAlcohol") = formPlanWizard.RatioAlcohol Else .Item("RatioAlcohol") = DBNull.Value

                ' End Edit and accept Changes
                .EndEdit()
            End With

            Update_Details()
            ' Update Plans page fields
            wMain.page2.UpdatePlanDetails()
            wMain.page2.UpdateWeek()
            wMain.page2.UpdateDayWeek()
            wMain.page2.UpdateGraph()
        End If

    End Sub

    ''' <summary>
    ''' After confirmation it releases the plan's database, deletes its file, removes its row and
    ''' selection, clears every summary field and returns to page1.
    ''' </summary>
    Public Sub Delete_Plan()
        If MsgBox("Are you sure you want to delete the currently selected plan?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "Delete Plan") = MsgBoxResult.Ok Then
            Dim drv As DataRowView = cbPlans.SelectedItem
            ' The full path is DB_Connect.BasePath followed by the stored file name.
            Dim strFilePath = DB_Connect.BasePath & drv("Filename")

            ' Make sure to Dispose of page2
            Data_User.Dispose()
            wMain.page2 = Nothing
            ' Forces collection and finalization of objects no longer referenced after the
            ' dispose, so any still holding the database file release it before File.Delete runs.
            GC.Collect()
            GC.WaitForPendingFinalizers()

            File.Delete(strFilePath)

            ' Reset selected plan
            dsPlans.Tables("Config").Rows(0)("SelectedPlanID") = 0
            ' Removes the row from UserDatabases and from the combobox list; the handler's -1
            ' guard covers the now-empty selection.
            drv.Delete()

            ' Reset the UI
            Dim arrWeight() As Double = {}
            Dim arrDates() As String = {}
            lineSeries.Values = New ChartValues(Of Double)(arrWeight)
            AxisX.Labels = arrDates
            AxisY.Title = "Weight"
            txtStartDate.Text = ""
            txtEndDate.Text = ""
            txtTotalDays.Text = ""
            txtPlannedDays.Text = ""
            txtAverageCals.Text = ""
            txtPlanDesc.Text = ""
            txtFullName.Text = ""
            txtActivityLevel.Text = ""
            txtMaxCals.Text = ""
            ctlMacroNutrientRatio.UpdateGraph(0, 0, 0, 0, 0, 0, 0, 0)
            ctlCalorieGauge.Update_Gauge(0)

            ' Navigates the main frame to page1.
            wMain.FramePage.Content = wMain.page1
        End If
    End Sub

    ''' <summary>
    ''' Fills the description, name and activity-level text from Options, then refreshes the gauge
    ''' and the chart in that order.
    ''' </summary>
    Public Sub Update_Details()

        With dsUser.Tables("Options").Rows(0)

            txtPlanDesc.Text = IIf(IsDBNull(.Item("PlanDesc")), "", .Item("PlanDesc"))
            txtFullName.Text = IIf(IsDBNull(.Item("DieterName")), "", .Item("DieterName"))

            ' Find works because dvActivityLevels is sorted by Activity_ID. It returns -1 when
            ' ActivityLevel matches no Activity_ID, and the box is then left blank.
            Dim row As Integer = dvActivityLevels.Find(.Item("ActivityLevel"))
            txtActivityLevel.Text = If(row = -1, "", dvActivityLevels(row)("ActivityName"))

        End With
        ' This call sets FirstDate and LastDate, which Update_WeightChart on the next line depends
        ' on.
        Update_CalorieGauge()
        Update_WeightChart()
    End Sub

    ''' <summary>
    ''' Does nothing when no plan is open. It refills DailySum, derives the plan's date range, day
    ''' counts and average calories since FirstDate, and feeds the totals to the macronutrient graph
    ''' and the gauge.
    ''' </summary>
    Public Sub Update_CalorieGauge()
        ' Check if a plan is selected
        If IsNothing(wMain.page2) = False Then


            Dim dblAverage As Double

            ' Filldata for Calorie Gauge
            Data_User.DailySum_Adapter.Fill(dsUser, "DailySum")
            Dim dtDailySum As DataTable = dsUser.Tables("DailySum")
            Dim dtOptions As DataTable = dsUser.Tables("Options")

            ' Update Start Date
            ' Find First Date (first date with data)
            If IsDBNull(dtOptions.Rows(0)("StartDate")) Then
                ' Get Min Date
                If IsDBNull(dtDailySum.Compute("Min(DayDate)", "SumCals IS NOT NULL")) Then
                    FirstDate = Date.Today
                Else
                    FirstDate = dtDailySum.Compute("Min(DayDate)", "SumCals IS NOT NULL")
                End If
            Else
                ' Get StartDate
                FirstDate = dsUser.Tables("Options").Rows(0)("StartDate")
            End If

            ' Update End Date
            ' Find Last Date (last date with data)
            If IsDBNull(dtDailySum.Compute("Max(DayDate)", "SumCals IS NOT NULL")) Then
                ' With no logged calories, the range collapses to the single day FirstDate.
                LastDate = FirstDate
            Else
                LastDate = dtDailySum.Compute("Max(DayDate)", "SumCals IS NOT NULL")
            End If
            ' A StartDate after the last logged day also collapses the range to one day.
            If LastDate < FirstDate Then LastDate = FirstDate

            ' Total Days
            Dim intTotalDays As Double = DateDiff(DateInterval.Day, FirstDate, LastDate) + 1

            ' Average Calories
            ' Find average for dailysum records (day_id) with date >= Weight Chart's Start date
            Dim intPlannedRecords As Double = dtDailySum.Compute("Count(Day_ID)", "SumCals IS NOT NULL AND DayDate >= '" & FirstDate.ToString(strDateFormat) & "'")
            ' A zero count would divide by zero, so the average is set to 0 instead.
            If intPlannedRecords = 0 Then
                dblAverage = 0
            Else
                ' E.g. 3 logged days totalling 5000 give 1666.67, which rounds to 1667.
                dblAverage = Math.Round(dtDailySum.Compute("Sum(SumCals)", "(SumCals IS NOT NULL) AND (DayDate >= '" & FirstDate.ToString(strDateFormat) & "')") / intPlannedRecords)
            End If

            ' Update Fields
            txtStartDate.Text = FirstDate.ToLongDateString
            txtEndDate.Text = LastDate.ToLongDateString
            ' For 10 days this reads "10 (1 weeks and 3 days)": Int(10/7) is 1 and 10 - 7 is 3.
            txtTotalDays.Text = intTotalDays & " (" & Int(intTotalDays / 7) & " weeks and " & intTotalDays - Int(intTotalDays / 7) * 7 & " days)"
            txtPlannedDays.Text = intPlannedRecords
            txtAverageCals.Text = dblAverage


            ' Calorie Gauge - Maximum/Adjusted Calories
            Dim dblMaxCals As Double = 0
            ' A missing MaxCalories is treated as 0.
            If IsDBNull(dtOptions.Rows(0)("MaxCalories")) = False Then dblMaxCals = dtOptions.Rows(0)("MaxCalories")
            txtMaxCals.Text = dblMaxCals

            ' Calculate Sums for Carbs,Protein,Fat,Alcohol
            Dim dblCarbs, dblProtein, dblFat, dblAlcohol As Double
            ' Each sum is computed twice: first to detect DBNull, which means no matching rows,
            ' then to read the value. Otherwise the total stays 0.
            If IsDBNull(dtDailySum.Compute("Sum(SumCarbs)", "(SumCarbs IS NOT NULL) AND (DayDate >= '" & FirstDate.ToString(strDateFormat) & "')")) = False Then
                dblCarbs = dtDailySum.Compute("Sum(SumCarbs)", "(SumCarbs IS NOT NULL) AND (DayDate >= '" & FirstDate.ToString(strDateFormat) & "')")
            End If
            If IsDBNull(dtDailySum.Compute("Sum(SumProtein)", "(SumProtein IS NOT NULL) AND (DayDate >= '" & FirstDate.ToString(strDateFormat) & "')")) = False Then
                dblProtein = dtDailySum.Compute("Sum(SumProtein)", "(SumProtein IS NOT NULL) AND (DayDate >= '" & FirstDate.ToString(strDateFormat) & "')")
            End If
            If IsDBNull(dtDailySum.Compute("Sum(SumFat)", "(SumFat IS NOT NULL) AND (DayDate >= '" & FirstDate.ToString(strDateFormat) & "')")) = False Then
                dblFat = dtDailySum.Compute("Sum(SumFat)", "(SumFat IS NOT NULL) AND (DayDate >= '" & FirstDate.ToString(strDateFormat) & "')")
            End If
            If IsDBNull(dtDailySum.Compute("Sum(SumAlcohol)", "(SumAlcohol IS NOT NULL) AND (DayDate >= '" & FirstDate.ToString(strDateFormat) & "')")) = False Then
                dblAlcohol = dtDailySum.Compute("Sum(SumAlcohol)", "(SumAlcohol IS NOT NULL) AND (DayDate >= '" & FirstDate.ToString(strDateFormat) & "')")
            End If

            ' Update the Macronutrition
            ctlMacroNutrientRatio.UpdateGraph(dblCarbs, dblProtein, dblFat, dblAlcohol,
                                                 IIf(IsNumeric(dtOptions.Rows(0)("RatioCarbs")), dtOptions.Rows(0)("RatioCarbs"), 0),
                                                 IIf(IsNumeric(dtOptions.Rows(0)("RatioProtein")), dtOptions.Rows(0)("RatioProtein"), 0),
                                                 IIf(IsNumeric(dtOptions.Rows(0)("RatioFat")), dtOptions.Rows(0)("RatioFat"), 0),
                                                 IIf(IsNumeric(dtOptions.Rows(0)("RatioAlcohol")), dtOptions.Rows(0)("RatioAlcohol"), 0))


            ' Update the Gauge Control value
            '    value = averageCalories - dblMaxCals
            Dim dblDifference As Double = dblAverage - dblMaxCals

            ' Positive when the average is above the maximum and negative below it; e.g. an
            ' average of 2100 and a maximum of 1800 give 300. With no MaxCalories the gauge
            ' receives the raw average.
            ctlCalorieGauge.Update_Gauge(dblDifference)

        End If
    End Sub

    ''' <summary>
    ''' Does nothing when no plan is open. It plots the recorded weights in the Days table between
    ''' FirstDate and LastDate in the unit chosen by the radio buttons; Days is not refilled here.
    ''' </summary>
    Private Sub Update_WeightChart()

        ' Check if a plan is selected
        If IsNothing(wMain.page2) = False Then

            Dim strUnitName As String = ""
            Dim strKgLb As String = ""

            ' Find out if Kilograms or Pounds and generate needed information
            ' KgLb = 1 ....... Kilograms
            ' KgLb = 2 ....... Pounds
            Dim dtDays As DataTable = dsUser.Tables("Days")

            ' Keeps only days with a recorded weight inside the range, in date order, so points
            ' and labels line up.
            Dim sDataView = New DataView(dtDays, "" _
                                         & "CurrentWeight IS NOT NULL AND (DayDate >= '" & FirstDate.ToString(strDateFormat) & "')" _
                                         & " AND (DayDate <= '" & LastDate.ToString(strDateFormat) & "')" _
                                         & "",
                                        "DayDate ASC",
                                        DataViewRowState.CurrentRows)

            Dim intKgLb As Integer
            ' The unit comes from the radio buttons, not from the plan's KgLb option.
            If rbLbs.IsChecked Then intKgLb = 2 Else intKgLb = 1

            Select Case intKgLb
                Case 1
                    strKgLb = "WeightKg"
                    strUnitName = "kilograms"
                Case 2
                    strKgLb = "WeightLbs"
                    strUnitName = "pounds"
            End Select

            ' Each weight is rounded to one decimal, e.g. 81.46 becomes 81.5.
            Dim arrWeight() As Double = sDataView.Cast(Of DataRowView).Select(Function(row) Math.Round(CDbl(row.Item(strKgLb)), 1)).ToArray
            ' Axis labels use the default string form of DayDate, one per plotted point.
            Dim arrDates() As String = sDataView.Cast(Of DataRowView).Select(Function(row) CStr(row("DayDate"))).ToArray

            lineSeries.Values = New ChartValues(Of Double)(arrWeight)
            lineSeries.Title = "Weight in " & strUnitName
            AxisX.Labels = arrDates
            AxisY.Title = "Weight in " & strUnitName

        End If
    End Sub

    ''' <summary>
    ''' Both unit buttons redraw the chart; before a plan is open the page2 guard makes this a
    ''' no-op.
    ''' </summary>
    Private Sub rbLbs_Checked(sender As Object, e As RoutedEventArgs) Handles rbLbs.Checked
        Update_WeightChart()

    End Sub

    Private Sub rbKg_Checked(sender As Object, e As RoutedEventArgs) Handles rbKg.Checked
        Update_WeightChart()
    End Sub

#End Region

#Region " Tips of the day "

    ''' <summary>
    ''' Advances the saved tip number at most once per day, wrapping from intTipCount to 1, then
    ''' shows the tip's short RTF text. E.g. with 40 tips and TipNumber 40 on a new day, tip 1 is
    ''' shown.
    ''' </summary>
    Private Sub Update_Tip()

        Dim intTipNumber As Integer = My.Settings.TipNumber

        ' Check if Tip was shown today
        If My.Settings.TipDate < Date.Today Then
            ' Get next tip
            My.Settings.TipDate = Date.Today
            If intTipNumber = intTipCount Then intTipNumber = 1 Else intTipNumber += 1
            My.Settings.TipNumber = intTipNumber
            My.Settings.Save()
        End If

        ' Update txtTip1 for Tip's number
        txtTip1.Text = intTipNumber
        ' Update txtTip2 for total Tips
        txtTip2.Text = intTipCount

        Dim txtRange As New TextRange(txtRich.Document.ContentStart, txtRich.Document.ContentEnd)
        ' Set specific content
        Dim strRTF As String = dsApp.Tables("Tips").Rows(intTipNumber - 1).Item("ShortText")
        ' The RTF text is turned into ASCII bytes so TextRange.Load can read it as an RTF stream.
        Dim byteArray As Byte() = Encoding.ASCII.GetBytes(strRTF)
        Dim stream = New MemoryStream(byteArray)
        txtRange.Load(stream, DataFormats.Rtf)

    End Sub

    ''' <summary>
    ''' Steps back, wrapping from tip 1 to the last tip. TipDate was already set by Update_Tip, so
    ''' the redisplay does not advance again.
    ''' </summary>
    Private Sub cmdPrevTip_Click(sender As Object, e As RoutedEventArgs) Handles cmdPrevTip.Click
        Dim intTipNumber As Integer = My.Settings.TipNumber
        If intTipNumber = 1 Then intTipNumber = intTipCount Else intTipNumber -= 1
        My.Settings.TipNumber = intTipNumber
        My.Settings.Save()
        Update_Tip()
    End Sub

    ''' <summary>
    ''' When TipDate is earlier than today, the daily step runs first, so one click moves two tips:
    ''' from 5 it saves 6, then 7.
    ''' </summary>
    Private Sub cmdNextTip_Click(sender As Object, e As RoutedEventArgs) Handles cmdNextTip.Click
        Dim intTipNumber As Integer = My.Settings.TipNumber

        ' Check if Tip was shown today
        If My.Settings.TipDate < Date.Today Then
            ' Get next tip
            My.Settings.TipDate = Date.Today
            If intTipNumber = intTipCount Then intTipNumber = 1 Else intTipNumber += 1
            My.Settings.TipNumber = intTipNumber
            My.Settings.Save()
        End If

        If intTipNumber = intTipCount Then intTipNumber = 1 Else intTipNumber += 1
        My.Settings.TipNumber = intTipNumber
        My.Settings.Save()
        Update_Tip()
    End Sub

    ''' <summary>
    ''' Loads the current tip's long RTF text into a ViewTip page and navigates to it. This text is
    ''' fetched by Tip_ID equal to the tip number, while Update_Tip picks its text by row position.
    ''' </summary>
    Private Sub cmdViewTip_Click(sender As Object, e As RoutedEventArgs) Handles cmdViewTip.Click
        Dim formTip As New ViewTip
        Dim strRTF As String
        Dim intTipNumber As Integer = My.Settings.TipNumber

        Dim txtRange As New TextRange(formTip.txtRich.Document.ContentStart, formTip.txtRich.Document.ContentEnd)
        Dim strSQL As String = "SELECT LongText FROM Tips WHERE Tip_ID = @TipID"
        Using cmd As New SQLiteCommand(strSQL, Data_App.Connection)
            cmd.Parameters.AddWithValue("@TipID", intTipNumber)
            Using reader As SQLiteDataReader = cmd.ExecuteReader()
                reader.Read()
                strRTF = reader.GetString(0)
            End Using
        End Using
        Dim byteArray As Byte() = Encoding.ASCII.GetBytes(strRTF)
        Dim m As New MemoryStream(byteArray)
        txtRange.Load(m, DataFormats.Rtf)
        ' The stream is rewound after loading and handed to the ViewTip page so it can be read
        ' again from the start.
        m.Position = 0

        ' Assign data
        formTip.txtTip1.Text = txtTip1.Text
        formTip.txtTip2.Text = txtTip2.Text
        formTip.stream = m

        ' Open this page
        wMain.FramePage.Content = formTip

    End Sub

    ''' <summary>
    ''' Hides the tips panel and the main window's tips picture, and saves the choice so
    ''' Page_Initialized keeps it hidden next time.
    ''' </summary>
    Private Sub cmdHide_Click(sender As Object, e As RoutedEventArgs) Handles cmdHide.Click
        ' Hide it
        TipsGrid.Visibility = Visibility.Collapsed
        wMain.picShowTips.Visibility = Visibility.Collapsed
        ' Save it's new settings
        My.Settings.TipsVisibility = Visibility.Collapsed
        My.Settings.Save()
    End Sub

#End Region

#Region " Purchase and Activate "

    ''' <summary>
    ''' Opens the purchase window modally, centred on the main window.
    ''' </summary>
    Private Sub cmdPurchase_Click(sender As Object, e As RoutedEventArgs) Handles cmdPurchase.Click
        Dim formPurchase As New Purchase

        ' Center the Window on this Window
        formPurchase.Owner = wMain
        formPurchase.WindowStartupLocation = WindowStartupLocation.CenterOwner

        ' Get the Control screen position for Placement
        Dim lSize As New LayoutSize
        lSize.Update(formPurchase)

        ' Show it
        formPurchase.ShowDialog()
    End Sub

    ''' <summary>
    ''' Code entry is handled entirely by TrialVersion.EnterCode.
    ''' </summary>
    Private Sub cmdActivate_Click(sender As Object, e As RoutedEventArgs) Handles cmdActivate.Click
        TrialVersion.EnterCode()
    End Sub

#End Region

End Class
