' Builds a weekly food summary report by having SQLite generate one row per calendar day between
' the two dates, left-joining recorded days and their food entries, and totalling calories and
' macronutrients per day under a week-start label. The rows can optionally be filtered to days
' with data, then are passed with the current plan table to the embedded report and rendered.
Imports System.Data.Common
Imports System.Data.SQLite
Imports System.Windows
Imports Microsoft.Reporting.WinForms

Public Class WeeklySummaryReport
    Public Sub Load_Report(con As SQLiteConnection, dtCurrentPlan As DataTable, startdate As Date, lastdate As Date, boolExclude As Boolean, intWeekStart As Integer)
        Dim strSQL As String
        Dim Adapter As SQLiteDataAdapter
        Dim DS As New DataSet("WeeklySummary")
        Dim Table As DataTable
        ' Midnight text matches the form datetime() gives later recursive rows, so every generated
        ' date compares equally against days.daydate.
        Dim strMask As String = "yyyy-MM-dd 00:00:00"

        ' SQLite's 'weekday N' modifier counts Sunday as 0, so the incoming value is shifted down
        ' by one.
        intWeekStart -= 1

        ' Declaring these as DateTime before Fill makes the adapter convert the query's date text,
        ' while other columns are inferred.
        Table = New DataTable("WeeklySummary")
        Table.Columns.Add("Weekof", Type.GetType("System.DateTime"))
        Table.Columns.Add("DayDate", Type.GetType("System.DateTime"))

        DS.Tables.Add(Table)

        ' A day already on the week-start weekday labels itself; otherwise it jumps forward to the
        ' next such day, then back seven, e.g. Wednesday with a Monday start gives the preceding
        ' Monday.
        strSQL = "
WITH RECURSIVE dates (
    date
)
AS (
    VALUES (
        @StartDate
    )
    UNION ALL
    SELECT datetime(date, '+1 day') 
      FROM dates
     WHERE date < @LastDate
)
SELECT (CASE WHEN Date(date, 'weekday ' || @WeekStart) = Date(date) THEN Datetime(date) ELSE Datetime(date, 'weekday ' || @WeekStart, '-7 days') END) AS Weekof,
       date as DayDate,
       Days.Notes,
       Days.CurrentWeight,
       Days.WeightKgLb,
       CAST (Sum(Entries.FoodKcals * Entries.FoodPortion * Entries.UOMFactor) AS DOUBLE) AS SumCals,
       CAST (Sum(Entries.FoodProtein * Entries.FoodPortion * Entries.UOMFactor) AS DOUBLE) AS SumProtein,
       CAST (Sum(Entries.FoodCarbs * Entries.FoodPortion * Entries.UOMFactor) AS DOUBLE) AS SumCarbs,
       CAST (Sum(Entries.FoodFat * Entries.FoodPortion * Entries.UOMFactor) AS DOUBLE) AS SumFat,
       CAST (Sum(Entries.FoodAlcohol * Entries.FoodPortion * Entries.UOMFactor) AS DOUBLE) AS SumAlcohol
  FROM (
           dates
           LEFT OUTER JOIN
           Days ON days.daydate = dates.date
       )
       LEFT OUTER JOIN
       Entries ON Days.Day_ID = Entries.fkDay_ID
 GROUP BY Weekof,
          date,
          Days.Notes,
          Days.CurrentWeight,
          Days.WeightKgLb"

        Dim Command As New SQLiteCommand(strSQL, con)
        Command.Parameters.AddWithValue("@StartDate", startdate.ToString(strMask))
        Command.Parameters.AddWithValue("@LastDate", lastdate.ToString(strMask))
        Command.Parameters.AddWithValue("@WeekStart", CStr(intWeekStart))

        Adapter = New SQLiteDataAdapter(Command)
        Adapter.Fill(DS, "WeeklySummary")
        strSQL = ""
        ' An empty filter keeps every generated day, including ones with no entries, notes or
        ' weight.
        If boolExclude = True Then
            strSQL = "(SumCals IS NOT NULL) OR (Notes IS NOT NULL) OR (CurrentWeight > 0)"
        End If

        'Create a dataView from the Dataset to enable sorting and filtering
        Dim dv As DataView = New DataView(DS.Tables("WeeklySummary"), strSQL, "", DataViewRowState.CurrentRows)
        ' Resetting first gives each load a fresh local report, so the data sources added below do
        ' not pile up on repeat calls.
        _reportViewer.Reset()
        _reportViewer.LocalReport.ReportEmbeddedResource = "belsavex.WeeklySummaryReport.rdlc"
        _reportViewer.SetDisplayMode(DisplayMode.PrintLayout)
        _reportViewer.ZoomMode = ZoomMode.Percent
        _reportViewer.ZoomPercent = 100

        Dim ReportDataSource As New ReportDataSource
        ReportDataSource.Name = "WeeklySummary"
        ReportDataSource.Value = dv
        _reportViewer.LocalReport.DataSources.Add(ReportDataSource)

        ReportDataSource = New ReportDataSource
        ReportDataSource.Name = "CurrentPlan"
        ReportDataSource.Value = dtCurrentPlan
        _reportViewer.LocalReport.DataSources.Add(ReportDataSource)
        _reportViewer.RefreshReport()
    End Sub
End Class
