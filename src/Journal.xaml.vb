Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media


Public Class Journal
    Private con As SQLiteConnection
    Private ds As DataSet
    Private coDays As CollectionViewSource
    Private dvBreakfast, dvLunch, dvDinner, dvAnytime, dvDays As DataView
    Private dvFavorites, dvAerobic, dvResistance As DataView
    Private rowview As DataRowView
    Private row As DataRow
    Private sql As String
    Private intFind As Integer
    Private strCurrentDay, strCurrentDay1, strCurrentDay2, strCurrentDay3, strCurrentDay4 As String
    Private SetDateFlag As Boolean
    Private dr As DataRow
    ''' <summary>
    ''' The field initializer reads Application.Current.MainWindow at construction, so the main
    ''' window must already be a MainWindow by then.
    ''' </summary>
    Private wMain As MainWindow = CType(Application.Current.MainWindow, MainWindow)

    Public ReadOnly Property Favs_View() As DataView
        Get
            Return dvFavorites
        End Get
    End Property

    Public ReadOnly Property Favs_da() As SQLiteDataAdapter
        Get
            Return Data_User.Favorites_Adapter
        End Get
    End Property

    Public ReadOnly Property Favs_dt() As DataTable
        Get
            Return ds.Tables("Favorites")
        End Get
    End Property

    Public ReadOnly Property Favs_added2row() As DataRow
        Get
            Return Data_User.Added2Favorites_Row()
        End Get
    End Property

    Public Property wFoodSearch As FoodSearch

    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        con = Data_User.Connection
        ds = Data_User.Dataset

        'Favorites listview
        dvFavorites = New DataView(ds.Tables("Favorites"), "", "FoodDesc ASC", DataViewRowState.CurrentRows)
        listFavorites.ItemsSource = dvFavorites
        listFavorites.SelectedValuePath = "Fav_ID"

        'CollectionViewSource as data source for controls bound to ds.Tables["Days"]
        coDays = New CollectionViewSource With {.Source = ds.Tables("Days").DefaultView}
        coDays.View.SortDescriptions.Add(New ComponentModel.SortDescription("DayDate", ComponentModel.ListSortDirection.Ascending))
        ' Bindings such as Notes, CurrentWeight and DayDate follow the view's CurrentItem, so moving its
        ' position changes the displayed day.
        DataContext = coDays.View

        'Define DataViews with a sort, empty filter, and RowState
        dvDays = New DataView(ds.Tables("Days"), "", "DayDate ASC", DataViewRowState.CurrentRows)

        dvBreakfast = New DataView(ds.Tables("Entries"), "", "EntryTimeStamp ASC", DataViewRowState.CurrentRows)
        ' Until UpdateEntries sets a day filter, these views show only rows with meal time 0. The
        ' meal tabs use Tags 1 to 4.
        dvBreakfast.RowFilter = "[fkMealTime_ID] = 0"

        dvLunch = New DataView(ds.Tables("Entries"), "", "EntryTimeStamp ASC", DataViewRowState.CurrentRows)
        dvLunch.RowFilter = "[fkMealTime_ID] = 0"

        dvDinner = New DataView(ds.Tables("Entries"), "", "EntryTimeStamp ASC", DataViewRowState.CurrentRows)
        dvDinner.RowFilter = "[fkMealTime_ID] = 0"

        dvAnytime = New DataView(ds.Tables("Entries"), "", "EntryTimeStamp ASC", DataViewRowState.CurrentRows)
        dvAnytime.RowFilter = "[fkMealTime_ID] = 0"

        'Set ItemsSource for all DataGrids
        gridEntries1.ItemsSource = dvBreakfast
        gridEntries2.ItemsSource = dvLunch
        gridEntries3.ItemsSource = dvDinner
        gridEntries4.ItemsSource = dvAnytime

        gridEntries1.SelectedValuePath = "Entry_ID"
        gridEntries2.SelectedValuePath = "Entry_ID"
        gridEntries3.SelectedValuePath = "Entry_ID"
        gridEntries4.SelectedValuePath = "Entry_ID"

        'DataRow variable for the Options table
        dr = ds.Tables("Options").Rows(0)

        'Define exercise views
        dvAerobic = New DataView(Data_App.Dataset.Tables("Exercises"), "Type = 1", "descExercise ASC", DataViewRowState.CurrentRows)
        dvResistance = New DataView(Data_App.Dataset.Tables("Exercises"), "Type = 2", "descExercise ASC", DataViewRowState.CurrentRows)

        descAerobic.ItemsSource = dvAerobic
        descResistance.ItemsSource = dvResistance

        'Event handlers on Dataset's Entries table
        AddHandler ds.Tables("Entries").RowChanged, AddressOf ds_Entries_OnRowUpdated


        If Data_User.IsSample Then
            'Don't try to navigate to a date in a sample database, no data
            UpdateEntries()
        Else
            'Display today
            Navigate2Date(Date.Today)
        End If

    End Sub

    Private Sub Page_Loaded(sender As Object, e As RoutedEventArgs)
    End Sub

    Private Sub ds_Entries_OnRowUpdated(sender As Object, args As DataRowChangeEventArgs)
        ' Only edits raise Change, for example the single event at EndEdit in OpenDetails. Added
        ' rows come through as Add, and DeleteEntry refreshes the totals itself after saving.
        If args.Action = DataRowAction.Change Then
            'Need to refresh the display in all four tabs
            UpdateEntries()
            UpdateWeek()
            UpdateGraph()
        End If
    End Sub

    Private Sub cmdPrev_Click(sender As Object, e As RoutedEventArgs) Handles cmdPrev.Click
        ' The date is parsed back from txtDate's bound text (yyyy-MM-dd), so changing that
        ' StringFormat changes what CDate receives here and in cmdNext_Click.
        Navigate2Date(DateAdd("d", -1, CDate(txtDate.Text)))
    End Sub

    Private Sub cmdNext_Click(sender As Object, e As RoutedEventArgs) Handles cmdNext.Click
        Navigate2Date(DateAdd("d", 1, CDate(txtDate.Text)))
    End Sub

    Private Sub Navigate2Date(theDate As DateTime)
        Dim oldRowCount As Integer

        'Add DataRow with the new date to ds.Tables["Days"] if the date isn't found there

        'Always start with a new row for the ds.Tables["Days"] DataTable
        row = ds.Tables("Days").NewRow()

        'dvDays is the DataView of the ds.Tables["Days"] table sorted by Day, use it to look for the
        'DayDate, it returns a -1 if not found
        intFind = dvDays.Find(theDate)
        ' A date with no Days row gets a new row here, so every visited date ends up in the table.
        If intFind = -1 Then
            'Day isn't in the ds.Tables["Days"] table
            oldRowCount = ds.Tables("Days").Rows.Count
            'Add a new row
            row("DayDate") = theDate
            row("WeightKgLb") = 2
            ds.Tables("Days").Rows.Add(row)
            ' dvDays and coDays.View both sort the same Days rows by DayDate ascending. That makes
            ' a position found in dvDays valid for MoveCurrentToPosition, and both sorts must stay
            ' identical.
            intFind = dvDays.Find(theDate)
            'If the days table grows from 0 to 1, the coDays collectionviewsource needs to be refreshed
            'or currentitem and coDays.view.CurrentPosition will be equal to minus one forever.
            If oldRowCount = 0 Then
                coDays.View.Refresh()
            End If
        End If

        'Move the position of coDays.View the one where intfind was found
        coDays.View.MoveCurrentToPosition(intFind)

        UpdateEntries()
        UpdateWeek()
        UpdateGraph()

        ' The flag keeps ctlDatePicker_SelectedDateChanged from calling Navigate2Date again when
        ' the picker is set from code.
        SetDateFlag = True
        ctlDatePicker.SelectedDate = theDate
        SetDateFlag = False

    End Sub

    Private Sub UpdateEntries()
        'Get the current DataRowView from the CollectionViewSource.View
        rowview = CType(coDays.View.CurrentItem, DataRowView)

        'Set a filter on all four DataViews for the meals
        'to show only those entries for the current date
        strCurrentDay = "[fkDay_ID] = " & rowview.Row("Day_ID")

        'Breakfast
        strCurrentDay1 = strCurrentDay & " AND [fkMealTime_ID] = 1"
        dvBreakfast.RowFilter = strCurrentDay1

        'Lunch
        strCurrentDay2 = strCurrentDay & " AND [fkMealTime_ID] = 2"
        dvLunch.RowFilter = strCurrentDay2

        'Dinner
        strCurrentDay3 = strCurrentDay & " AND [fkMealTime_ID] = 3"
        dvDinner.RowFilter = strCurrentDay3

        'Anytime
        strCurrentDay4 = strCurrentDay & " AND [fkMealTime_ID] = 4"
        dvAnytime.RowFilter = strCurrentDay4

        'See if any entries have been found for the 4 meal times and display sum of TotalCals
        'in the appropriate total box
        If IsDBNull(ds.Tables("Entries").Compute("SUM(TotalCals)", strCurrentDay1)) = False Then
            ' Compute returns DBNull when no rows match the filter, and an empty meal then shows a
            ' blank total.
            txtSum1.Text = CDbl(ds.Tables("Entries").Compute("SUM(TotalCals)", strCurrentDay1)).ToString("F1")
        Else
            txtSum1.Text = ""
        End If
        If IsDBNull(ds.Tables("Entries").Compute("SUM(TotalCals)", strCurrentDay2)) = False Then
            txtSum2.Text = CDbl(ds.Tables("Entries").Compute("SUM(TotalCals)", strCurrentDay2)).ToString("F1")
        Else
            txtSum2.Text = ""
        End If
        If IsDBNull(ds.Tables("Entries").Compute("SUM(TotalCals)", strCurrentDay3)) = False Then
            txtSum3.Text = CDbl(ds.Tables("Entries").Compute("SUM(TotalCals)", strCurrentDay3)).ToString("F1")
        Else
            txtSum3.Text = ""
        End If
        If IsDBNull(ds.Tables("Entries").Compute("SUM(TotalCals)", strCurrentDay4)) = False Then
            txtSum4.Text = CDbl(ds.Tables("Entries").Compute("SUM(TotalCals)", strCurrentDay4)).ToString("F1")
        Else
            txtSum4.Text = ""
        End If

        'Update Page1's CalorieGauge
        wMain.page1.Update_CalorieGauge()

        'Update dayNum/weekNum display on the DateNavigator
        UpdateDayWeek()

    End Sub

    Public Sub UpdateWeek()
        ' VB bounds are inclusive, so this holds indexes 0..7: index 0 collects the week total and
        ' indexes 1..7 hold the days in tracking-week order.
        Dim Week(7) As Double
        Dim WeekDS As New DataSet
        Dim theFormat As String = "yyyy-MM-dd 00:00:00"
        Dim dStart As Date
        Dim dEnd As Date
        Dim theDate As Date
        Dim intSelectedDay As Integer
        Dim intFirstDay As Integer
        Dim MaxCalories As Double
        Dim RelativeDay As Integer
        Dim TextCtlName As String
        Dim TextCtlCals As String
        Dim intActualWeekday As Integer

        'The strategy:
        'Build a week array for the most recent week

        'Determine the first and last days of the week
        'based on the selected day and the Options.FirstDayOfWeek
        rowview = CType(coDays.View.CurrentItem, DataRowView)
        theDate = CDate(rowview.Row("DayDate"))
        intSelectedDay = Weekday(theDate, FirstDayOfWeek.Sunday)
        intFirstDay = Weekday(wMain.page1.FirstDate, FirstDayOfWeek.Sunday)
        MaxCalories = CDbl(IIf(IsNumeric(ds.Tables("Options").Rows(0)("MaxCalories")), ds.Tables("Options").Rows(0)("MaxCalories"), 0))
        ' Worked example: if FirstDate is a Wednesday (4) and the selected day is a Monday (2),
        ' RelativeDay is 2, which becomes -5. The week then runs from the Wednesday before the
        ' selected day to the Tuesday after it. RelativeDay always ends up in -6..0, so the
        ' selected day always falls inside dStart..dEnd.
        RelativeDay = intFirstDay - intSelectedDay
        If RelativeDay > 0 Then
            RelativeDay -= 7
        End If
        dStart = DateAdd("d", RelativeDay, theDate)
        dEnd = DateAdd("d", RelativeDay + 6, theDate)

        'Create an SQL statement to get all sums for this week
        'Use form yyyy-mm-dd 00:00:00
        'F-ing SQLite likes it that way
        sql = "SELECT Entries.fkDay_ID,
        SUM(Entries.FoodKcals * Entries.FoodPortion * Entries.UOMFactor) AS SumCals,Days.DayDate
        FROM Days INNER JOIN Entries ON Days.Day_ID = Entries.fkDay_ID
        GROUP BY Entries.fkDay_ID, Days.DayDate
        HAVING [Days].[DayDate] >= @dStart And [Days].[DayDate] <= @dEnd ORDER BY Days.DayDate;"

        'Build new table
        Using da As New SQLiteDataAdapter(sql, con)
            ' Both ends are passed as text in theFormat and the range is inclusive at both ends.
            da.SelectCommand.Parameters.AddWithValue("@dStart", dStart.ToString(theFormat))
            da.SelectCommand.Parameters.AddWithValue("@dEnd", dEnd.ToString(theFormat))
            da.Fill(WeekDS, "Week")
        End Using

        'Load the Week(array containing the week's data
        For ctr As Integer = 0 To WeekDS.Tables("Week").Rows.Count - 1
            ' Item(1) is SumCals and Item(2) is DayDate, by column order in the SELECT, so
            ' reordering that column list breaks this loop. Weekday with CType(intFirstDay,
            ' FirstDayOfWeek) works because the enum runs Sunday=1..Saturday=7, the same numbering
            ' as intFirstDay. The tracking week's first weekday therefore maps to index 1; with a
            ' Wednesday start, Tuesday maps to 7.
            If Not IsDBNull(WeekDS.Tables("Week").Rows(ctr).Item(1)) Then
                'Which Weekday for each entry
                Week(Weekday(CDate(WeekDS.Tables("Week").Rows(ctr).Item(2)), CType(intFirstDay, FirstDayOfWeek))) = CDbl(WeekDS.Tables("Week").Rows(ctr).Item(1))
            End If
        Next

        'Load the textboxes and -1 out the bottom line if the week isn't complete
        For ctr As Integer = 1 To 7
            'make textctlname a string from "txtDay" + right of str(ctr)
            TextCtlName = "txtDay" & Right(Str(ctr), 1)
            'make textctlcals a string from "txtDay" + right of str(ctr) + "Cals"
            TextCtlCals = "txtDay" & Right(Str(ctr), 1) & "Cals"

            ' Week(0) accumulates the seven day totals, with substituted days included.
            Week(0) += Week(ctr)

            'If the weekly daily total is null or zero put max calories else put the total
            If Week(ctr) = 0 Then
                ' A day with no entries, or a zero total, is counted as eating exactly
                ' MaxCalories. Example: MaxCalories 2000 and five days logged at 1800 give 9000 +
                ' 4000 = 13000, so the average is 1857.1 and the balance is 14000 - 13000 = 1000.
                Week(0) += MaxCalories

                'Looks like this - txtDay2Cals.Text = MaxCalories.ToString("F1")
                CType(FindName(TextCtlCals), TextBox).Text = MaxCalories.ToString("F1")
                'Looks like this - txtDay2Cals.Foreground = Brushes.#C0C0C0
                CType(FindName(TextCtlCals), TextBox).Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#C0C0C0"), Color))
            Else
                'Looks like this - txtDay2Cals.Text = Week(ctr).ToString("F1")
                CType(FindName(TextCtlCals), TextBox).Text = Week(ctr).ToString("F1")
                CType(FindName(TextCtlCals), TextBox).Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#000000"), Color))
            End If

            'What Actual Weekday?
            intActualWeekday = Weekday(DateAdd("d", RelativeDay + ctr - 1, theDate), FirstDayOfWeek.Sunday)
            ' ctr 1 is dStart's weekday and each later box is one day on.
            CType(FindName(TextCtlName), TextBox).Text = WeekdayName(intActualWeekday, False, FirstDayOfWeek.Sunday)
            ' A seven-day span holds each weekday once, so only the selected day matches.
            If intActualWeekday = intSelectedDay Then
                CType(FindName(TextCtlName), TextBox).FontWeight = FontWeights.Bold
                CType(FindName(TextCtlCals), TextBox).FontWeight = FontWeights.Bold
                CType(FindName(TextCtlName), TextBox).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFDD9"), Color))
                CType(FindName(TextCtlCals), TextBox).Background = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FFFDD9"), Color))
            Else
                CType(FindName(TextCtlName), TextBox).FontWeight = FontWeights.Normal
                CType(FindName(TextCtlCals), TextBox).FontWeight = FontWeights.Normal
                CType(FindName(TextCtlName), TextBox).ClearValue(TextBox.BackgroundProperty)
                CType(FindName(TextCtlCals), TextBox).ClearValue(TextBox.BackgroundProperty)
            End If
        Next

        ' The average and balance always cover seven days, including the substituted ones.
        txtAvgCals.Text = (Math.Round(Week(0) / 7, 1)).ToString("F1")
        txtBalCals.Text = (Math.Round(MaxCalories * 7 - Week(0), 1)).ToString("F1")
        If Math.Round(MaxCalories * 7 - Week(0), 1) < 0 Then
            txtBalCals.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#FF0000"), Color))
        Else
            txtBalCals.Foreground = New SolidColorBrush(CType(ColorConverter.ConvertFromString("#000000"), Color))
        End If
        ' dStart is turned into text in the current culture's date format.
        txtWeekOf.Text = "Week of " & dStart

    End Sub

    Public Sub UpdateGraph()
        'Get the current DataRowView from the CollectionViewSource
        'must actually get rowview again since the rowview variable may be pointing to another view/table
        rowview = CType(coDays.View.CurrentItem, DataRowView)

        'Filter the entries dataview  to the current day and fill the
        'values into MacroNutritentRatio user control procedure call
        strCurrentDay = "[fkDay_ID] = " & rowview.Row.Item("Day_ID")
        Dim Carbs As Double
        If IsDBNull(ds.Tables("Entries").Compute("SUM(TotalCarbs)", strCurrentDay)) = False Then
            Carbs = CDbl(ds.Tables("Entries").Compute("SUM(TotalCarbs)", strCurrentDay))
        End If
        Dim Protein As Double
        If IsDBNull(ds.Tables("Entries").Compute("SUM(TotalProtein)", strCurrentDay)) = False Then
            Protein = CDbl(ds.Tables("Entries").Compute("SUM(TotalProtein)", strCurrentDay))
        End If
        Dim Fat As Double
        If IsDBNull(ds.Tables("Entries").Compute("SUM(TotalFat)", strCurrentDay)) = False Then
            Fat = CDbl(ds.Tables("Entries").Compute("SUM(TotalFat)", strCurrentDay))
        End If
        Dim Alcohol As Double
        If IsDBNull(ds.Tables("Entries").Compute("SUM(TotalAlcohol)", strCurrentDay)) = False Then
            Alcohol = CDbl(ds.Tables("Entries").Compute("SUM(TotalAlcohol)", strCurrentDay))
        End If

        ' Non-numeric ratio settings are passed as 0, here and in the dialogs below.
        ctlMacroNutrientRatio.UpdateGraph(Carbs, Protein, Fat, Alcohol,
                                          CDbl(IIf(IsNumeric(dr.Item("RatioCarbs")), dr.Item("RatioCarbs"), 0)),
                                          CDbl(IIf(IsNumeric(dr.Item("RatioProtein")), dr.Item("RatioProtein"), 0)),
                                          CDbl(IIf(IsNumeric(dr.Item("RatioFat")), dr.Item("RatioFat"), 0)),
                                          CDbl(IIf(IsNumeric(dr.Item("RatioAlcohol")), dr.Item("RatioAlcohol"), 0)))

    End Sub

    Public Sub UpdateDayWeek()
        ' For a Day interval, DateDiff ignores the weekday and first-week arguments.
        Dim DayNum As Integer

        'Find current day number off from the coDays.view CollectionView position
        DayNum = DateDiff(DateInterval.Day, wMain.page1.FirstDate,
                          CDate(coDays.View.CurrentItem("DayDate")), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

        'Set the text values for the two textboxes
        txtWeek.Text = CStr(Int(DayNum / 7) + 1)
        ' DayNum is zero-based from FirstDate. Example: DayNum 9 gives Week 2, Day 3. Int floors,
        ' so a date one day before FirstDate (DayNum -1) shows Week 0, Day 7.
        txtDay.Text = CStr(DayNum - Int(DayNum / 7) * 7 + 1)
    End Sub

    Private Sub cmdFirst_Click(sender As Object, e As RoutedEventArgs) Handles cmdFirst.Click
        Navigate2Date(wMain.page1.FirstDate)
    End Sub

    Private Sub cmdLast_Click(sender As Object, e As RoutedEventArgs) Handles cmdLast.Click
        Navigate2Date(wMain.page1.LastDate)
    End Sub

    Private Sub cmdQAadd_Click(sender As Object, e As RoutedEventArgs) Handles cmdQAadd.Click
        'Respond to a Selection = Enter in the QAcals textbox
        Selection_Made()
    End Sub

    Private Sub cmdQAreset_Click(sender As Object, e As RoutedEventArgs) Handles cmdQAreset.Click
        QA_Reset()
    End Sub

    Private Sub QA_Reset()
        txtQAdesc.Text = Nothing
        txtQAcals.Text = Nothing
        rb100g.IsChecked = True
        Me.txtQAqty.Text = "100"
        txtQAdesc.Focus()
        UpdateQAtotalcals()
    End Sub

    ''' <summary>
    ''' Quick add stores UOMFactor = 1/qty: per 100 g gives 0.01 and per portion gives 1. Example:
    ''' 250 kcal per 100 g at 150 g gives 250 * 150 * 0.01 = 375, the same figure UpdateQAtotalcals
    ''' shows.
    ''' </summary>
    Private Sub Selection_Made()
        'Insert qty aspect into a new entry
        Dim qty As Integer
        Dim uom As String

        'Determine grams from wt box/100 or portion
        If rb100g.IsChecked Then
            'Grams selected
            qty = 100
            uom = "gram"
        Else
            'Portions selected
            qty = 1
            uom = "portion"
        End If

        'Write to the entries db table, let DataGrid1 display it
        'create a new entry for the meal table
        row = ds.Tables("Entries").NewRow
        'get current rowview in coDays collectionview
        rowview = CType(coDays.View.CurrentItem, DataRowView)

        ' The tab Tag ("1".."4") is both the meal time id and the gridEntries name suffix, so the
        ' two must stay in step.
        row("fkMealTime_ID") = tabMeals.SelectedItem.Tag
        row("FoodDesc") = txtQAdesc.Text
        ' Non-numeric text leaves FoodKcals or FoodPortion as DBNull, so that entry's computed
        ' totals are null.
        If IsNumeric(txtQAcals.Text) Then row("FoodKcals") = txtQAcals.Text
        If IsNumeric(Me.txtQAqty.Text) Then row("FoodPortion") = Me.txtQAqty.Text
        row("UOMDesc") = uom
        'Kludge, get uom factor table based on uom desc
        row("UOMFactor") = 1 / (qty)
        row("fkDay_ID") = rowview.Row("Day_ID")   'point ot the foreign key constraint
        row("EntryTimeStamp") = Date.Now()

        ds.Tables("Entries").Rows.Add(row)

        'Select and scroll the entry into view on the appropriate entries datagrid
        Select_Scroll_Into_View(CType(FindName("gridEntries" & tabMeals.SelectedItem.Tag), DataGrid))

        QA_Reset()

    End Sub

    Private Sub txtQAcals_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtQAcals.GotFocus
        txtQAcals.SelectAll()
    End Sub

    Private Sub txtQAcals_TextChanged() Handles txtQAcals.TextChanged
        'Update the total cals
        UpdateQAtotalcals()
    End Sub

    Private Sub txtQAqty_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles txtQAqty.ValueChanged
        'Update the total cals
        UpdateQAtotalcals()
    End Sub

    Private Sub txtQAqty_KeyDown(sender As Object, e As KeyEventArgs) Handles txtQAqty.KeyDown
        ' Enter adds only while the calculator popup is closed. The plus and minus keys open the
        ' popup rather than typing.
        If e.Key = Key.Enter And txtQAqty.IsOpen = False Then
            Selection_Made()
        End If
        If (e.Key = Key.OemPlus Or e.Key = Key.OemMinus Or e.Key = Key.Add Or e.Key = Key.Subtract) And txtQAqty.IsOpen = False Then
            txtQAqty.IsOpen = True
        End If
    End Sub

    Private Sub UpdateQAtotalcals()
        'Get the total calories from kcals and multiplier of weight and 100g OR qty
        'This routine is invoked as early as during InitializeComponent due to changes in the
        'bindings of TWO! controls, so protect against calamity by checking .IsLoaded
        If Me.IsLoaded Then
            Dim multiplier As Integer
            Dim foodweight, foodkcals As Double

            If rb100g.IsChecked Then
                multiplier = 100
            Else
                multiplier = 1
            End If

            foodkcals = CDbl(IIf(IsNumeric(txtQAcals.Text), txtQAcals.Text, 0))
            foodweight = CDbl(IIf(IsNumeric(Me.txtQAqty.Text), Me.txtQAqty.Text, 0))

            ' The F1 round-trip drops a trailing ".0": 375.0 shows as "375" and 12.34 as "12.3".
            txtQAtotalcals.Text = CStr(CDbl((foodkcals * (foodweight / multiplier)).ToString("F1")))
        End If
    End Sub

    Private Sub rb100g_Click(sender As Object, e As RoutedEventArgs) Handles rb100g.Click
        Me.txtQAqty.Text = "100"
        UpdateQAtotalcals()
    End Sub

    Private Sub rbPortion_Click(sender As Object, e As RoutedEventArgs) Handles rbPortion.Click
        Me.txtQAqty.Text = "1"
        UpdateQAtotalcals()
    End Sub

    Private Sub ctlDatePicker_SelectedDateChanged(sender As Object, e As SelectionChangedEventArgs) Handles ctlDatePicker.SelectedDateChanged
        ' Clearing the picker (no value) leaves the current day in place.
        If SetDateFlag = False AndAlso ctlDatePicker.SelectedDate.HasValue Then
            Navigate2Date(CType(ctlDatePicker.SelectedDate, Date))
        End If
    End Sub

    Private Sub txtWeight_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtWeight.TextChanged
        If String.IsNullOrEmpty(txtWeight.Text) = True Then
            'This forces the Binding's source to be set to Nothing
            Me.txtWeight.Text = Nothing
        End If
    End Sub

    ''' <summary>
    ''' This requires the ListView template to be a Border holding a ScrollViewer holding an
    ''' ItemsPresenter. The first column takes what the other columns leave. Example: presenter 400
    ''' and columns 70 + 60 + 70 give 400 - 200 - 8 = 192.
    ''' </summary>
    Private Sub listFavorites_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles listFavorites.SizeChanged
        If e.WidthChanged Then
            Dim gridFavorites As New GridView
            Dim decoratorFavorites As New Decorator
            Dim svFavorites As New ScrollViewer
            Dim ipFavorites As New ItemsPresenter
            Dim colwidth As Integer

            gridFavorites = CType(listFavorites.View, GridView)

            'Get the Border object
            decoratorFavorites = CType(VisualTreeHelper.GetChild(listFavorites, 0), Decorator)

            If decoratorFavorites IsNot Nothing Then
                'Get ScrollViewer
                svFavorites = CType(decoratorFavorites.Child, ScrollViewer)

                If svFavorites IsNot Nothing Then
                    'Get ItemsPresenter
                    ipFavorites = CType(svFavorites.Content, ItemsPresenter)

                    If ipFavorites IsNot Nothing Then

                        'resize the first column of the ListView to compensate for the size change in ItemsPresenter.
                        For ctr As Integer = 1 To gridFavorites.Columns.Count - 1
                            colwidth = CInt(colwidth + gridFavorites.Columns(ctr).ActualWidth)
                        Next
                        gridFavorites.Columns(0).Width = ipFavorites.ActualWidth - colwidth - 8
                    End If
                End If
            End If

        End If

    End Sub

    Private Sub OpenDetails(objGridEntries As DataGrid)
        Dim winDetails As New EntryDetails

        If objGridEntries.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", MsgBoxStyle.Exclamation, "View Details")
            Exit Sub
        End If

        rowview = CType(objGridEntries.SelectedItem, DataRowView)

        If IsDBNull(rowview.Item("FoodDesc")) = False Then winDetails.FoodDesc = CStr(rowview.Item("FoodDesc"))
        ' DirectCast to Double? unboxes only a boxed Double, so these columns must hold Double
        ' values.
        If IsDBNull(rowview.Item("FoodPortion")) = False Then winDetails.Portion = DirectCast(rowview.Item("FoodPortion"), Double?)
        If IsDBNull(rowview.Item("UOMDesc")) = False Then winDetails.UOM = CStr(rowview.Item("UOMDesc"))
        If IsDBNull(rowview.Item("UOMFactor")) = False Then winDetails.Factor = DirectCast(rowview.Item("UOMFactor"), Double?)
        If IsDBNull(rowview.Item("Notes")) = False Then winDetails.Notes = CStr(rowview.Item("Notes"))
        If IsDBNull(rowview.Item("FoodKcals")) = False Then winDetails.Cals = DirectCast(rowview.Item("FoodKcals"), Double?)
        If IsDBNull(rowview.Item("FoodProtein")) = False Then winDetails.Protein = DirectCast(rowview.Item("FoodProtein"), Double?)
        If IsDBNull(rowview.Item("FoodCarbs")) = False Then winDetails.Carbs = DirectCast(rowview.Item("FoodCarbs"), Double?)
        If IsDBNull(rowview.Item("FoodFat")) = False Then winDetails.Fat = DirectCast(rowview.Item("FoodFat"), Double?)
        If IsDBNull(rowview.Item("FoodAlcohol")) = False Then winDetails.Alcohol = DirectCast(rowview.Item("FoodAlcohol"), Double?)
        ' The timestamp goes to the window as text and isn't written back below.
        If IsDBNull(rowview.Item("EntryTimeStamp")) = False Then winDetails.TimeStamp = CStr(rowview.Item("EntryTimeStamp"))

        'Pass the current macro-nutrient ratio into the window
        winDetails.ratioCarbs = CDbl(IIf(IsNumeric(dr.Item("RatioCarbs")), dr.Item("RatioCarbs"), 0))
        winDetails.ratioProtein = CDbl(IIf(IsNumeric(dr.Item("RatioProtein")), dr.Item("RatioProtein"), 0))
        winDetails.ratioFat = CDbl(IIf(IsNumeric(dr.Item("RatioFat")), dr.Item("RatioFat"), 0))
        winDetails.ratioAlcohol = CDbl(IIf(IsNumeric(dr.Item("RatioAlcohol")), dr.Item("RatioAlcohol"), 0))

        winDetails.Owner = wMain
        winDetails.WindowStartupLocation = WindowStartupLocation.CenterOwner
        Dim winSize As New LayoutSize
        winSize.Update(winDetails)
        winDetails.ShowDialog()

        'Test SaveCancelFlag
        If winDetails.SaveCancelFlag = True Then
            'Changes were made and not canceled

            'Begin an update the entries Table
            rowview.BeginEdit()
            ' A value cleared in the window (Nothing) is stored as DBNull.
            If IsNothing(winDetails.FoodDesc) = True Then
                rowview.Item("FoodDesc") = DBNull.Value
            Else
                rowview.Item("FoodDesc") = winDetails.FoodDesc
            End If
            If IsNothing(winDetails.Portion) = True Then
                rowview.Item("FoodPortion") = DBNull.Value
            Else
                rowview.Item("FoodPortion") = winDetails.Portion
            End If
            If IsNothing(winDetails.UOM) = True Then
                rowview.Item("UOMDesc") = DBNull.Value
            Else
                rowview.Item("UOMDesc") = winDetails.UOM
            End If
            If IsNothing(winDetails.Factor) = True Then
                rowview.Item("UOMFactor") = DBNull.Value
            Else
                rowview.Item("UOMFactor") = winDetails.Factor
            End If
            If IsNothing(winDetails.Notes) = True Then
                rowview.Item("Notes") = DBNull.Value
            Else
                rowview.Item("Notes") = winDetails.Notes
            End If
            If IsNothing(winDetails.Cals) = True Then
                rowview.Item("FoodKcals") = DBNull.Value
            Else
                rowview.Item("FoodKcals") = winDetails.Cals
            End If
            If IsNothing(winDetails.Protein) = True Then
                rowview.Item("FoodProtein") = DBNull.Value
            Else
                rowview.Item("FoodProtein") = winDetails.Protein
            End If
            If IsNothing(winDetails.Carbs) = True Then
                rowview.Item("FoodCarbs") = DBNull.Value
            Else
                rowview.Item("FoodCarbs") = winDetails.Carbs
            End If
            If IsNothing(winDetails.Fat) = True Then
                rowview.Item("FoodFat") = DBNull.Value
            Else
                rowview.Item("FoodFat") = winDetails.Fat
            End If
            If IsNothing(winDetails.Alcohol) = True Then
                rowview.Item("FoodAlcohol") = DBNull.Value
            Else
                rowview.Item("FoodAlcohol") = winDetails.Alcohol
            End If
            ' EndEdit raises a single Change event, which refreshes the entries, the week and the
            ' graph.
            rowview.EndEdit()
        End If

    End Sub

    Private Sub cmdDetails1_Click(sender As Object, e As RoutedEventArgs) Handles cmdDetails1.Click

        OpenDetails(gridEntries1)

    End Sub

    Private Sub cmdDetails2_Click(sender As Object, e As RoutedEventArgs) Handles cmdDetails2.Click

        OpenDetails(gridEntries2)

    End Sub

    Private Sub cmdDetails3_Click(sender As Object, e As RoutedEventArgs) Handles cmdDetails3.Click

        OpenDetails(gridEntries3)

    End Sub

    Private Sub cmdDetails4_Click(sender As Object, e As RoutedEventArgs) Handles cmdDetails4.Click

        OpenDetails(gridEntries4)

    End Sub

    Private Sub Add2Favorites(objGridEntries As DataGrid)
        If objGridEntries.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", MsgBoxStyle.Exclamation, "Add to Favorites")
            Exit Sub
        End If
        rowview = CType(objGridEntries.SelectedItem, DataRowView)
        row = ds.Tables("Favorites").NewRow
        row("FoodDesc") = rowview.Item("FoodDesc")
        row("FoodPortion") = rowview.Item("FoodPortion")
        row("FoodKcals") = rowview.Item("FoodKcals")
        row("FoodProtein") = rowview.Item("FoodProtein")
        row("FoodCarbs") = rowview.Item("FoodCarbs")
        row("FoodFat") = rowview.Item("FoodFat")
        row("FoodAlcohol") = rowview.Item("FoodAlcohol")
        row("UOMDesc") = rowview.Item("UOMDesc")
        row("UOMFactor") = rowview.Item("UOMFactor")
        row("Notes") = rowview.Item("Notes")
        row("fkRecipe_ID") = rowview.Item("fkRecipe_ID")
        ' The Fav_ID below is read from Data_User.Added2Favorites_Row right after this add.
        ' Selecting the new favorite works only if that row is the one just added. tabSearch index
        ' 2 is the Favorites tab by XAML order.
        ds.Tables("Favorites").Rows.Add(row)

        'Make the tabSearch's tabFavorites visible so the user can see what happened
        tabSearch.SelectedIndex = 2

        'Set the listFavorites.SelectedValue to the primary key value of the just added row
        'This makes the row the selected one and scrolls it into view
        listFavorites.SelectedValue = Data_User.Added2Favorites_Row.Item("Fav_ID")

        listFavorites.ScrollIntoView(listFavorites.SelectedItem)
        listFavorites.Focus()

    End Sub

    Private Sub cmdAdd2Fav1_Click(sender As Object, e As RoutedEventArgs) Handles cmdAdd2Fav1.Click

        Add2Favorites(gridEntries1)

    End Sub

    Private Sub cmdAdd2Fav2_Click(sender As Object, e As RoutedEventArgs) Handles cmdAdd2Fav2.Click

        Add2Favorites(gridEntries2)

    End Sub

    Private Sub cmdAdd2Fav3_Click(sender As Object, e As RoutedEventArgs) Handles cmdAdd2Fav3.Click

        Add2Favorites(gridEntries3)

    End Sub

    Private Sub cmdAdd2Fav4_Click(sender As Object, e As RoutedEventArgs) Handles cmdAdd2Fav4.Click

        Add2Favorites(gridEntries4)

    End Sub

    Private Sub listFavorites_KeyDown(sender As Object, e As KeyEventArgs) Handles listFavorites.KeyDown
        Dim strMessage As String
        Dim cntDeleteItems As Integer

        If listFavorites.SelectedIndex = -1 Then
            Exit Sub
        End If

        If e.Key = Key.Delete Then

            ' The count is taken before deleting because each deleted row leaves SelectedItems.
            ' The rows are deleted before the question is asked, and Cancel calls RejectChanges on
            ' the whole Favorites table, undoing every pending change there, not only these
            ' deletions.
            cntDeleteItems = listFavorites.SelectedItems.Count

            'Possible disconnection thread issue, see if changed to collection prevents
            'Collection was modified; enumeration operation may not execute
            While listFavorites.SelectedItems.Count > 0
                ' Deleting the current SelectedItem removes it from the selection, which ends the
                ' loop without enumerating a collection that is changing.
                rowview = CType(listFavorites.SelectedItem, DataRowView)
                rowview.Delete()
            End While

            'Message
            strMessage = "Are you sure you want to delete "
            If cntDeleteItems > 1 Then
                strMessage = strMessage & "these " & CStr(cntDeleteItems) & " items?"
            Else
                strMessage &= "this item?"
            End If

            'display DeleteItem Message 
            If MsgBox(strMessage, MsgBoxStyle.Question + MsgBoxStyle.OkCancel, "Delete Favorites") = MsgBoxResult.Cancel Then
                'Reject Rows
                ds.Tables("Favorites").RejectChanges()

            Else
                'Update the db with the accepted changes
                Data_User.Favorites_Adapter.Update(ds, "Favorites")

            End If
        End If

    End Sub

    Private Sub cmdFindGo_Click(sender As Object, e As RoutedEventArgs) Handles cmdFindGo.Click
        OpenFoodSearch()
    End Sub

    Private Sub cmdFindReset_Click(sender As Object, e As RoutedEventArgs) Handles cmdFindReset.Click
        txtFind.Text = ""
        txtFind.Focus()
    End Sub

    Private Sub txtFind_KeyDown(sender As Object, e As KeyEventArgs) Handles txtFind.KeyDown
        If e.Key = Key.Enter Then
            OpenFoodSearch()
        End If
    End Sub

    Private Sub OpenFoodSearch()
        Dim selectflag1, selectflag2, selectflag3 As Boolean?

        wFoodSearch = New FoodSearch
        wFoodSearch.txtSearch.Text = txtFind.Text

        'Pass the current macro-nutrient ratio into the FoodSearch window
        wFoodSearch.ratioCarbs = CDbl(IIf(IsNumeric(dr.Item("RatioCarbs")), dr.Item("RatioCarbs"), 0))
        wFoodSearch.ratioProtein = CDbl(IIf(IsNumeric(dr.Item("RatioProtein")), dr.Item("RatioProtein"), 0))
        wFoodSearch.ratioFat = CDbl(IIf(IsNumeric(dr.Item("RatioFat")), dr.Item("RatioFat"), 0))
        wFoodSearch.ratioAlcohol = CDbl(IIf(IsNumeric(dr.Item("RatioAlcohol")), dr.Item("RatioAlcohol"), 0))

        wFoodSearch.txtSearch.Focus()
        wFoodSearch.Owner = wMain
        wFoodSearch.WindowStartupLocation = WindowStartupLocation.CenterOwner
        Dim winSize As New LayoutSize
        winSize.Update(wFoodSearch)
        wFoodSearch.ShowDialog()

        'This method is polled to see which of these might be true 
        selectflag1 = wFoodSearch.ctlSelectorMeals.SelectFlag
        selectflag2 = wFoodSearch.ctlSelectorFoods.SelectFlag
        ' With nullable Booleans, Nothing Or True is True and Nothing Or False is Nothing.
        ' Comparing Nothing with True is not True, so only a real selection adds a row.
        selectflag3 = selectflag1 Or selectflag2

        If selectflag3 = True Then
            'Create a row
            row = ds.Tables("Entries").NewRow
            rowview = CType(coDays.View.CurrentItem, DataRowView)

            row("fkDay_ID") = rowview.Row("Day_ID")  'point ot the foreign key constraint
            row("fkMealTime_ID") = tabMeals.SelectedItem.Tag
            If IsNothing(wFoodSearch.Recipe_ID) = False Then
                row("fkRecipe_ID") = wFoodSearch.Recipe_ID
            End If
            row("FoodDesc") = wFoodSearch.FoodDesc
            If IsNothing(wFoodSearch.FoodPortion) = False Then
                row("FoodPortion") = wFoodSearch.FoodPortion
            End If
            If IsNothing(wFoodSearch.FoodKcals) = False Then
                row("FoodKcals") = wFoodSearch.FoodKcals
            End If
            If IsNothing(wFoodSearch.FoodProtein) = False Then
                row("FoodProtein") = wFoodSearch.FoodProtein
            End If
            If IsNothing(wFoodSearch.FoodCarbs) = False Then
                row("FoodCarbs") = wFoodSearch.FoodCarbs
            End If
            If IsNothing(wFoodSearch.FoodFat) = False Then
                row("FoodFat") = wFoodSearch.FoodFat
            End If
            If IsNothing(wFoodSearch.FoodAlcohol) = False Then
                row("FoodAlcohol") = wFoodSearch.FoodAlcohol
            End If
            row("UOMDesc") = wFoodSearch.UOMDesc
            If IsNothing(wFoodSearch.UOMFactor) = False Then
                row("UOMFactor") = wFoodSearch.UOMFactor
            End If
            row("Notes") = wFoodSearch.Notes
            row("EntryTimeStamp") = Date.Now()

            'Add the row
            ds.Tables("Entries").Rows.Add(row)

            'Select and scroll the entry into view on the appropriate entries datagrid
            Select_Scroll_Into_View(CType(FindName("gridEntries" & tabMeals.SelectedItem.Tag), DataGrid))
        End If

        'Reset the search text box
        txtFind.Text = ""
        txtFind.Focus()

    End Sub

    Private Sub DeleteEntry(objGridEntries As DataGrid)
        Dim strMessage As String
        Dim cntDeleteItems As Integer

        If objGridEntries.SelectedIndex = -1 Then
            MsgBox("There are no items selected.", MsgBoxStyle.Exclamation, "Delete Entries")
            Exit Sub
        End If

        ' Cancel rolls back with RejectChanges on the whole Entries table, which discards every
        ' pending change in it, not only these deletions. OK saves through Entries_Adapter and
        ' then refreshes the totals.
        cntDeleteItems = objGridEntries.SelectedItems.Count

        'Possible disconnection thread issue, see if changed to collection prevents
        'Collection was modified; enumeration operation may not execute
        While objGridEntries.SelectedItems.Count > 0
            rowview = CType(objGridEntries.SelectedItem, DataRowView)
            rowview.Delete()
        End While

        'Message
        strMessage = "Are you sure you want to delete "
        If cntDeleteItems > 1 Then
            strMessage = strMessage & "these " & CStr(cntDeleteItems) & " items?"
        Else
            strMessage &= "this item?"
        End If

        'display DeleteItem Message 
        If MsgBox(strMessage, MsgBoxStyle.Question + MsgBoxStyle.OkCancel, "Delete Entries") = MsgBoxResult.Cancel Then
            'Reject Rows
            ds.Tables("Entries").RejectChanges()

        Else
            'Update the db with the accepted changes
            Data_User.Entries_Adapter.Update(ds, "Entries")
            'Update all entry stuff
            UpdateEntries()
            UpdateWeek()
            UpdateGraph()

        End If


    End Sub

    Private Sub cmdDelEntry1_Click(sender As Object, e As RoutedEventArgs) Handles cmdDelEntry1.Click

        DeleteEntry(gridEntries1)

    End Sub

    Private Sub cmdDelEntry2_Click(sender As Object, e As RoutedEventArgs) Handles cmdDelEntry2.Click

        DeleteEntry(gridEntries2)

    End Sub

    Private Sub cmdDelEntry3_Click(sender As Object, e As RoutedEventArgs) Handles cmdDelEntry3.Click

        DeleteEntry(gridEntries3)

    End Sub

    Private Sub cmdDelEntry4_Click(sender As Object, e As RoutedEventArgs) Handles cmdDelEntry4.Click

        DeleteEntry(gridEntries4)

    End Sub

    Private Sub cmdAdd2Meals1_Click(sender As Object, e As RoutedEventArgs) Handles cmdAdd2Meals1.Click

        Add2Meals(gridEntries1)

    End Sub

    Private Sub cmdAdd2Meals2_Click(sender As Object, e As RoutedEventArgs) Handles cmdAdd2Meals2.Click

        Add2Meals(gridEntries2)

    End Sub

    Private Sub cmdAdd2Meals3_Click(sender As Object, e As RoutedEventArgs) Handles cmdAdd2Meals3.Click

        Add2Meals(gridEntries3)

    End Sub

    Private Sub cmdAdd2Meals4_Click(sender As Object, e As RoutedEventArgs) Handles cmdAdd2Meals4.Click

        Add2Meals(gridEntries4)

    End Sub

    Private Sub Add2Meals(objGridEntries As DataGrid)
        If objGridEntries.SelectedIndex = -1 Then
            MsgBox("There are no items selected.", MsgBoxStyle.Exclamation, "Delete Entries")
            Exit Sub
        End If

        'Set up for meal recipe pass thru
        Dim ds_Recipes As New DataSet
        Dim con_Recipes As New SQLiteConnection

        If Data_Recipes.Initialized = False Then
            Data_Recipes.Initialize(False)
        End If
        ds_Recipes = Data_Recipes.Dataset
        con_Recipes = Data_Recipes.Connection
        'End

        Dim winMeals As New MealsRecipes 'define meal recipe window

        winMeals.Title = "Add Meal or Recipe"
        winMeals.Source = "CUSTOM"

        'Define the macro-nutrient ratio into the window
        winMeals.ratioCarbs = CDbl(IIf(IsNumeric(dr.Item("RatioCarbs")), dr.Item("RatioCarbs"), 0))
        winMeals.ratioProtein = CDbl(IIf(IsNumeric(dr.Item("RatioProtein")), dr.Item("RatioProtein"), 0))
        winMeals.ratioFat = CDbl(IIf(IsNumeric(dr.Item("RatioFat")), dr.Item("RatioFat"), 0))
        winMeals.ratioAlcohol = CDbl(IIf(IsNumeric(dr.Item("RatioAlcohol")), dr.Item("RatioAlcohol"), 0))

        'Make entries records view for the selected grid items dropped in the window
        'Get a dataset for mealsmain and recipes mealentries
        Dim ds_Recipes_MealEntries As New DataSet
        Dim cmd_Recipes_MealEntries As SQLiteCommand
        'Get the records
        cmd_Recipes_MealEntries = New SQLiteCommand("SELECT * FROM MealEntries WHERE [_Meal_ID] IS NULL ", con_Recipes)
        Dim da_Recipes_MealEntries As New SQLiteDataAdapter(cmd_Recipes_MealEntries)
        da_Recipes_MealEntries.Fill(ds_Recipes_MealEntries, "MealEntries")

        'Set up automatic creation of insert, update, and delete commands
        Dim scb_Recipes_MealEntries As New SQLiteCommandBuilder(da_Recipes_MealEntries)
        ' Brackets quote identifiers such as [_Meal_ID] the same way the query does.
        scb_Recipes_MealEntries.QuotePrefix = "["
        scb_Recipes_MealEntries.QuoteSuffix = "]"

        'Set up computed field definitions
        ds_Recipes_MealEntries.Tables("MealEntries").Columns.Add("TotalCals", Type.GetType("System.Double"), "FoodKcals*UOMFactor*FoodPortion")
        ' The computed columns exist only in the DataTable. The builder's commands come from the
        ' query's own columns. TotalGrams example: 150 g at factor 0.01 gives 150, and 2 portions
        ' at factor 1 give 200.
        ds_Recipes_MealEntries.Tables("MealEntries").Columns.Add("TotalProtein", Type.GetType("System.Double"), "FoodProtein*UOMFactor*FoodPortion")
        ds_Recipes_MealEntries.Tables("MealEntries").Columns.Add("TotalCarbs", Type.GetType("System.Double"), "FoodCarbs*UOMFactor*FoodPortion")
        ds_Recipes_MealEntries.Tables("MealEntries").Columns.Add("TotalFat", Type.GetType("System.Double"), "FoodFat*UOMFactor*FoodPortion")
        ds_Recipes_MealEntries.Tables("MealEntries").Columns.Add("TotalAlcohol", Type.GetType("System.Double"), "FoodAlcohol*UOMFactor*FoodPortion")
        ds_Recipes_MealEntries.Tables("MealEntries").Columns.Add("TotalGrams", Type.GetType("System.Double"), "FoodPortion*UOMFactor*100")

        'Copy selected rows into the new mealentries rows
        Dim mealentriesrow As DataRow
        Dim entriesrowview As DataRowView
        ' Copied rows follow the order of SelectedItems. Day, meal time and recipe links aren't
        ' copied.
        For ctr As Integer = 0 To objGridEntries.SelectedItems.Count - 1
            mealentriesrow = ds_Recipes_MealEntries.Tables("MealEntries").NewRow
            entriesrowview = CType(objGridEntries.SelectedItems(ctr), DataRowView)
            mealentriesrow("FoodDesc") = entriesrowview.Item("FoodDesc")
            mealentriesrow("FoodKcals") = entriesrowview.Item("FoodKcals")
            mealentriesrow("FoodProtein") = entriesrowview.Item("FoodProtein")
            mealentriesrow("FoodCarbs") = entriesrowview.Item("FoodCarbs")
            mealentriesrow("FoodFat") = entriesrowview.Item("FoodFat")
            mealentriesrow("FoodAlcohol") = entriesrowview.Item("FoodAlcohol")
            mealentriesrow("FoodPortion") = entriesrowview.Item("FoodPortion")
            mealentriesrow("UOMDesc") = entriesrowview.Item("UOMDesc")
            mealentriesrow("UOMFactor") = entriesrowview.Item("UOMFactor")
            mealentriesrow("MealEntryTimeStamp") = Date.Now()
            ds_Recipes_MealEntries.Tables("MealEntries").Rows.Add(mealentriesrow)
        Next

        winMeals.dsRecipes = ds_Recipes_MealEntries

        'CategoryView
        winMeals.CategoryView = New DataView(ds_Recipes.Tables("Categories"), "", "Category ASC", DataViewRowState.CurrentRows)

        'MealsSources
        winMeals.MealsSources = New DataView(ds_Recipes.Tables("Sources"), "", "", DataViewRowState.CurrentRows)

        ' A new meal starts with one serving and weight-based totals.
        winMeals.UseTotalGrams = True
        winMeals.Servings = 1

        'LayoutSize
        winMeals.Owner = wMain
        winMeals.WindowStartupLocation = WindowStartupLocation.CenterOwner
        Dim winSize As New LayoutSize
        winSize.Update(winMeals)
        winMeals.ShowDialog()

        If winMeals.SaveFlag = True Then

            'Instantiate a new meals row
            Dim newmealsrow As DataRow
            ' The meals row is saved with whatever the window returned, and missing values stay
            ' DBNull.
            newmealsrow = ds_Recipes.Tables("Meals").NewRow

            If IsNothing(winMeals.Desc) = False Then
                newmealsrow("Desc") = winMeals.Desc
            End If
            If IsNothing(winMeals.Category) = False Then
                newmealsrow("fkCategory_ID") = winMeals.Category
            End If
            If IsNothing(winMeals.Directions) = False Then
                newmealsrow("Directions") = winMeals.Directions
            End If
            If IsNothing(winMeals.PreparedWeight) = False Then
                newmealsrow("TotalWeight") = winMeals.PreparedWeight
            End If
            If IsNothing(winMeals.Servings) = False Then
                newmealsrow("Servings") = winMeals.Servings
            End If
            If IsNothing(winMeals.Source) = False Then
                newmealsrow("Source") = winMeals.Source
            End If
            If IsNothing(winMeals.Unknown) = False Then
                newmealsrow("WeightUnknown") = winMeals.Unknown
            End If
            If IsNothing(winMeals.UseTotalGrams) = False Then
                newmealsrow("UseTotalGrams") = winMeals.UseTotalGrams
            End If
            If IsNothing(winMeals.PhotoInDB) = False Then ' Still called photoindb even if bitmapimage
                newmealsrow("Picture") = winMeals.PhotoInDB
            End If
            If IsNothing(winMeals.Cals) = False Then
                newmealsrow("Kcals") = winMeals.Cals
            End If
            If IsNothing(winMeals.Protein) = False Then
                newmealsrow("Protein") = winMeals.Protein
            End If
            If IsNothing(winMeals.Carbs) = False Then
                newmealsrow("Carbs") = winMeals.Carbs
            End If
            If IsNothing(winMeals.Fat) = False Then
                newmealsrow("Fat") = winMeals.Fat
            End If
            If IsNothing(winMeals.Alcohol) = False Then
                newmealsrow("Alcohol") = winMeals.Alcohol
            End If

            'Add the new meals row
            ds_Recipes.Tables("Meals").Rows.Add(newmealsrow)

            'Loop thru the mealentries table tagging the rows w/the new meal id
            For ctr As Integer = 0 To ds_Recipes_MealEntries.Tables("MealEntries").Rows.Count - 1
                ' Added2Meals_Row must be the Meals row added just above. The MealEntries rows
                ' take its Meal_ID before they're written.
                ds_Recipes_MealEntries.Tables("MealEntries").Rows(ctr)("_Meal_ID") = Data_Recipes.Added2Meals_Row.Item("Meal_ID")
            Next

            'Update the database
            da_Recipes_MealEntries.Update(ds_Recipes_MealEntries, "MealEntries")

            'Delete just added rows from the journal from the Entries Table/Grid.
            While objGridEntries.SelectedItems.Count > 0
                ' These deletions are written with the meal's entry below: adding that row runs
                ' Entries_Adapter.Update on the whole Entries table.
                CType(objGridEntries.SelectedItem, DataRowView).Delete()
            End While

            'Insert the the new meal as an entry on the current date on the current meal
            'By adding the total grams from the amount given and the total calories from kcals
            'and multiplier of weight and 100g OR qty

            'Variables for handling the various cases of unknowns and/or zeros for weight and servings
            Dim meal_servings As Double
            Dim meal_preparedweight As Double
            Dim meal_unknownentry As Boolean

            'Type junk and initialization 
            Dim newentriesrow As DataRow
            ' The saved meal goes back as one entry on the current day, portion 1, unit "serving".
            newentriesrow = ds.Tables("Entries").NewRow

            entriesrowview = CType(coDays.View.CurrentItem, DataRowView)
            'Test for null or zero servings, if zero or null set it to 1
            'If servings is unknown, 1 still is the default
            If IsNothing(winMeals.Servings) = True Then
                ' Missing servings also count as 1.
                meal_servings = 1
            Else
                meal_servings = winMeals.Servings.Value
                ' Zero servings is treated as 1 so the weight per serving isn't divided by zero.
                If meal_servings = 0 Then
                    meal_servings = 1
                End If
            End If

            If IsNothing(winMeals.PreparedWeight) = True Then
                meal_preparedweight = 0
            Else
                meal_preparedweight = winMeals.PreparedWeight.Value
            End If

            If IsNothing(winMeals.Unknown) = True Then
                meal_unknownentry = False
            Else
                meal_unknownentry = winMeals.Unknown
            End If

            newentriesrow("fkDay_ID") = entriesrowview.Row.Item("Day_ID")
            newentriesrow("fkMealTime_ID") = tabMeals.SelectedItem.Tag
            newentriesrow("fkRecipe_ID") = Data_Recipes.Added2Meals_Row.Item("Meal_ID")
            newentriesrow("FoodDesc") = winMeals.Desc
            'Portion 1/1 = 1 portion
            newentriesrow("FoodPortion") = 1
            If IsNothing(winMeals.Cals) = False Then
                newentriesrow("FoodKcals") = winMeals.Cals
            End If
            If IsNothing(winMeals.Protein) = False Then
                newentriesrow("FoodProtein") = winMeals.Protein
            End If
            If IsNothing(winMeals.Carbs) = False Then
                newentriesrow("FoodCarbs") = winMeals.Carbs
            End If
            If IsNothing(winMeals.Fat) = False Then
                newentriesrow("FoodFat") = winMeals.Fat
            End If
            If IsNothing(winMeals.Alcohol) = False Then
                newentriesrow("FoodAlcohol") = winMeals.Alcohol
            End If
            'Grams
            newentriesrow("UOMDesc") = "serving"
            'Calculate the weight per gram conversion factor for a meal
            'taking care of NULL and unknown values (total weight AND/OR servings)
            If meal_unknownentry = True Then
                newentriesrow("UOMFactor") = 1
            Else
                ' Worked example: prepared weight 850 g and 4 servings give 212.5 g per serving
                ' and a factor of 2.125. TotalCals is then Kcals * 1 * 2.125, so the meal's Kcals
                ' are taken per 100 g. With no prepared weight and Unknown false, the factor is 0
                ' and the entry's totals are 0.
                Dim dblWeight As Double = Math.Round(meal_preparedweight / meal_servings, 1)
                newentriesrow("UOMFactor") = Math.Round(dblWeight / 100, 3)
            End If
            newentriesrow("EntryTimeStamp") = Date.Now()
            'Add the row
            ds.Tables("Entries").Rows.Add(newentriesrow)

            'Select and scroll the newly added entry into view on the DataGrid
            Select_Scroll_Into_View(objGridEntries)

        End If

        'Release table command and data adapters
        scb_Recipes_MealEntries.Dispose()
        ' Disposal happens whether or not the meal was saved.
        da_Recipes_MealEntries.Dispose()

    End Sub

    'Used to add a food element to the journal from the FoodSearch dialog, either it's coming right from
    'the USDA database(quick add) or it's a meal from the Meals_Recipes.sqlite db(Meals.MealSource = "USDA")
    Public Sub Add2Journal(ByVal rowview2 As DataRowView, ByVal Portion As String,
                           ByVal UOMDesc As String, ByVal UOMFactor As Double, ByVal Notes As String)
        'Add a food element to the Journal 
        Dim fkMealID As Integer

        row = ds.Tables("Entries").NewRow
        rowview = CType(coDays.View.CurrentItem, DataRowView)

        row("fkDay_ID") = rowview.Row("Day_ID")  'point to the foreign key constraint
        'Just in case this is sent from a window other than the main journal's food grid
        If IsNothing(tabMeals.SelectedItem) = True Then
            ' With no tab selected the entry goes to meal time 1, and its grid is looked up by
            ' that id.
            fkMealID = 1
        Else
            fkMealID = CInt(tabMeals.SelectedItem.Tag)
        End If
        row("fkMealTime_ID") = fkMealID
        row("fkRecipe_ID") = rowview2.Item("Meal_ID")
        row("FoodDesc") = rowview2.Item("Desc")
        ' A non-numeric Portion leaves FoodPortion as DBNull.
        If IsNumeric(Portion) = True Then
            row("FoodPortion") = CDbl(Portion)
        End If
        ' Each nutrient is rounded to one decimal. A null or non-numeric value leaves its column
        ' DBNull.
        For Each strNutrient As String In {"Kcals", "Protein", "Carbs", "Fat", "Alcohol"}
            If IsNumeric(rowview2.Item(strNutrient)) Then
                row("Food" & strNutrient) = Math.Round(rowview2.Item(strNutrient), 1)
            End If
        Next
        row("UOMDesc") = UOMDesc
        row("UOMFactor") = UOMFactor
        If String.IsNullOrEmpty(Notes) = False Then
            row("Notes") = Notes
        End If
        row("EntryTimeStamp") = Date.Now()

        ds.Tables("Entries").Rows.Add(row)

        'Select the entries grid based on the meal value and scroll it into view
        Select_Scroll_Into_View(CType(FindName("gridEntries" & CStr(fkMealID)), DataGrid))

    End Sub

    Public Sub UpdatePlanDetails()
        'Display plan name in both the Journal and the NotesBox 
        'In NotesBox show the Dietername and Activitylevel if in the Profile
        'In Archive notes, put either not in profile or no info in profile
        txtPlanName.Text = CStr(IIf(IsDBNull(dr.Item("PlanName")), "", dr.Item("PlanName")))
        txtFullName.Text = CStr(IIf(IsDBNull(dr.Item("Dietername")), "", dr.Item("DieterName")))
        ' ActivityLevelsView.Find needs that view sorted on the activity key. It returns -1 when
        ' ActivityLevel isn't found, and the box is then left blank.
        Dim intRowPos As Integer = wMain.page1.ActivityLevelsView.Find(dr.Item("ActivityLevel"))
        txtActivityLevel.Text = If(intRowPos = -1, "", CStr(wMain.page1.ActivityLevelsView.Item(intRowPos).Item("ActivityName")))

    End Sub

    Private Sub txtNotes_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtNotes.TextChanged
        If String.IsNullOrEmpty(txtNotes.Text) = True Then
            'This forces the Binding's source to be set to Nothing
            Me.txtNotes.Text = Nothing
        End If
    End Sub

    Private Sub cmdViewRecipe1_Click(sender As Object, e As RoutedEventArgs) Handles cmdViewRecipe1.Click
        OpenRecipeReport(gridEntries1)
    End Sub

    Private Sub cmdViewRecipe2_Click(sender As Object, e As RoutedEventArgs) Handles cmdViewRecipe2.Click
        OpenRecipeReport(gridEntries2)
    End Sub

    Private Sub cmdViewRecipe3_Click(sender As Object, e As RoutedEventArgs) Handles cmdViewRecipe3.Click
        OpenRecipeReport(gridEntries3)
    End Sub

    Private Sub cmdViewRecipe4_Click(sender As Object, e As RoutedEventArgs) Handles cmdViewRecipe4.Click
        OpenRecipeReport(gridEntries4)
    End Sub

    Private Sub OpenRecipeReport(objGridEntries As DataGrid)
        If objGridEntries.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", MsgBoxStyle.Exclamation, "View Meal or Recipe")
            Exit Sub
        End If

        Dim entryrowview As DataRowView = CType(objGridEntries.SelectedItem, DataRowView)

        If IsDBNull(entryrowview.Item("fkRecipe_ID")) = True Then
            MsgBox("There is no corresponding meal or recipe for this item.", MsgBoxStyle.Exclamation, "View Meal or Recipe")
            Exit Sub
        End If

        Dim winReport As New RecipeReport
        ' The report opens modeless and only when LoadReport returns True.
        If winReport.LoadReport(CLng(entryrowview.Item("fkRecipe_ID"))) Then
            winReport.Owner = wMain
            winReport.WindowStartupLocation = WindowStartupLocation.CenterOwner
            winReport.Show()
        End If

    End Sub

    Private Sub Select_Scroll_Into_View(dg As DataGrid)
        ' The rejected flag is consumed once and reset here. Otherwise Added2Entries_Row's
        ' Entry_ID selects the new row through the grid's SelectedValuePath.
        If Data_User.Add2EntriesRejected = True Then
            'Don't try to set SelectedValue to something that has been rejected
            'Reset Flag
            Data_User.Add2EntriesRejected = False
        Else
            Dim rowid As Long
            rowid = CLng(Data_User.Added2Entries_Row.Item("Entry_ID"))
            'This takes care of selecting and scrolling to the just added entry row
            dg.SelectedValue = rowid
            dg.ScrollIntoView(dg.SelectedItem)
            dg.Focus()
        End If
    End Sub

    Private Sub FavDoubleClick(sender As Object, e As MouseButtonEventArgs)

        'Create a new row in the Entries Datatable, using the clicked Favorites Listview's column
        'values.
        row = ds.Tables("Entries").NewRow

        'get current rowview in coDays collectionview
        rowview = CType(coDays.View.CurrentItem, DataRowView)
        ' Values come per unit from the favorite, while day and meal come from the current day and
        ' tab.
        Dim favsrowview As DataRowView = CType(listFavorites.SelectedItem, DataRowView)

        row("fkDay_ID") = rowview.Row("Day_ID")  'point ot the foreign key constraint
        row("fkMealTime_ID") = tabMeals.SelectedItem.Tag
        row("fkRecipe_ID") = favsrowview.Item("fkRecipe_ID")
        row("FoodDesc") = favsrowview.Item("FoodDesc")
        row("FoodPortion") = favsrowview.Item("FoodPortion")
        row("FoodKcals") = favsrowview.Item("FoodKcals")
        row("FoodProtein") = favsrowview.Item("FoodProtein")
        row("FoodCarbs") = favsrowview.Item("FoodCarbs")
        row("FoodFat") = favsrowview.Item("FoodFat")
        row("FoodAlcohol") = favsrowview.Item("FoodAlcohol")
        row("UOMDesc") = favsrowview.Item("UOMDesc")
        row("UOMFactor") = favsrowview.Item("UOMFactor")
        row("Notes") = favsrowview.Item("Notes")
        row("EntryTimeStamp") = Date.Now()

        'add new row to the entries table
        ds.Tables("Entries").Rows.Add(row)

        'Select and scroll the entry into view on the appropriate entries datagrid
        Select_Scroll_Into_View(CType(FindName("gridEntries" & tabMeals.SelectedItem.Tag), DataGrid))

        ' Marking it handled keeps the double-click from going on to the ListView.
        e.Handled = True

    End Sub

End Class
