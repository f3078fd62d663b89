' Shows a printable recipe report in a report viewer for one meal ID. LoadReport makes sure the
' shared recipe data is loaded, then looks up the meal row and reads that meal's entries from
' SQLite into a separate dataset. It adds computed nutrient totals to those entries and binds four
' named data sources to an embedded report definition before refreshing. Callers must call
' LoadReport after construction, because neither the constructor nor the Loaded handler fills the
' report.
Imports System.Windows
Imports System.Data.SQLite

''' <summary>
''' Interaction logic for RecipeReport.xaml
''' </summary>
Partial Public Class RecipeReport
    Inherits Window

    Dim wMain As MainWindow = Application.Current.MainWindow

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)

    End Sub

    Public Function LoadReport(Recipe_ID As Long) As Boolean

        'Initialize Recipe Data, If Needed
        '---------------------------------
        If Not Data_Recipes.Initialized Then
            Data_Recipes.Initialize(False)
        End If

        With Data_Recipes.Dataset

            'Copy Recipe to DataView
            '-----------------------
            Dim dvRecipe As New DataView(.Tables("Meals"), "Meal_ID =" & Recipe_ID, "", DataViewRowState.CurrentRows)
            ' A meal deleted since the caller got its ID leaves this view empty, so the method
            ' warns and returns False without touching the viewer.
            If dvRecipe.Count = 0 Then
                MsgBox("The corresponding meal or recipe no longer exists in the database.", MsgBoxStyle.Exclamation, "View Meal or Recipe")
                Return False
            End If

            'Define MealEntries Aggregate Select Statement
            '---------------------------------------------
            Dim strSelect As String = "
            SELECT MealEntry_ID, _Meal_ID AS fkMeal_ID,
                   FoodDesc, FoodPortion, FoodKcals, FoodProtein, FoodCarbs, FoodFat, FoodAlcohol,
                   UOMDesc, UOMFactor, Notes, MealEntryTimeStamp
            FROM MealEntries WHERE [_Meal_ID] = @param1
            ORDER BY MealEntryTimeStamp ASC"

            ' Entries come back in timestamp order, which is the order the report lists them.
            Dim sqlCmd As New SQLiteCommand(strSelect, Data_Recipes.Connection)
            sqlCmd.Parameters.AddWithValue("@param1", Recipe_ID)

            Dim sqlDa As New SQLiteDataAdapter(sqlCmd)
            Dim sqlDs As New DataSet("RecipeMealEntries")
            ' The entries land in a standalone dataset, so the command and adapter can be disposed
            ' once the fill completes.
            sqlDa.Fill(sqlDs, "MealEntries")
            sqlDa.Dispose()
            sqlCmd.Dispose()

            'Add Total Cals Column
            '---------------------
            With sqlDs.Tables("MealEntries")
                ' Each expression column multiplies per-unit values by the unit factor and the
                ' portion. For example, FoodKcals 50 with UOMFactor 2 and FoodPortion 1.5 gives
                ' 150.
                .Columns.Add("TotalCals", System.Type.GetType("System.Double"), "FoodKcals*UOMFactor*FoodPortion")
                .Columns.Add("TotalProtein", System.Type.GetType("System.Double"), "FoodProtein*UOMFactor*FoodPortion")
                .Columns.Add("TotalCarbs", System.Type.GetType("System.Double"), "FoodCarbs*UOMFactor*FoodPortion")
                .Columns.Add("TotalFat", System.Type.GetType("System.Double"), "FoodFat*UOMFactor*FoodPortion")
                .Columns.Add("TotalAlcohol", System.Type.GetType("System.Double"), "FoodAlcohol*UOMFactor*FoodPortion")
                ' With FoodPortion 1.5 and UOMFactor 2, TotalGrams is 300.
                .Columns.Add("TotalGrams", System.Type.GetType("System.Double"), "FoodPortion*UOMFactor*100")
            End With

            'Setup Report Viewer
            '-------------------
            _reportViewer.Reset()
            ' This name must match the embedded report resource exactly, or the viewer has no
            ' report definition to render.
            _reportViewer.LocalReport.ReportEmbeddedResource = "belsavex.RecipeReport.rdlc"
            _reportViewer.SetDisplayMode(Microsoft.Reporting.WinForms.DisplayMode.PrintLayout)
            _reportViewer.ZoomMode = Microsoft.Reporting.WinForms.ZoomMode.Percent
            _reportViewer.ZoomPercent = 100

            'Define Datasource & DataViews For Parameters
            '----------------------------------------------
            Dim dvSource As New DataView(.Tables("Sources"), "", "", DataViewRowState.CurrentRows)
            ' Single quotes in the source name are doubled so the filter literal stays valid, so
            ' O'Brien becomes 'O''Brien'.
            dvSource.RowFilter = "Source = '" & dvRecipe.Item(0).Item("Source").ToString().Replace("'", "''") & "'"

            Dim dvCategory As New DataView(.Tables("Categories"), "", "", DataViewRowState.CurrentRows)
            Dim lngCategory_ID As Long = 0
            ' A meal with no category falls back to 0, so the category view matches only a row
            ' whose Category_ID is 0.
            If Not IsDBNull(dvRecipe.Item(0).Item("fkCategory_ID")) Then lngCategory_ID = dvRecipe.Item(0).Item("fkCategory_ID")
            dvCategory.RowFilter = "Category_ID = " & lngCategory_ID

            'Associate Datasources With Report
            '---------------------------------
            Dim reportDataSource As New Microsoft.Reporting.WinForms.ReportDataSource

            ' Each data source name must match a dataset name declared in the report definition,
            ' or that dataset renders empty or errors.
            reportDataSource.Name = "Recipes_Meals"
            reportDataSource.Value = dvRecipe
            _reportViewer.LocalReport.DataSources.Add(reportDataSource)

            reportDataSource = New Microsoft.Reporting.WinForms.ReportDataSource
            reportDataSource.Name = "MealEntries"
            reportDataSource.Value = sqlDs.Tables("MealEntries")
            _reportViewer.LocalReport.DataSources.Add(reportDataSource)

            reportDataSource = New Microsoft.Reporting.WinForms.ReportDataSource
            reportDataSource.Name = "Recipes_Sources"
            reportDataSource.Value = dvSource
            _reportViewer.LocalReport.DataSources.Add(reportDataSource)

            reportDataSource = New Microsoft.Reporting.WinForms.ReportDataSource
            reportDataSource.Name = "Recipes_Categories"
            reportDataSource.Value = dvCategory
            _reportViewer.LocalReport.DataSources.Add(reportDataSource)

            'Refresh Report
            '--------------
            _reportViewer.RefreshReport()

            ' True tells the caller that the report was bound and refreshed, as opposed to the
            ' missing-meal case.
            Return True

        End With

    End Function

End Class
