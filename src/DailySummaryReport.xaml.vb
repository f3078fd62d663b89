' Builds the daily summary report. A recursive SQLite query yields one row per calendar day from
' startdate to lastdate, left-joined to Days and then Entries, so days with no record still
' appear. Each entry row carries its energy and macronutrient totals. The rows fill a DataSet
' table and are optionally filtered to rows holding some recorded data. That view and the caller's
' current-plan table become the two named data sources of an embedded local report, which is then
' rendered.
Imports System.Data.SQLite
Imports Microsoft.Reporting.WinForms
Public Class DailySummaryReport
    Public Sub Load_Report(ByVal con As SQLiteConnection, ByVal dtCurrentPlan As DataTable,
                           ByVal startdate As Date, ByVal lastdate As Date, ByVal boolExclude As Boolean)

        ' Both bounds become fixed-width text in the same shape that SQLite datetime() returns.
        ' This lets the recursion's text comparison order days correctly and lets the join match
        ' Days.DayDate by exact string.
        Dim strDateFormatSQLite = "yyyy-MM-dd 00:00:00"
        Dim ds = New DataSet("DailySummary")
        ' VALUES always emits the start row, and each step adds one day while the previous value
        ' is below @lastdate. A three-day range gives start, start+1 and start+2. If startdate is
        ' after lastdate, only the start row comes out. A day with several entries gives several
        ' rows, and a day with no entries gets NULL Sum columns because NULL times anything is
        ' NULL.
        Dim sql As String =
            "
WITH RECURSIVE dates (
    date
)
AS (
    VALUES (
        @startdate
    )
    UNION ALL
    SELECT datetime(date, '+1 day') 
      FROM dates
     WHERE date < @lastdate
)
SELECT date as DayDate,
       *,
       CAST (Entries.FoodKcals * Entries.FoodPortion * Entries.UOMFactor AS DOUBLE) AS SumCals,
       CAST (Entries.FoodProtein * Entries.FoodPortion * Entries.UOMFactor AS DOUBLE) AS SumProtein,
       CAST (Entries.FoodCarbs * Entries.FoodPortion * Entries.UOMFactor AS DOUBLE) AS SumCarbs,
       CAST (Entries.FoodFat * Entries.FoodPortion * Entries.UOMFactor AS DOUBLE) AS SumFat,
       CAST (Entries.FoodAlcohol * Entries.FoodPortion * Entries.UOMFactor AS DOUBLE) AS SumAlcohol
  FROM (
           dates
           LEFT OUTER JOIN
           Days ON Days.DayDate = dates.date
       )
       LEFT OUTER JOIN
       Entries ON Days.Day_ID = Entries.fkDay_ID
ORDER BY DayDate,
         fkMealTime_ID,
         EntryTimeStamp;"
        Dim da = New SQLiteDataAdapter(sql, con)
        da.SelectCommand.Parameters.AddWithValue("@startdate", startdate.ToString(strDateFormatSQLite))
        da.SelectCommand.Parameters.AddWithValue("@lastdate", lastdate.ToString(strDateFormatSQLite))
        da.Fill(ds, "DailySummary")

        ' An empty filter lets the DataView show every row.
        Dim FilterExpression = ""
        If boolExclude Then
            ' The test is per row, not per day: a row stays if any one column holds data. A string
            ' column compared with > '' drops both NULL and empty text.
            FilterExpression = "(SumCals IS NOT NULL) OR " _
                             & "(Notes IS NOT NULL) OR " _
                             & "(minAerobic IS NOT NULL) OR " _
                             & "(minResistance IS NOT NULL) OR " _
                             & "(descAerobic > '') OR " _
                             & "(descResistance > '') OR " _
                             & "(Water > 0) OR " _
                             & "(Dairy > 0 ) OR " _
                             & "(Fruit > 0) OR " _
                             & "(Vitamin > 0) OR " _
                             & "(Oil > 0 ) OR " _
                             & "(CurrentWeight > 0)"
        End If


        Dim dv = New DataView(ds.Tables("DailySummary"), FilterExpression, "", DataViewRowState.CurrentRows)

        ' Reset starts the viewer without the report and data sources of a previous call, so the
        ' two sources below are not added twice.
        _reportViewer.Reset()
        _reportViewer.LocalReport.ReportEmbeddedResource = "belsavex.DailySummaryReport.rdlc"
        _reportViewer.SetDisplayMode(DisplayMode.PrintLayout)
        _reportViewer.ZoomMode = ZoomMode.Percent
        _reportViewer.ZoomPercent = 100

        Dim rptDataSource = New ReportDataSource
        ' These names must match the dataset names declared in the embedded report definition.
        rptDataSource.Name = "DailySummary"
        rptDataSource.Value = dv
        _reportViewer.LocalReport.DataSources.Add(rptDataSource)
        rptDataSource = New ReportDataSource
        rptDataSource.Name = "CurrentPlan"
        rptDataSource.Value = dtCurrentPlan
        _reportViewer.LocalReport.DataSources.Add(rptDataSource)

        _reportViewer.RefreshReport()

    End Sub

End Class
