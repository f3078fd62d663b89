Imports System.ComponentModel
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class Page3
    Dim dsRecipes As DataSet    'Holds the dataset for recipes.
    Dim dvRecipes As DataView   'Holds the Meal/Recipe list for the ListView.
    Dim dvCategories As DataView    'Holds the categories that have Meal/Recipes In the ListView.
    Dim wMain As MainWindow = Application.Current.MainWindow


#Region "Form Events"
    Private Sub Page_Initialized(sender As Object, e As EventArgs)
        Dim dtPreCat As DataTable
        Dim drTemp As DataRow

        ' WPF formats bound numbers and dates as en-US unless the element's Language is set, so
        ' this applies the user's current culture to the page.
        Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.Name)

        'Get the recipe dataset.
        If Data_Recipes.Initialized = False Then
            'If the recipe dataset isn't available, then we'll need to initialize it.
            Call Data_Recipes.Initialize(False)
        End If
        dsRecipes = Data_Recipes.Dataset

        'Establish views for recipes, and the categories in the recipes.
        dvRecipes = New DataView(dsRecipes.Tables("Meals"), "", "[DESC] ASC", DataViewRowState.CurrentRows)
        dvCategories = New DataView(dsRecipes.Tables("Categories"), "", "Category", DataViewRowState.CurrentRows)

        'Attach the lists to their data sources.
        Me.listCategories.ItemsSource = dvCategories
        Me.listRecipes.ItemsSource = dvRecipes
        ' Meal_ID is the value that the add and edit handlers later assign to SelectedValue to
        ' reselect a recipe.
        Me.listRecipes.SelectedValuePath = "Meal_ID"

        'Add the Pre-Categories (All and Uncategorized) as a pre-category to the main list.
        dtPreCat = New DataTable("PreCatList")
        dtPreCat.Columns.Add("ID", Type.GetType("System.Int16"))
        dtPreCat.Columns.Add("PreCat", Type.GetType("System.String"))
        drTemp = dtPreCat.NewRow
        drTemp.Item("ID") = 1   'Precategory of All.
        drTemp.Item("PreCat") = "All Items"
        dtPreCat.Rows.Add(drTemp)
        drTemp = dtPreCat.NewRow
        drTemp.Item("ID") = 2   'Precategory of Uncategorized.
        drTemp.Item("PreCat") = "Uncategorized Items"
        dtPreCat.Rows.Add(drTemp)
        dtPreCat.AcceptChanges()
        listPreCat.ItemsSource = dtPreCat.AsDataView
        listPreCat.SelectedValuePath = "ID"

        ' Setting this fires listPreCat_SelectionChanged, which clears the recipe filter, so the
        ' page opens on every recipe.
        listPreCat.SelectedValue = "1"  'Select All Recipes.

    End Sub

#End Region

#Region "Precategories, Categories, and Recipes."
    Private Sub listPreCat_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles listPreCat.SelectionChanged
        Dim sFilter As String = ""


        ' Clearing this list from listCategories_SelectionChanged fires this handler again with
        ' index -1. Exiting here stops that pass from resetting the filter the category list just
        ' set.
        If listPreCat.SelectedIndex = -1 Then Exit Sub

        ' Only one of the two left lists stays selected. The -1 this sets comes back through the
        ' guard in listCategories_SelectionChanged.
        Me.listCategories.SelectedIndex = -1

        'Update the Precategory selection to the left Listview.
        Select Case CType(listPreCat.SelectedItem, DataRowView).Item("ID")
            Case 1
                '<All>
                sFilter = ""
            Case 2
                '<Uncategorized>
                sFilter = "Isnull(fkCategory_ID,0) = 0"
        End Select

        dvRecipes.RowFilter = sFilter
    End Sub

    Private Sub listCategories_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles listCategories.SelectionChanged
        Dim drv As DataRowView
        Dim sFilter As String

        ' Same guard as in listPreCat_SelectionChanged: clearing this list from there must not
        ' overwrite the pre-category filter.
        If listCategories.SelectedIndex = -1 Then Exit Sub

        Me.listPreCat.SelectedIndex = -1

        'Update the Meal selection to the right Listview.
        drv = CType(listCategories.SelectedItem, DataRowView)
        sFilter = "fkCategory_ID = " & drv.Item("Category_ID")

        Me.dvRecipes.RowFilter = sFilter
    End Sub

#End Region

#Region "Recipe Management"
    Private Sub cmdShowReport_Click(sender As Object, e As RoutedEventArgs) Handles cmdShowReport.Click
        Dim drv As DataRowView
        Dim frmReport As RecipeReport


        If Me.listRecipes.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", MsgBoxStyle.Exclamation, "View Meal or Recipe")
            Exit Sub
        End If

        frmReport = New RecipeReport
        drv = CType(Me.listRecipes.SelectedItem, DataRowView)

        ' When LoadReport returns False, no window is shown and no message is given here.
        If frmReport.LoadReport(drv.Item("Meal_ID")) = True Then
            'Set the owner to the Foodlist--otherwise, the popup will go to the back after a few seconds.
            frmReport.Owner = Me.wMain
            frmReport.WindowStartupLocation = WindowStartupLocation.CenterOwner
            frmReport.Show()
        End If

    End Sub
    Private Sub cmdAddMeals_Click(sender As Object, e As RoutedEventArgs) Handles cmdAddMeals.Click
        Dim frmRecipes As New MealsRecipes
        Dim drNew As DataRow
        Dim cmdSelect As SQLiteCommand
        Dim dsMeals As DataSet
        Dim adapterMainMeals As SQLiteDataAdapter
        Dim builderMainMeals As SQLiteCommandBuilder

        frmRecipes.Title = "Add Meal or Recipe"

        frmRecipes.Source = "CUSTOM"

        'Get the percentages for the ratio buttons.
        If Data_User.Initialized = True Then
            'Set ratios.
            With Data_User.Dataset.Tables("Options").Rows(0)
                ' IsNumeric is False for DBNull and for text, so any missing or non-numeric ratio
                ' becomes 0.
                frmRecipes.ratioCarbs = IIf(IsNumeric(.Item("RatioCarbs")), .Item("RatioCarbs"), 0)
                frmRecipes.ratioProtein = IIf(IsNumeric(.Item("RatioProtein")), .Item("RatioProtein"), 0)
                frmRecipes.ratioFat = IIf(IsNumeric(.Item("RatioFat")), .Item("RatioFat"), 0)
                frmRecipes.ratioAlcohol = IIf(IsNumeric(.Item("RatioAlcohol")), .Item("RatioAlcohol"), 0)
            End With
        End If

        'Get (or create) the dataset for the main meals.
        dsMeals = New DataSet
        ' Only rows with a null _Meal_ID are selected, so the table gets its columns without
        ' loading another recipe's ingredients. The adapter then has a schema that the command
        ' builder can generate an INSERT from.
        cmdSelect = New SQLiteCommand("SELECT * FROM MealEntries WHERE [_Meal_ID] IS NULL ", Data_Recipes.Connection)
        adapterMainMeals = New SQLiteDataAdapter(cmdSelect)

        'Get the Meals/Recipes.
        adapterMainMeals.Fill(dsMeals, "MealEntries")
        ' The builder attaches INSERT, UPDATE and DELETE commands to the adapter, so it must exist
        ' before the Update below. Brackets quote the column names.
        builderMainMeals = New SQLiteCommandBuilder(adapterMainMeals) With {
            .QuotePrefix = "[",
            .QuoteSuffix = "]"
        }

        'Add the columns for the total calculations.
        dsMeals.Tables("MealEntries").Columns.Add("TotalCals", Type.GetType("System.Double"), "FoodKcals*UOMFactor*FoodPortion")
        dsMeals.Tables("MealEntries").Columns.Add("TotalProtein", Type.GetType("System.Double"), "FoodProtein*UOMFactor*FoodPortion")
        dsMeals.Tables("MealEntries").Columns.Add("TotalCarbs", Type.GetType("System.Double"), "FoodCarbs*UOMFactor*FoodPortion")
        dsMeals.Tables("MealEntries").Columns.Add("TotalFat", Type.GetType("System.Double"), "FoodFat*UOMFactor*FoodPortion")
        dsMeals.Tables("MealEntries").Columns.Add("TotalAlcohol", Type.GetType("System.Double"), "FoodAlcohol*UOMFactor*FoodPortion")
        dsMeals.Tables("MealEntries").Columns.Add("TotalGrams", Type.GetType("System.Double"), "FoodPortion*UOMFactor*100")

        frmRecipes.dsRecipes = dsMeals

        ' This view is sorted by Category like dvCategories. After saving, boxCategory's index is
        ' copied straight into listCategories, which only works while both lists hold the same
        ' rows in the same order.
        frmRecipes.CategoryView = New DataView(Me.dsRecipes.Tables("Categories"), "", "Category ASC", DataViewRowState.CurrentRows)

        'Add the sources.
        frmRecipes.MealsSources = New DataView(Me.dsRecipes.Tables("Sources"), "", "", DataViewRowState.CurrentRows)

        'Servings.
        frmRecipes.Servings = 1 'Default to 1 to avoid divide by zero.

        'Use weights.
        frmRecipes.UseTotalGrams = True

        frmRecipes.Owner = Me.wMain
        frmRecipes.WindowStartupLocation = WindowStartupLocation.CenterOwner

        'Update the ingredient list.
        Dim newsize As New LayoutSize       'Instantiate the class.
        newsize.Update(frmRecipes)          'Resize the window.

        frmRecipes.ShowDialog()

        ' On cancel nothing is written, and the ingredient rows in dsMeals are discarded below.
        If frmRecipes.SaveFlag = True Then
            'Add the new recipe to the Treeview, then update and Select the new recipe.

            'Get values from the recipe window. Then update the recipes.
            drNew = dsRecipes.Tables("Meals").NewRow
            ' Any field the window leaves as Nothing is not set, so the column keeps its default.
            If Not IsNothing(frmRecipes.Desc) Then
                drNew.Item("Desc") = frmRecipes.Desc
            End If

            If Not IsNothing(frmRecipes.Category) Then
                drNew.Item("fkCategory_ID") = frmRecipes.Category
            End If

            If Not IsNothing(frmRecipes.Directions) Then
                drNew.Item("Directions") = frmRecipes.Directions
            End If

            If Not IsNothing(frmRecipes.PreparedWeight) Then
                drNew.Item("TotalWeight") = frmRecipes.PreparedWeight
            End If

            If Not IsNothing(frmRecipes.Servings) Then
                drNew.Item("Servings") = frmRecipes.Servings
            End If

            If Not IsNothing(frmRecipes.Source) Then
                drNew.Item("Source") = frmRecipes.Source
            End If

            If Not IsNothing(frmRecipes.Unknown) Then
                drNew.Item("WeightUnknown") = frmRecipes.Unknown
            End If

            If Not IsNothing(frmRecipes.UseTotalGrams) Then
                drNew.Item("UseTotalGrams") = frmRecipes.UseTotalGrams
            End If

            If Not IsNothing(frmRecipes.PhotoInDB) Then
                drNew.Item("Picture") = frmRecipes.PhotoInDB
            End If

            'Calculated Totals.
            If Not IsNothing(frmRecipes.Cals) Then
                drNew.Item("Kcals") = frmRecipes.Cals
            End If

            If Not IsNothing(frmRecipes.Protein) Then
                drNew.Item("Protein") = frmRecipes.Protein
            End If

            If Not IsNothing(frmRecipes.Carbs) Then
                drNew.Item("Carbs") = frmRecipes.Carbs
            End If

            If Not IsNothing(frmRecipes.Fat) Then
                drNew.Item("Fat") = frmRecipes.Fat
            End If

            If Not IsNothing(frmRecipes.Alcohol) Then
                drNew.Item("Alcohol") = frmRecipes.Alcohol
            End If

            ' The loop below reads the new Meal_ID from Data_Recipes.Added2Meals_Row, so this Add
            ' must run first.
            dsRecipes.Tables("Meals").Rows.Add(drNew)
            'Meal_ID will be set in the database.

            'Now that we have a new ID, set it in the ingredient table.
            For i = 0 To dsMeals.Tables("MealEntries").Rows.Count - 1
                ' Every ingredient row must carry the new recipe's ID before the adapter Update
                ' runs. Otherwise the entries are inserted with a null _Meal_ID.
                dsMeals.Tables("MealEntries").Rows(i).Item("_Meal_ID") = Data_Recipes.Added2Meals_Row("Meal_ID")
            Next

            'Now let's add the entries.
            Call adapterMainMeals.Update(dsMeals, "MealEntries")

            'Select the appropriate category in the Meal list, so we can now find the new recipe.
            Me.listCategories.SelectedIndex = frmRecipes.boxCategory.SelectedIndex

            ' Selecting a category clears the pre-category list. With no category chosen,
            ' Uncategorized Items is selected instead, so the new row is inside the filter before
            ' it is selected.
            If frmRecipes.boxCategory.SelectedIndex = -1 Then
                'No category.
                Me.listPreCat.SelectedValue = "2"
            End If

            'Select it.
            Me.listRecipes.SelectedValue = Data_Recipes.Added2Meals_Row("Meal_ID")

            ' ScrollIntoView needs SelectedItem, so it must come after the selection.
            Me.listRecipes.ScrollIntoView(Me.listRecipes.SelectedItem)
            Me.listRecipes.Focus()
        End If

        cmdSelect = Nothing
        builderMainMeals.Dispose()
        builderMainMeals = Nothing
        adapterMainMeals.Dispose()
        adapterMainMeals = Nothing
        dsMeals.Dispose()
        dsMeals = Nothing
    End Sub

    Private Sub cmdEditMeals_Click(sender As Object, e As RoutedEventArgs) Handles cmdEditMeals.Click
        Dim frmRecipes As MealsRecipes
        Dim drv As DataRowView
        Dim cmdSelect As SQLiteCommand
        Dim dsMeals As DataSet
        Dim adapterMainMeals As SQLiteDataAdapter


        If Me.listRecipes.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", MsgBoxStyle.Exclamation, "Edit Meal or Recipe")
            Exit Sub
        End If

        frmRecipes = New MealsRecipes
        frmRecipes.Title = "Edit Meal or Recipe"

        'Get the percentages for the ratio buttons.
        If Data_User.Initialized = True Then
            'Set ratios.
            With Data_User.Dataset.Tables("Options").Rows(0)
                frmRecipes.ratioCarbs = IIf(IsNumeric(.Item("RatioCarbs")), .Item("RatioCarbs"), 0)
                frmRecipes.ratioProtein = IIf(IsNumeric(.Item("RatioProtein")), .Item("RatioProtein"), 0)
                frmRecipes.ratioFat = IIf(IsNumeric(.Item("RatioFat")), .Item("RatioFat"), 0)
                frmRecipes.ratioAlcohol = IIf(IsNumeric(.Item("RatioAlcohol")), .Item("RatioAlcohol"), 0)
            End With
        End If

        drv = CType(Me.listRecipes.SelectedItem, DataRowView)

        frmRecipes.Meal_ID = drv.Item("Meal_ID")

        'Load the data.
        If IsDBNull(drv.Item("Desc")) = False Then frmRecipes.Desc = drv.Item("Desc")
        If IsDBNull(drv.Item("fkCategory_ID")) = False Then frmRecipes.Category = drv.Item("fkCategory_ID")
        If IsDBNull(drv.Item("Directions")) = False Then frmRecipes.Directions = drv.Item("Directions")
        If IsDBNull(drv.Item("TotalWeight")) = False Then frmRecipes.PreparedWeight = drv.Item("TotalWeight")
        If IsDBNull(drv.Item("Servings")) = False Then frmRecipes.Servings = drv.Item("Servings")
        If IsDBNull(drv.Item("Source")) = False Then frmRecipes.Source = drv.Item("Source")
        If IsDBNull(drv.Item("WeightUnknown")) = False Then frmRecipes.Unknown = drv.Item("WeightUnknown")
        If IsDBNull(drv.Item("UseTotalGrams")) = False Then frmRecipes.UseTotalGrams = drv.Item("UseTotalGrams")
        If IsDBNull(drv.Item("Picture")) = False Then frmRecipes.PhotoInDB = drv.Item("Picture")

        dsMeals = New DataSet
        cmdSelect = New SQLiteCommand("SELECT * FROM MealEntries
            WHERE [_Meal_ID] = @param1", Data_Recipes.Connection)

        ' The recipe ID is passed as a parameter, not joined into the SQL text.
        cmdSelect.Parameters.AddWithValue("@param1", drv.Item("Meal_ID"))

        adapterMainMeals = New SQLiteDataAdapter(cmdSelect)

        'Get the Meals/Recipes.
        adapterMainMeals.Fill(dsMeals, "MealEntries")
        ' This must be created before the Update below, or the adapter has no commands to save
        ' edited, added or removed ingredients.
        Dim builderMainMeals As New SQLiteCommandBuilder(adapterMainMeals)
        builderMainMeals.QuotePrefix = "["
        builderMainMeals.QuoteSuffix = "]"

        'Add the columns for the total calculations.
        dsMeals.Tables("MealEntries").Columns.Add("TotalCals", Type.GetType("System.Double"), "FoodKcals*UOMFactor*FoodPortion")
        dsMeals.Tables("MealEntries").Columns.Add("TotalProtein", Type.GetType("System.Double"), "FoodProtein*UOMFactor*FoodPortion")
        dsMeals.Tables("MealEntries").Columns.Add("TotalCarbs", Type.GetType("System.Double"), "FoodCarbs*UOMFactor*FoodPortion")
        dsMeals.Tables("MealEntries").Columns.Add("TotalFat", Type.GetType("System.Double"), "FoodFat*UOMFactor*FoodPortion")
        dsMeals.Tables("MealEntries").Columns.Add("TotalAlcohol", Type.GetType("System.Double"), "FoodAlcohol*UOMFactor*FoodPortion")
        dsMeals.Tables("MealEntries").Columns.Add("TotalGrams", Type.GetType("System.Double"), "FoodPortion*UOMFactor*100")

        frmRecipes.dsRecipes = dsMeals

        ' This uses the same sort as dvCategories, so the index copy after saving lands on the
        ' matching category.
        frmRecipes.CategoryView = New DataView(Me.dsRecipes.Tables("Categories"), "", "Category ASC", DataViewRowState.CurrentRows)

        'Add the sources.
        frmRecipes.MealsSources = New DataView(Me.dsRecipes.Tables("Sources"), "", "", DataViewRowState.CurrentRows)

        frmRecipes.Owner = Me.wMain
        frmRecipes.WindowStartupLocation = WindowStartupLocation.CenterOwner

        'Update the ingredient list.
        Dim newsize As New LayoutSize       'Instantiate the class.
        newsize.Update(frmRecipes)          'Resize the window.

        frmRecipes.ShowDialog()

        If frmRecipes.SaveFlag = True Then
            ' All the Meals fields below are committed together at EndEdit.
            drv.BeginEdit()
            'Get values from the recipe window. Then update the recipes.
            If IsNothing(frmRecipes.Desc) = True Then
                drv.Item("Desc") = DBNull.Value
            Else
                drv.Item("Desc") = frmRecipes.Desc
            End If

            If IsNothing(frmRecipes.Category) = True Then
                drv.Item("fkCategory_ID") = DBNull.Value
            Else
                drv.Item("fkCategory_ID") = frmRecipes.Category
            End If

            If IsNothing(frmRecipes.Directions) = True Then
                drv.Item("Directions") = DBNull.Value
            Else
                drv.Item("Directions") = frmRecipes.Directions
            End If

            If IsNothing(frmRecipes.PreparedWeight) Then
                drv.Item("TotalWeight") = DBNull.Value
            Else
                drv.Item("TotalWeight") = frmRecipes.PreparedWeight
            End If

            If IsNothing(frmRecipes.Servings) Then
                drv.Item("Servings") = DBNull.Value
            Else
                drv.Item("Servings") = frmRecipes.Servings
            End If

            If IsNothing(frmRecipes.Unknown) = True Then
                drv.Item("WeightUnknown") = DBNull.Value
            Else
                drv.Item("WeightUnknown") = frmRecipes.Unknown
            End If

            If IsNothing(frmRecipes.UseTotalGrams) = True Then
                drv.Item("UseTotalGrams") = DBNull.Value
            Else
                drv.Item("UseTotalGrams") = frmRecipes.UseTotalGrams
            End If

            If IsNothing(frmRecipes.PhotoInDB) = True Then
                drv.Item("Picture") = DBNull.Value
            Else
                drv.Item("Picture") = frmRecipes.PhotoInDB
            End If

            'Calculated Totals.
            If IsNothing(frmRecipes.Cals) Then
                drv.Item("Kcals") = DBNull.Value
            Else
                drv.Item("Kcals") = frmRecipes.Cals
            End If

            If IsNothing(frmRecipes.Protein) Then
                drv.Item("Protein") = DBNull.Value
            Else
                drv.Item("Protein") = frmRecipes.Protein
            End If

            If IsNothing(frmRecipes.Carbs) Then
                drv.Item("Carbs") = DBNull.Value
            Else
                drv.Item("Carbs") = frmRecipes.Carbs
            End If

            If IsNothing(frmRecipes.Fat) Then
                drv.Item("Fat") = DBNull.Value
            Else
                drv.Item("Fat") = frmRecipes.Fat
            End If

            If IsNothing(frmRecipes.Alcohol) Then
                drv.Item("Alcohol") = DBNull.Value
            Else
                drv.Item("Alcohol") = frmRecipes.Alcohol
            End If

            'Source
            drv.Item("Source") = frmRecipes.Source

            drv.EndEdit()

            'Update the database.
            Call adapterMainMeals.Update(dsMeals, "MealEntries")

            'Select the appropriate category in the Meal list, so we can now find the new recipe.
            Me.listCategories.SelectedIndex = frmRecipes.boxCategory.SelectedIndex

            ' A recipe left without a category would otherwise be filtered out of view; selecting
            ' Uncategorized Items keeps it findable.
            If frmRecipes.boxCategory.SelectedIndex = -1 Then
                'No category.
                Me.listPreCat.SelectedValue = "2"
            End If

            'Select it (Refresh).
            Me.listRecipes.SelectedValue = drv.Item("Meal_ID")

            Me.listRecipes.ScrollIntoView(Me.listRecipes.SelectedItem)
            Me.listRecipes.Focus()
        End If

        builderMainMeals.Dispose()
        builderMainMeals = Nothing
        adapterMainMeals.Dispose()
        adapterMainMeals = Nothing
        dsMeals.Dispose()
        dsMeals = Nothing
    End Sub

    Private Sub cmdDeleteMeals_Click(sender As Object, e As RoutedEventArgs) Handles cmdDeleteMeals.Click
        Call Delete_Meals()
    End Sub

    ''' <summary>
    ''' The Delete key follows the same path as the button, including the confirmation prompt.
    ''' </summary>
    Private Sub listRecipes_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles listRecipes.KeyDown
        If e.Key = Key.Delete Then Call Delete_Meals()
    End Sub

    Private Sub Delete_Meals()
        Dim drv As DataRowView


        If Me.listRecipes.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", MsgBoxStyle.Exclamation, "Delete Meal or Recipe")
            Exit Sub
        End If

        If MsgBox("Are you sure you want to delete this item?", MsgBoxStyle.Question + MsgBoxStyle.OkCancel, "Delete Meal or Recipe") = MsgBoxResult.Ok Then
            'Remove the selected recipe from the dataview. This doesn't remove it from the database.
            'When you close the app, it removes the deleted recipes.
            drv = CType(Me.listRecipes.SelectedItem, DataRowView)
            ' dvRecipes shows CurrentRows only, so the row leaves the list at once.
            drv.Delete()
        End If
    End Sub

#End Region

    Private Sub cmdAddRecipe2Journal_Click(sender As Object, e As RoutedEventArgs) Handles cmdAddRecipe2Journal.Click
        'Add the selected recipe to the day's journal.
        Dim drv As DataRowView
        Dim dtUOM As DataTable
        Dim drTemp As DataRow
        Dim iServings As Double
        Dim iWeight As Double
        Dim bWeightUnknown As Boolean
        Dim iServWeight As Double
        Dim frmRecipes As AddRecipe2Journal
        Dim iKcals As Double

        'Make sure something is selected.
        If Me.listRecipes.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", MsgBoxStyle.Exclamation, "Edit Meal or Recipe")
            Exit Sub
        End If

        'Make sure the journal exists.
        If Data_User.Initialized = False Then
            wMain.Msgbox_NoCurrentPlan()
            Exit Sub
        End If

        drv = CType(Me.listRecipes.SelectedItem, DataRowView)

        'Create a table for the unit of measures. For a recipe, the unit of measure can only 
        'be servings--we don't store adds and removes to a journal if the amount isn't ready.
        dtUOM = New DataTable("UOMList")
        dtUOM.Columns.Add("ID", Type.GetType("System.Int16"))
        dtUOM.Columns.Add("DescFactor", Type.GetType("System.String"))
        dtUOM.Columns.Add("Desc", Type.GetType("System.String"))
        dtUOM.Columns.Add("Factor", Type.GetType("System.Double"))
        'Should be: "serving (1 of 6) (120g)", "serving", .20

        'Create a default serving amount of [1] in case we have avoid divide by zero errors.
        If IsDBNull(drv.Item("Servings")) = True Then
            ' A null or zero servings count becomes 1, so the per-serving weight below never
            ' divides by zero.
            iServings = 1
        Else
            iServings = drv.Item("Servings")
            If iServings = 0 Then iServings = 1
        End If

        'Create a default weight of [0] in case the weight is unknown.
        If IsDBNull(drv.Item("TotalWeight")) = True Then
            ' A missing total weight counts as 0 g, which gives a 0 g serving in the grams branch.
            iWeight = 0
        Else
            iWeight = drv.Item("TotalWeight")
        End If
        If IsDBNull(drv.Item("WeightUnknown")) = True Then
            bWeightUnknown = False
        Else
            ' This holds WeightUnknown. True takes the servings-only branch, and False offers
            ' grams and servings.
            bWeightUnknown = drv.Item("WeightUnknown")
        End If

        If bWeightUnknown = True Then
            'Use default servings, because the weight is unknown.
            drTemp = dtUOM.NewRow
            drTemp.Item("ID") = 0
            drTemp.Item("DescFactor") = "serving (1 of " & iServings & ")"
            drTemp.Item("Desc") = "serving"
            'Because the weight is unknown we don't know how many grams are in the serving--just
            'assume it's 1 gram.
            drTemp.Item("Factor") = 1
            dtUOM.Rows.Add(drTemp)
            dtUOM.AcceptChanges()
        Else
            'Servings and grams are defined, so use them.
            iServWeight = Math.Round((iWeight / iServings), 1)
            drTemp = dtUOM.NewRow
            drTemp.Item("ID") = 0
            drTemp.Item("DescFactor") = "gram (1g)"
            drTemp.Item("Desc") = "gram"
            ' Factors are per 100 g, so a single gram is 1/100.
            drTemp.Item("Factor") = 0.01
            dtUOM.Rows.Add(drTemp)

            drTemp = dtUOM.NewRow
            drTemp.Item("ID") = 1
            drTemp.Item("DescFactor") = "serving (1 of " & iServings & ") (" & (iServWeight) & "g)"
            drTemp.Item("Desc") = "serving"
            ' Rounded to three places. Example: 123.4 g gives 1.234.
            drTemp.Item("Factor") = Math.Round(iServWeight / 100, 3)
            dtUOM.Rows.Add(drTemp)
            dtUOM.AcceptChanges()
        End If

        'Get the current Kcal value for the food item.
        If IsDBNull(drv.Item("Kcals")) = False Then
            iKcals = drv.Item("Kcals")
        End If

        'Call the Add recipe window.
        frmRecipes = New AddRecipe2Journal
        frmRecipes.txtDesc.Text = drv.Item("Desc")
        frmRecipes.ctlSelectorRecipes.UpdateUOM(dtUOM, iKcals, 0)
        frmRecipes.ctlSelectorRecipes.cmdSelect.Content = "Add"
        frmRecipes.ctlSelectorRecipes.lblHeader.Content = "Add Meal or Recipe"

        frmRecipes.Owner = Me.wMain
        frmRecipes.WindowStartupLocation = WindowStartupLocation.CenterOwner

        'Update the ingredient list.
        Dim newsize As New LayoutSize       'Instantiate the class.
        newsize.Update(frmRecipes)          'Resize the window.

        frmRecipes.ShowDialog()


        ' SelectFlag is only True when the user confirmed in the window. Closing it any other way
        ' adds nothing.
        If frmRecipes.ctlSelectorRecipes.SelectFlag = True Then
            'Get a reference to the Journal (to add the recipe).
            Dim pageJournal As Journal = Application.Current.MainWindow.FindName("FoodPlannerMain").page2
            'Set it as the current page.
            Me.wMain.FramePage.Content = pageJournal
            'Add the recipe to the database.
            Call pageJournal.Add2Journal(drv, frmRecipes.ctlSelectorRecipes.txtPortion.Text, frmRecipes.ctlSelectorRecipes.UOMDesc,
                                             frmRecipes.ctlSelectorRecipes.UOMFactor, frmRecipes.ctlSelectorRecipes.txtNotes.Text)
        End If

    End Sub

End Class
