' Implements a WPF search dialog over two SQLite-backed datasets, foods and meals/recipes. Each
' has its own list, picture, unit-of-measure selector and macronutrient graph. Window_Loaded binds
' sorted DataViews over the shared datasets from Data_Foods and Data_Recipes. ExecuteSearch
' applies one word-by-word LIKE filter to both views and resets every detail control. Selecting a
' row runs Update_listFoods or Update_listMeals, which rebuild a unit table for the selector and
' redraw the graph. Add, edit and delete handlers open modal dialogs, write the results back into
' the shared rows and child tables, and re-run the search; on closing, the chosen item's values
' are copied into the public properties for the caller.
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

''' <summary>
''' The results of a selection are exposed through the nullable properties below, which stay Nothing
''' unless Window_Closing fills them. The ratio properties are inputs for the caller to set before
''' showing the window, because every graph update reads them and the edit dialogs receive them.
''' </summary>
Public Class FoodSearch

    ' Properties to pass back to calling form
    ' Food Description
    Private strFoodDesc As String
    ''' <summary>
    ''' An empty description is read back as Nothing, so callers have only one case to test. Len
    ''' treats Nothing as length 0, so an unset field also returns Nothing.
    ''' </summary>
    Public Property FoodDesc() As String
        Get
            If Len(Me.strFoodDesc) > 0 Then
                Return Me.strFoodDesc
            Else
                Return Nothing
            End If
        End Get
        Set(value As String)
            Me.strFoodDesc = value
        End Set
    End Property
    ' Portion
    Private dblFoodPortion As Double?
    ''' <summary>
    ''' Filled from the selector's portion text only when that text is numeric; otherwise it stays
    ''' Nothing.
    ''' </summary>
    Public Property FoodPortion() As Double?
        Get
            Return Me.dblFoodPortion
        End Get
        Set(value As Double?)
            Me.dblFoodPortion = value
        End Set
    End Property
    ' Calories
    Private dblFoodKcals As Double?
    ''' <summary>
    ''' The nutrient values here and below are rounded to one decimal place when they are filled,
    ''' e.g. Kcals 123.456 becomes 123.5. A null or non-numeric source column leaves the property
    ''' Nothing.
    ''' </summary>
    Public Property FoodKcals() As Double?
        Get
            Return Me.dblFoodKcals
        End Get
        Set(value As Double?)
            Me.dblFoodKcals = value
        End Set
    End Property
    ' Protein
    Private dblFoodProtein As Double?
    Public Property FoodProtein() As Double?
        Get
            Return Me.dblFoodProtein
        End Get
        Set(value As Double?)
            Me.dblFoodProtein = value
        End Set
    End Property
    ' Carbs
    Private dblFoodCarbs As Double?
    Public Property FoodCarbs() As Double?
        Get
            Return Me.dblFoodCarbs
        End Get
        Set(value As Double?)
            Me.dblFoodCarbs = value
        End Set
    End Property
    ' Fat
    Private dblFoodFat As Double?
    Public Property FoodFat() As Double?
        Get
            Return Me.dblFoodFat
        End Get
        Set(value As Double?)
            Me.dblFoodFat = value
        End Set
    End Property
    ' Alcohol
    Private dblFoodAlcohol As Double?
    Public Property FoodAlcohol() As Double?
        Get
            Return Me.dblFoodAlcohol
        End Get
        Set(value As Double?)
            Me.dblFoodAlcohol = value
        End Set
    End Property
    ' UOM Description
    Private strUOMDesc As String
    Public Property UOMDesc() As String
        Get
            Return Me.strUOMDesc
        End Get
        Set(value As String)
            Me.strUOMDesc = value
        End Set
    End Property
    ' UOM Factor
    Private dblUOMFactor As Double?
    ''' <summary>
    ''' Copied from the selector. In the unit tables built in this class the factor is grams divided
    ''' by 100, so a gram is 0.01 and a 250 g serving is 2.5.
    ''' </summary>
    Public Property UOMFactor() As Double?
        Get
            Return Me.dblUOMFactor
        End Get
        Set(value As Double?)
            Me.dblUOMFactor = value
        End Set
    End Property
    ' Notes
    Private strNotes As String
    Public Property Notes() As String
        Get
            Return Me.strNotes
        End Get
        Set(value As String)
            Me.strNotes = value
        End Set
    End Property
    ' Recipe_ID
    Private intRecipeID As Long?
    ''' <summary>
    ''' Set only when a meal is chosen, from the row's Meal_ID, and Window_Closing assigns it
    ''' through the backing field. A food selection leaves it as it was.
    ''' </summary>
    Public Property Recipe_ID() As Long?
        Get
            Return Me.intRecipeID
        End Get
        Set(value As Long?)
            Me.intRecipeID = value
        End Set
    End Property

    ' Ratios - set from contained structure
    Dim dblRatioCarbs As Double
    ''' <summary>
    ''' Write-only inputs. The four ratios go unchanged into every UpdateGraph call and to the
    ''' AddEditFoodItem and MealsRecipes dialogs, and they stay 0 if the caller never sets them.
    ''' </summary>
    Public WriteOnly Property ratioCarbs() As Double
        Set(value As Double)
            dblRatioCarbs = value
        End Set
    End Property
    Dim dblRatioProtein As Double
    Public WriteOnly Property ratioProtein() As Double
        Set(value As Double)
            dblRatioProtein = value
        End Set
    End Property
    Dim dblRatioFat As Double
    Public WriteOnly Property ratioFat() As Double
        Set(value As Double)
            dblRatioFat = value
        End Set
    End Property
    Dim dblRatioAlcohol As Double
    Public WriteOnly Property ratioAlcohol() As Double
        Set(value As Double)
            dblRatioAlcohol = value
        End Set
    End Property

    ' Establish standard Connection, DataSet, DataView and dataadapters
    Dim conFoods As SQLiteConnection
    ''' <summary>
    ''' Window_Loaded replaces this with the shared dataset from Data_Foods, so edits made through
    ''' the views here land in that shared dataset.
    ''' </summary>
    Dim dsFoods As New DataSet
    Dim dvFood As DataView
    ''' <summary>
    ''' View of the Sources table, used for fallback pictures. Every food selection without its own
    ''' picture changes its RowFilter, and the food dialogs also receive it, so they see whatever
    ''' filter the last selection left.
    ''' </summary>
    Dim dvFoodSources As DataView
    Dim conRecipes As SQLiteConnection
    Dim dsRecipes As New DataSet
    Dim dvMeals As DataView
    Dim dvMealsSources As DataView
    ''' <summary>
    ''' Holds only the unit query text built in Update_listFoods.
    ''' </summary>
    Dim sql As String

    ''' <summary>
    ''' Each data module is initialised only once and then shared. The lists must be bound before
    ''' ExecuteSearch, because that method sets RowFilter on dvFood and dvMeals, which are Nothing
    ''' until they are created here.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        ' Set language of dialog
        Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.Name)

        ' Connect to Foods database
        If Not Data_Foods.Initialized Then
            Data_Foods.Initialize()
        End If
        dsFoods = Data_Foods.Dataset
        conFoods = Data_Foods.Connection

        ' Establish Food list view
        dvFood = New DataView(dsFoods.Tables("Food"), "", "DescBrand ASC", DataViewRowState.CurrentRows)
        ' Binding the view means that RowFilter changes in ExecuteSearch update the list directly.
        ' SelectedValuePath lets cmdAddFood_Click select a new row by setting SelectedValue to its
        ' Food_ID.
        listFoods.ItemsSource = dvFood
        listFoods.SelectedValuePath = "Food_ID"
        ' No sort is needed here; the view is only filtered by Source to find a fallback picture.
        dvFoodSources = New DataView(dsFoods.Tables("Sources"), "", "", DataViewRowState.CurrentRows)

        ' Connect to Recipe database
        If Not Data_Recipes.Initialized Then
            Data_Recipes.Initialize(False)
        End If
        dsRecipes = Data_Recipes.Dataset
        conRecipes = Data_Recipes.Connection

        ' Establish Meals DataView
        dvMeals = New DataView(dsRecipes.Tables("Meals"), "", "DescBrand ASC", DataViewRowState.CurrentRows)
        ' The meals view is also sorted on DescBrand, and ExecuteSearch filters it on that column
        ' and on Source, so the Meals table must have both columns, as Food does.
        listMeals.ItemsSource = dvMeals
        listMeals.SelectedValuePath = "Meal_ID"
        dvMealsSources = New DataView(dsRecipes.Tables("Sources"), "", "", DataViewRowState.CurrentRows)

        ' Perform initial search
        ExecuteSearch()

        ' Focus goes to the search box last, after the initial search has reset both lists.
        txtSearch.Focus()
    End Sub

    ''' <summary>
    ''' Runs on every close, including Cancel. The public properties are filled only when one of the
    ''' selectors reports SelectFlag, and the current tab's Tag picks the source: 1 for foods, 2 for
    ''' meals. Both branches take SelectedItem of the matching list as the row to read.
    ''' </summary>
    Private Sub Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs)

        ' Set public properties relating to the selected item
        If ctlSelectorMeals.SelectFlag = True Or ctlSelectorFoods.SelectFlag = True Then
            If tabSearch.SelectedItem.Tag = 1 Then
                ' Foods
                Dim dr As DataRowView = listFoods.SelectedItem
                ' Foods return DescBrand as the description, while meals return Desc.
                If Not IsDBNull(dr.Item("DescBrand")) Then
                    FoodDesc = dr.Item("DescBrand")
                End If
                If IsNumeric(ctlSelectorFoods.txtPortion.Text) Then
                    ' IsNumeric guards the implicit string-to-Double conversion, so text such as
                    ' "abc" leaves FoodPortion Nothing instead of throwing.
                    FoodPortion = ctlSelectorFoods.txtPortion.Text
                End If
                If IsNumeric(dr!Kcals) Then
                    FoodKcals = Math.Round(dr!Kcals, 1)
                End If
                If IsNumeric(dr!Protein) Then
                    FoodProtein = Math.Round(dr!Protein, 1)
                End If
                If IsNumeric(dr!Carbs) Then
                    FoodCarbs = Math.Round(dr!Carbs, 1)
                End If
                If IsNumeric(dr!Fat) Then
                    FoodFat = Math.Round(dr!Fat, 1)
                End If
                If IsNumeric(dr!Alcohol) Then
                    FoodAlcohol = Math.Round(dr!Alcohol, 1)
                End If
                UOMDesc = ctlSelectorFoods.UOMDesc
                UOMFactor = ctlSelectorFoods.UOMFactor
                ' An empty notes box becomes Nothing, so callers need not tell empty from absent.
                If Len(ctlSelectorFoods.txtNotes.Text) > 0 Then
                    Notes = ctlSelectorFoods.txtNotes.Text
                Else
                    Notes = Nothing
                End If
            ElseIf tabSearch.SelectedItem.Tag = 2 Then
                ' Meals
                Dim dr As DataRowView = listMeals.SelectedItem
                If Not IsDBNull(dr.Item("Desc")) Then
                    FoodDesc = dr.Item("Desc")
                End If
                If IsNumeric(ctlSelectorMeals.txtPortion.Text) Then
                    FoodPortion = ctlSelectorMeals.txtPortion.Text
                End If
                ' Meal nutrients are checked and rounded to one decimal place in the same way as
                ' foods.
                If IsNumeric(dr!Kcals) Then
                    FoodKcals = Math.Round(dr!Kcals, 1)
                End If
                If IsNumeric(dr!Protein) Then
                    FoodProtein = Math.Round(dr!Protein, 1)
                End If
                If IsNumeric(dr!Carbs) Then
                    FoodCarbs = Math.Round(dr!Carbs, 1)
                End If
                If IsNumeric(dr!Fat) Then
                    FoodFat = Math.Round(dr!Fat, 1)
                End If
                If IsNumeric(dr!Alcohol) Then
                    FoodAlcohol = Math.Round(dr!Alcohol, 1)
                End If
                UOMDesc = ctlSelectorMeals.UOMDesc
                UOMFactor = ctlSelectorMeals.UOMFactor
                If Len(ctlSelectorMeals.txtNotes.Text) > 0 Then
                    Notes = ctlSelectorMeals.txtNotes.Text
                Else
                    Notes = Nothing
                End If
                ' Only meals set a recipe id; a food selection leaves this field unchanged.
                intRecipeID = dr!Meal_ID
            End If
        End If
    End Sub

    Private Sub cmdSearch_Click(sender As Object, e As RoutedEventArgs) Handles cmdSearch.Click
        ' Perform the search
        ExecuteSearch()
    End Sub

    ''' <summary>
    ''' Both lists share one filter, so the food and meal tabs show matches for the same text. The
    ''' method then clears both selections and resets pictures, selectors, graphs and description
    ''' boxes, so no detail from a row that was filtered out stays on screen.
    ''' </summary>
    Private Sub ExecuteSearch()
        ' Perform the search:
        '   1. Foods
        '   2. Meals
        '   3. Refresh the controls

        ' 1. Build filter strings and search food table
        Dim words() As String = Split(txtSearch.Text, " ")
        ' Splitting on single spaces gives one word per token. Empty text gives one empty word,
        ' which builds [DescBrand] LIKE '%%' and so matches every row whose DescBrand is not null.
        ' Two adjacent spaces likewise add an empty word that matches all such rows.
        Dim FoodWhere As String = ""
        Dim SourceWhere As String = ""
        ' Every word must appear somewhere in DescBrand, in any order. "oat milk" becomes
        ' [DescBrand] LIKE '%oat%' AND [DescBrand] LIKE '%milk%'. The escaping turns "50%" into
        ' "50[%]" so it is matched literally, and doubles apostrophes.
        For intCtr As Integer = 0 To words.Length - 1
            ' Double quotes, and put LIKE's special characters [ ] * % in brackets
            words(intCtr) = Text.RegularExpressions.Regex.Replace(words(intCtr).Replace("'", "''"), "[\[\]*%]", "[$0]")
            ' Now build filter
            FoodWhere = FoodWhere & "[DescBrand] LIKE '%" & words(intCtr) & "%'"
            If intCtr < words.Length - 1 Then
                FoodWhere &= " AND "
            End If
        Next
        ' Now check if "Custom Only" is ticked to add the source filter
        If checkCustom.IsChecked = True Then
            ' The leading AND relies on FoodWhere never being empty, and it never is, because
            ' Split returns at least one word.
            SourceWhere = " AND Source = 'CUSTOM'"
        End If

        ' Write the filter for food and meals
        dvFood.RowFilter = FoodWhere & SourceWhere
        ' Meals are filtered on the same DescBrand and Source columns as foods.
        dvMeals.RowFilter = FoodWhere & SourceWhere

        ' Set no rows being selected
        listFoods.SelectedIndex = -1
        ' Clearing the selections raises SelectionChanged, but Update_listFoods and
        ' Update_listMeals do nothing at index -1. The reset below is what clears the detail
        ' controls.
        listMeals.SelectedIndex = -1
        mealPic.ImageSource = Nothing
        foodPic.ImageSource = Nothing

        ' 3. Instantiate dummy data table and force update of both selectors
        Dim dtDummy As New DataTable
        ' An empty table with -1 and 0 is passed to both selectors to put them into their
        ' no-selection state.
        ctlSelectorMeals.UpdateUOM(dtDummy, -1, 0)
        ctlSelectorFoods.UpdateUOM(dtDummy, -1, 0)
        ' and update graphs
        ctlMNRmeals.UpdateGraph(0, 0, 0, 0, dblRatioCarbs, dblRatioProtein, dblRatioFat, dblRatioAlcohol)
        ' Zero amounts with the current ratios draw an empty graph on both tabs.
        ctlMNRfoods.UpdateGraph(0, 0, 0, 0, dblRatioCarbs, dblRatioProtein, dblRatioFat, dblRatioAlcohol)

        txtMealDesc.Text = ""
        txtFoodDesc.Text = ""

    End Sub

    ''' <summary>
    ''' Enter runs the same search as the button, and focus returns to the box afterwards so the
    ''' user can keep typing.
    ''' </summary>
    Private Sub txtSearch_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles txtSearch.KeyDown
        ' when Search text box is in focus, must detect "Enter" being pressed
        If e.Key = Key.Enter Then
            ' Perform the search
            ExecuteSearch()
            txtSearch.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Only width changes matter, because AdjustListWidth recomputes the first column from the
    ''' list's width.
    ''' </summary>
    Private Sub listFoods_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles listFoods.SizeChanged
        If e.WidthChanged Then
            AdjustListWidth(listFoods)
        End If
    End Sub

    ''' <summary>
    ''' The text and the Custom box are cleared before ExecuteSearch, so the filter matches every
    ''' row that has a DescBrand. Both lists are then scrolled back to their first item; the count
    ''' checks skip empty lists, where Items(0) does not exist.
    ''' </summary>
    Private Sub cmdReset_Click(sender As Object, e As RoutedEventArgs) Handles cmdReset.Click
        ' Reset search string, un-check custom flag, execute search
        txtSearch.Text = ""
        checkCustom.IsChecked = False
        ExecuteSearch()

        ' Set Scroll to top of list
        If listFoods.Items.Count > 0 Then listFoods.ScrollIntoView(listFoods.Items(0))
        If listMeals.Items.Count > 0 Then listMeals.ScrollIntoView(listMeals.Items(0))

        txtSearch.Focus()
    End Sub

    Private Sub listMeals_SizeChanged(sender As Object, e As System.Windows.SizeChangedEventArgs) Handles listMeals.SizeChanged
        If e.WidthChanged Then
            AdjustListWidth(listMeals)
        End If
    End Sub

    Private Sub listFoods_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles listFoods.SelectionChanged
        Update_listFoods()
    End Sub

    ''' <summary>
    ''' Rebuilds the food detail area from the selected row: picture, unit list for the selector,
    ''' default portion, graph and description. The units are queried live from conFoods each time,
    ''' so cmdEditFood_Click calls this again after a dialog to show changed units. It does nothing
    ''' at index -1.
    ''' </summary>
    Private Sub Update_listFoods()
        ' DEV NOTE: Procedure for updating listFoods controls for each entry.
        ' called when:
        '   * a new entry is selected
        '   * the edit food window is terminated with changes to the current entry
        If listFoods.SelectedIndex <> -1 Then
            ' Stays -1 when no unit id is below 2^16 (65536). Otherwise each qualifying row
            ' overwrites it, so it ends as the id of the last such unit read: for ids 1, 70000 and
            ' 12 in read order it ends at 12.
            Dim change2row As Long = -1
            Dim dvr As DataRowView = listFoods.SelectedItem
            ' Retrieve picture from database (if exists) and set image source
            Dim imageBytes() As Byte
            ' The food's own picture wins. Otherwise the picture of its Source row is used, which
            ' expects a Sources row whose Source matches the food's.
            If Not IsDBNull(dvr!Picture) Then
                imageBytes = dvr!Picture
            Else
                dvFoodSources.RowFilter = "Source = '" & dvr!Source & "'"
                imageBytes = dvFoodSources(0)!SourcePic
            End If
            Dim bitmapImage As New System.Windows.Media.Imaging.BitmapImage()
            bitmapImage.BeginInit()
            ' OnLoad decodes the whole stream during EndInit, so the image does not depend on the
            ' MemoryStream afterwards.
            bitmapImage.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
            Dim imageStream As New IO.MemoryStream(imageBytes)
            bitmapImage.StreamSource = imageStream
            bitmapImage.EndInit()
            foodPic.ImageSource = bitmapImage

            ' UOM data setup
            ' Instantiate local datatable for UOM data
            Dim dt As New DataTable("UOMlist")
            ' The columns ID, DescFactor, Desc and Factor form the table shape that the selector's
            ' UpdateUOM receives for both foods and meals.
            dt.Columns.Add("ID", Type.GetType("System.Int64"))
            dt.Columns.Add("DescFactor", Type.GetType("System.String"))
            dt.Columns.Add("Desc", Type.GetType("System.String"))
            dt.Columns.Add("Factor", Type.GetType("System.Double"))
            ' Retrieve UOM data from database
            sql = "SELECT UOM.UOM_ID, UOM.[Desc], UOM.Factor, J_Food_UOM.[_Food_ID]
        FROM UOM
        INNER JOIN
        J_Food_UOM ON UOM.UOM_ID = J_Food_UOM.[_UOM_ID]
        WHERE [_Food_ID] = @param1"

            ' Set cmd to the sql statement
            Dim cmd As New SQLiteCommand(sql, conFoods)
            ' The Food_ID is passed as a parameter, so row data never enters the query text.
            cmd.Parameters.AddWithValue("@param1", dvr("Food_ID"))
            ' Populate data reader
            Dim reader As SQLiteDataReader
            reader = cmd.ExecuteReader()
            ' process data from database
            While reader.Read()
                ' instantiate a new row
                Dim rwData As DataRow = dt.NewRow
                rwData!ID = reader.GetInt64(0)
                If reader.GetInt64(0) < 2 ^ 16 Then
                    change2row = reader.GetInt64(0)
                End If
                ' The label shows the factor as grams: a unit "cup" with factor 2.4 reads "cup
                ' (240g)", and 0.125 reads "slice (12.5g)". The stored Factor is rounded to three
                ' decimals.
                rwData!DescFactor = reader.GetString(1) & " (" & Math.Round(reader.GetDouble(2) * 100, 1).ToString & "g)"
                rwData!Desc = reader.GetString(1)
                rwData!Factor = Math.Round(reader.GetDouble(2), 3)

                dt.Rows.Add(rwData)
                ' Accepting each row leaves no pending Added rows; this table is only a display
                ' list and is never written back.
                dt.AcceptChanges()
            End While
            ' Closing the reader releases it before other commands use conFoods.
            reader.Close()

            ' Calorie data
            Dim dblKcals As Double
            ' A null Kcals leaves dblKcals at 0.
            If Not IsDBNull(dvr!Kcals) Then
                dblKcals = dvr!Kcals
            End If
            ' Update the selector (move to percentage if possible)
            ctlSelectorFoods.UpdateUOM(dt, dblKcals, change2row)
            ' When the food has a stored default portion, it replaces the portion text after the
            ' selector has been updated. With no stored portion, the text stays as UpdateUOM left
            ' it.
            If Not IsDBNull(dvr!portion) Then
                ctlSelectorFoods.txtPortion.Text = dvr!Portion
            End If

            ' Update the macronutrient graph
            Dim dblCarbs, dblProtein, dblFat, dblAlcohol As Double
            ' IIf evaluates both branches. That is harmless here, because reading a null column
            ' yields DBNull rather than throwing. Null nutrients count as 0 on the graph.
            dblCarbs = IIf(IsDBNull(dvr!Carbs), 0, dvr!Carbs)
            dblProtein = IIf(IsDBNull(dvr!Protein), 0, dvr!Protein)
            dblFat = IIf(IsDBNull(dvr!Fat), 0, dvr!Fat)
            dblAlcohol = IIf(IsDBNull(dvr!Alcohol), 0, dvr!Alcohol)
            ctlMNRfoods.UpdateGraph(dblCarbs, dblProtein, dblFat, dblAlcohol, dblRatioCarbs, dblRatioProtein, dblRatioFat, dblRatioAlcohol)

            ' Update form
            txtFoodDesc.Text = dvr!DescBrand
            ' The local unit table is disposed once it has been passed to the selector.
            dt.Dispose()
        End If
    End Sub

    Private Sub listMeals_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles listMeals.SelectionChanged
        Update_listMeals()
    End Sub

    ''' <summary>
    ''' Meals have no unit rows in the database, so the unit list is built from the meal's own
    ''' TotalWeight, Servings and WeightUnknown columns. Otherwise this mirrors Update_listFoods,
    ''' but with fallback pictures from the recipe dataset's Sources.
    ''' </summary>
    Private Sub Update_listMeals()
        ' DEV NOTE: Procedure for updating listMeals controls for each entry.
        ' called when:
        '   * a new entry is selected
        If listMeals.SelectedIndex <> -1 Then
            Dim dvr As DataRowView = listMeals.SelectedItem
            ' Retrieve picture from database (if exists) and set image source
            Dim imageBytes() As Byte
            If Not IsDBNull(dvr!Picture) Then
                imageBytes = dvr!Picture
            Else
                ' As for foods, a meal without a picture takes the SourcePic of the first Sources
                ' row that matches its Source.
                dvMealsSources.RowFilter = "Source ='" & dvr!Source & "'"
                imageBytes = dvMealsSources(0)!SourcePic
            End If
            Dim bitmapImage As New System.Windows.Media.Imaging.BitmapImage()
            bitmapImage.BeginInit()
            bitmapImage.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
            Dim imageStream As New IO.MemoryStream(imageBytes)
            bitmapImage.StreamSource = imageStream
            bitmapImage.EndInit()
            mealPic.ImageSource = bitmapImage

            ' UOM data setup
            ' Instantiate local datatable for UOM data
            Dim drRecipeRow As DataRow
            Dim dblWeight, dblServings As Double
            Dim boolUnknownWeight As Boolean
            Dim dt As New DataTable("UOMList")
            dt.Columns.Add("ID", Type.GetType("System.Int64"))
            dt.Columns.Add("DescFactor", Type.GetType("System.String"))
            dt.Columns.Add("Desc", Type.GetType("System.String"))
            dt.Columns.Add("Factor", Type.GetType("System.Double"))
            ' Null or zero servings count as one, which keeps the per-serving division below from
            ' dividing by zero.
            If IsDBNull(dvr!Servings) Then
                dblServings = 1
            Else
                dblServings = dvr!Servings
                If dblServings = 0 Then dblServings = 1
            End If
            ' A null TotalWeight becomes 0, which gives a 0 g serving unless the weight is marked
            ' unknown.
            If IsDBNull(dvr!TotalWeight) Then
                dblWeight = 0
            Else
                dblWeight = dvr!TotalWeight
            End If
            If IsDBNull(dvr!WeightUnknown) Then
                boolUnknownWeight = False
            Else
                boolUnknownWeight = dvr!WeightUnknown
            End If
            ' With the weight unknown, grams cannot be derived, so the list offers a single
            ' serving unit with factor 1, e.g. "serving (1 of 4)".
            If boolUnknownWeight Then
                drRecipeRow = dt.NewRow
                drRecipeRow!ID = 0
                drRecipeRow!DescFactor = "serving (1 of " & dblServings & ")"
                drRecipeRow!Desc = "serving"
                drRecipeRow!Factor = 1
                dt.Rows.Add(drRecipeRow)
                dt.AcceptChanges()
            Else
                ' Example: TotalWeight 900 and Servings 4 give 225 g per serving, so the serving
                ' row reads "serving (1 of 4) (225g)" with factor 2.25. The gram row has factor
                ' 0.01, on the same grams/100 scale as food units.
                Dim dblWeightPerServing As Double = Math.Round(dblWeight / dblServings, 1)
                drRecipeRow = dt.NewRow
                drRecipeRow!ID = 0
                drRecipeRow!DescFactor = "gram (1g)"
                drRecipeRow!Desc = "gram"
                drRecipeRow!Factor = 0.01
                dt.Rows.Add(drRecipeRow)

                drRecipeRow = dt.NewRow
                drRecipeRow!ID = 1
                drRecipeRow!DescFactor = "serving (1 of " & dblServings & ") (" & dblWeightPerServing & "g)"
                drRecipeRow!Desc = "serving"
                drRecipeRow!Factor = Math.Round(dblWeightPerServing / 100, 3)
                dt.Rows.Add(drRecipeRow)
                dt.AcceptChanges()
            End If

            ' Calorie data
            Dim dblKcals As Double
            If Not IsDBNull(dvr!Kcals) Then
                dblKcals = dvr!Kcals
            End If
            ' Update the selector (move to percentage if possible)
            ctlSelectorMeals.UpdateUOM(dt, dblKcals, 0)

            ' Update the macronutrient graph
            Dim dblCarbs, dblProtein, dblFat, dblAlcohol As Double
            dblCarbs = IIf(IsDBNull(dvr!Carbs), 0, dvr!Carbs)
            dblProtein = IIf(IsDBNull(dvr!Protein), 0, dvr!Protein)
            dblFat = IIf(IsDBNull(dvr!Fat), 0, dvr!Fat)
            dblAlcohol = IIf(IsDBNull(dvr!Alcohol), 0, dvr!Alcohol)
            ctlMNRmeals.UpdateGraph(dblCarbs, dblProtein, dblFat, dblAlcohol, dblRatioCarbs, dblRatioProtein, dblRatioFat, dblRatioAlcohol)

            ' Update form
            txtMealDesc.Text = dvr!DescBrand
            dt.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Closing here still runs Window_Closing, which fills the properties only if a selector has
    ''' flagged a selection.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Stretches the first GridView column over the space the other columns leave. It walks the
    ''' list's visual tree from Decorator to ScrollViewer to ItemsPresenter and does nothing if any
    ''' level is Nothing. Example: a presenter 600 wide, with other columns of 120 and 80, sets
    ''' column 0 to 600 - 200 - 8 = 392. Adding each Double width to the Integer offset rounds it to
    ''' a whole number.
    ''' </summary>
    Private Sub AdjustListWidth(list)
        Dim gridView As New GridView
        gridView = list.View
        Dim dec As New Decorator
        dec = VisualTreeHelper.GetChild(list, 0)

        If dec IsNot Nothing Then
            Dim scroller As New ScrollViewer
            scroller = dec.Child
            If scroller IsNot Nothing Then
                Dim ip As New ItemsPresenter
                ip = scroller.Content
                If ip IsNot Nothing Then
                    Dim offset As Integer
                    ' Starts at index 1, so the first column's own width is not counted.
                    For iCtr As Integer = 1 To gridView.Columns.Count - 1
                        offset = offset + gridView.Columns(iCtr).ActualWidth
                    Next
                    gridView.Columns(0).Width = ip.ActualWidth - offset - 8
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens AddEditFoodItem with the selected food's values and a private unit dataset. That
    ''' dataset's adapter has insert and delete commands only. On SaveFlag, the dialog's values are
    ''' written back into the shared row and the unit changes are pushed through the adapter. With
    ''' UOMChanged and no save, only the display is refreshed.
    ''' </summary>
    Private Sub cmdEditFood_Click(sender As Object, e As RoutedEventArgs) Handles cmdEditFood.Click
        ' Launch new dialog to edit the selected item
        If listFoods.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", MsgBoxStyle.Exclamation, "Edit Food Item")
        Else
            Dim wAddEditFoodItem As New AddEditFoodItem
            wAddEditFoodItem.ratioCarbs = dblRatioCarbs
            wAddEditFoodItem.ratioProtein = dblRatioProtein
            wAddEditFoodItem.ratioFat = dblRatioFat
            wAddEditFoodItem.ratioAlcohol = dblRatioAlcohol
            Dim dvr As DataRowView = listFoods.SelectedItem
            ' Set editing values for form
            If Not IsDBNull(dvr!Desc) Then wAddEditFoodItem.FoodDesc = dvr!Desc
            If Not IsDBNull(dvr!Brand) Then wAddEditFoodItem.Brand = dvr!Brand
            If Not IsDBNull(dvr!Portion) Then wAddEditFoodItem.DefaultPortion = dvr!Portion
            If Not IsDBNull(dvr!Source) Then wAddEditFoodItem.Source = dvr!Source
            If Not IsDBNull(dvr!Kcals) Then wAddEditFoodItem.Cals = dvr!Kcals
            If Not IsDBNull(dvr!Protein) Then wAddEditFoodItem.Protein = dvr!Protein
            If Not IsDBNull(dvr!Carbs) Then wAddEditFoodItem.Carbs = dvr!Carbs
            If Not IsDBNull(dvr!Fat) Then wAddEditFoodItem.Fat = dvr!Fat
            If Not IsDBNull(dvr!Alcohol) Then wAddEditFoodItem.Alcohol = dvr!Alcohol
            If Not IsDBNull(dvr!Picture) Then wAddEditFoodItem.PhotoInDB = dvr!Picture


            ' Set up editing datasets for dialog
            ' Create dataset to handle UOMs, pass name to dialog which then passes it back
            ' in the event it is no longer needed
            ' Set up an UOM adapter to handle changes to the UOM list
            Dim dsUOMs As New DataSet
            ' The query includes J_Food_UOM_ID, which the delete command below needs to find the
            ' link row.
            Dim cmd As New SQLiteCommand("SELECT J_Food_UOM.J_Food_UOM_ID,
            J_Food_UOM._Food_ID,
            J_Food_UOM._UOM_ID,
            UOM.[Desc],
            UOM.Factor,
            UOM.Source
            FROM UOM
            INNER JOIN
            J_Food_UOM ON UOM.UOM_ID = J_Food_UOM._UOM_ID
            WHERE [_Food_ID] = @param1 ORDER BY [Desc] ASC, Factor ASC", conFoods)
            cmd.Parameters.AddWithValue("@param1", dvr!Food_ID)
            Dim adapter As New SQLiteDataAdapter(cmd)
            adapter.Fill(dsUOMs, "UOM")

            ' Set up Insert Command
            cmd = New SQLiteCommand("INSERT INTO J_Food_UOM ([_Food_ID], [_UOM_ID]) VALUES (@param1, @param2)", conFoods)
            ' Each parameter is bound to a source column, so the adapter fills it from each Added
            ' row during Update.
            cmd.Parameters.Add("@param1", DbType.Int64, 0, "_Food_ID")
            cmd.Parameters.Add("@param2", DbType.Int64, 0, "_UOM_ID")
            adapter.InsertCommand = cmd

            ' Set up Delete Command
            cmd = New SQLiteCommand("DELETE FROM J_Food_UOM WHERE J_Food_UOM_ID = @param1", conFoods)
            ' A deleted DataRow keeps only its Original version, so the id is read from there.
            cmd.Parameters.Add("@param1", DbType.Int64, 0, "J_Food_UOM_ID").SourceVersion = DataRowVersion.Original
            adapter.DeleteCommand = cmd

            ' Set dialog parameters
            wAddEditFoodItem.Title = "Edit Food Item"
            ' The dialog edits this dataset directly, and adapter.Update later applies those
            ' edits.
            wAddEditFoodItem.dsFoods = dsUOMs
            wAddEditFoodItem.Food_ID = dvr.Item("Food_ID")
            wAddEditFoodItem.FoodSources = dvFoodSources

            ' Open modal dialog to edit item
            wAddEditFoodItem.Owner = Me
            wAddEditFoodItem.WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner

            ' Set screen resolution adjustments
            Dim fac As New LayoutSize
            fac.Update(wAddEditFoodItem)

            ' Display window
            wAddEditFoodItem.ShowDialog()

            If wAddEditFoodItem.SaveFlag = True Then
                ' Save changes to database
                ' Update the local dataset
                dvr.BeginEdit()
                ' Between BeginEdit and EndEdit, each field is set from the dialog, and a property
                ' that is Nothing becomes DBNull in the row.
                If IsNothing(wAddEditFoodItem.FoodDesc) Then
                    dvr!Desc = DBNull.Value
                Else
                    dvr!Desc = wAddEditFoodItem.FoodDesc
                End If
                If IsNothing(wAddEditFoodItem.Brand) Then
                    dvr!Brand = DBNull.Value
                Else
                    dvr!Brand = wAddEditFoodItem.Brand
                End If
                If IsNothing(wAddEditFoodItem.DefaultPortion) Then
                    dvr!Portion = DBNull.Value
                Else
                    dvr!Portion = wAddEditFoodItem.DefaultPortion
                End If

                If IsNothing(wAddEditFoodItem.Cals) Then
                    dvr!Kcals = DBNull.Value
                Else
                    dvr!Kcals = wAddEditFoodItem.Cals
                End If
                If IsNothing(wAddEditFoodItem.Protein) Then
                    dvr!Protein = DBNull.Value
                Else
                    dvr!Protein = wAddEditFoodItem.Protein
                End If
                If IsNothing(wAddEditFoodItem.Carbs) Then
                    dvr!Carbs = DBNull.Value
                Else
                    dvr!Carbs = wAddEditFoodItem.Carbs
                End If
                If IsNothing(wAddEditFoodItem.Fat) Then
                    dvr!Fat = DBNull.Value
                Else
                    dvr!Fat = wAddEditFoodItem.Fat
                End If
                If IsNothing(wAddEditFoodItem.Alcohol) Then
                    dvr!Alcohol = DBNull.Value
                Else
                    dvr!Alcohol = wAddEditFoodItem.Alcohol
                End If
                If IsNothing(wAddEditFoodItem.PhotoInDB) Then
                    dvr!Picture = DBNull.Value
                Else
                    dvr!Picture = wAddEditFoodItem.PhotoInDB
                End If
                ' EndEdit commits all the changes to the shared Food row at once. adapter.Update
                ' then inserts and deletes the J_Food_UOM links, and the row is scrolled into view
                ' and redrawn.
                dvr.EndEdit()

                ' Update the UOM database
                adapter.Update(dsUOMs, "UOM")

                ' Scroll to selected item
                listFoods.ScrollIntoView(listFoods.SelectedItem)

                ' Update the screen
                Update_listFoods()

            ElseIf wAddEditFoodItem.UOMChanged = True Then
                ' refresh UOM data if need be
                Update_listFoods()
            End If

            ' Dispose of datatable - not needed again
            dsUOMs.Dispose()
            adapter.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Prepares an empty CUSTOM food with one gram unit and shows the dialog. On save, it adds the
    ''' new row to the shared Food table, links the chosen units to the new id, and re-runs the
    ''' search so the new item is selected.
    ''' </summary>
    Private Sub cmdAddFood_Click(sender As Object, e As RoutedEventArgs) Handles cmdAddFood.Click
        ' Launch new dialog to add a new food item
        Dim wAddEditFoodItem As New AddEditFoodItem
        wAddEditFoodItem.Title = "Add Food Item"
        wAddEditFoodItem.Source = "CUSTOM"
        wAddEditFoodItem.ratioCarbs = dblRatioCarbs
        wAddEditFoodItem.ratioProtein = dblRatioProtein
        wAddEditFoodItem.ratioFat = dblRatioFat
        wAddEditFoodItem.ratioAlcohol = dblRatioAlcohol

        ' Set up dialog to pass back the required data for an update
        Dim dsUOMs As New DataSet
        ' The table has no J_Food_UOM_ID column, because its rows are only ever inserted. _Food_ID
        ' stays empty until the food row exists.
        Dim dtUOMs As New DataTable("UOM")
        dtUOMs.Columns.Add("_Food_ID", Type.GetType("System.Int64"))
        dtUOMs.Columns.Add("_UOM_ID", Type.GetType("System.Int64"))
        dtUOMs.Columns.Add("Desc", Type.GetType("System.String"))
        dtUOMs.Columns.Add("Factor", Type.GetType("System.Double"))
        dtUOMs.Columns.Add("Source", Type.GetType("System.String"))
        Dim drUOMRow As DataRow
        drUOMRow = dtUOMs.NewRow
        ' Every new food starts with the gram unit: _UOM_ID 1, factor 0.01, on the grams/100 scale
        ' used elsewhere.
        drUOMRow.Item(1) = 1
        drUOMRow.Item(2) = "gram"
        drUOMRow.Item(3) = 0.01
        drUOMRow.Item(4) = "CUSTOM"
        dtUOMs.Rows.Add(drUOMRow)
        dsUOMs.Tables.Add(dtUOMs)

        ' Set up Insert Command
        Dim cmd As New SQLiteCommand("INSERT INTO J_Food_UOM ([_Food_ID], [_UOM_ID]) VALUES (@param1, @param2)", conFoods)
        cmd.Parameters.Add("@param1", DbType.Int64, 0, "_Food_ID")
        cmd.Parameters.Add("@param2", DbType.Int64, 0, "_UOM_ID")
        ' No select command is needed; the adapter is used only to insert the Added rows of
        ' dsUOMs.
        Dim adapter As New SQLiteDataAdapter
        adapter.InsertCommand = cmd

        ' Set dialog parameters
        wAddEditFoodItem.dsFoods = dsUOMs
        wAddEditFoodItem.FoodSources = dvFoodSources

        ' Open modal dialog to add item
        wAddEditFoodItem.Owner = Me
        wAddEditFoodItem.WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner

        ' Set screen resolution adjustments
        Dim fac As New LayoutSize
        fac.Update(wAddEditFoodItem)

        ' Display window
        wAddEditFoodItem.ShowDialog()

        If wAddEditFoodItem.SaveFlag = True Then
            ' Save changes to database
            ' Update the local dataset
            Dim drFoodRow As DataRow
            ' NewRow takes the Food table's column defaults, and only the values the dialog
            ' supplied are set over them.
            drFoodRow = dsFoods.Tables("Food").NewRow
            ' Save new item to database
            If Not IsNothing(wAddEditFoodItem.FoodDesc) Then drFoodRow!Desc = wAddEditFoodItem.FoodDesc
            If Not IsNothing(wAddEditFoodItem.Brand) Then drFoodRow!Brand = wAddEditFoodItem.Brand
            If Not IsNothing(wAddEditFoodItem.DefaultPortion) Then drFoodRow!Portion = wAddEditFoodItem.DefaultPortion
            If Not IsNothing(wAddEditFoodItem.Cals) Then drFoodRow!Kcals = wAddEditFoodItem.Cals
            If Not IsNothing(wAddEditFoodItem.Protein) Then drFoodRow!Protein = wAddEditFoodItem.Protein
            If Not IsNothing(wAddEditFoodItem.Carbs) Then drFoodRow!Carbs = wAddEditFoodItem.Carbs
            If Not IsNothing(wAddEditFoodItem.Fat) Then drFoodRow!Fat = wAddEditFoodItem.Fat
            If Not IsNothing(wAddEditFoodItem.Alcohol) Then drFoodRow!Alcohol = wAddEditFoodItem.Alcohol
            If Not IsNothing(wAddEditFoodItem.PhotoInDB) Then drFoodRow!Picture = wAddEditFoodItem.PhotoInDB
            If Not IsNothing(wAddEditFoodItem.Source) Then drFoodRow!Source = wAddEditFoodItem.Source
            dsFoods.Tables("Food").Rows.Add(drFoodRow)
            ' Push the change down to the UOMs in the dataset and update the table
            For iRowCtr = 0 To dsUOMs.Tables("UOM").Rows.Count - 1
                ' The Food_ID comes from Data_Foods.Added2Food_Row, which this loop reads only
                ' after Rows.Add. Every unit row gets that id before the insert.
                dsUOMs.Tables("UOM").Rows(iRowCtr).Item("_Food_ID") = Data_Foods.Added2Food_Row!Food_ID
            Next
            adapter.Update(dsUOMs, "UOM")

            ' Set up the search field to anticipate the new food item
            Dim strFoodText As String = IIf(IsNothing(wAddEditFoodItem.FoodDesc), "", wAddEditFoodItem.FoodDesc) & IIf(IIf(IsNothing(wAddEditFoodItem.Brand), "", wAddEditFoodItem.Brand) = "", "", " (" & wAddEditFoodItem.Brand & ")")
            txtSearch.Text = strFoodText
            checkCustom.IsChecked = False
            ExecuteSearch()
            ' Setting SelectedValue works because SelectedValuePath is Food_ID. The selection
            ' raises SelectionChanged, which fills the detail area.
            listFoods.SelectedValue = Data_Foods.Added2Food_Row!Food_ID
            listFoods.ScrollIntoView(listFoods.SelectedItem)
            listFoods.Focus()
        End If

        ' Dispose of datatables - not needed again
        dtUOMs.Dispose()
        dsUOMs.Dispose()
        adapter.Dispose()
    End Sub

    Private Sub cmdDeleteFood_Click(sender As Object, e As RoutedEventArgs) Handles cmdDeleteFood.Click
        Delete_Food()
    End Sub

    ''' <summary>
    ''' Delete in the list does the same as the Delete button.
    ''' </summary>
    Private Sub listFoods_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles listFoods.KeyDown
        ' Check if Delete Key is being entered
        If e.Key = Key.Delete Then
            Delete_Food()
        End If
    End Sub

    ''' <summary>
    ''' Only foods whose Source is CUSTOM can be removed, and only after the user clicks OK. The row
    ''' is marked deleted in the shared dataset, and the search re-runs, which clears the selection
    ''' and the details.
    ''' </summary>
    Private Sub Delete_Food()
        ' Deletes selected food item
        If listFoods.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", MsgBoxStyle.Exclamation, "Delete Food Item")
        Else
            Dim dvr As DataRowView = listFoods.SelectedItem
            If dvr!Source = "CUSTOM" Then
                If MsgBox("Are you sure you want to delete this item?", MsgBoxStyle.Question + MsgBoxStyle.OkCancel, "Delete Food Item") = MsgBoxResult.Ok Then
                    dvr.Delete()
                    ExecuteSearch()
                End If
            Else
                MsgBox("A non-custom Food Item cannot be deleted.", MsgBoxStyle.Exclamation, "Delete Food Item")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens MealsRecipes on the selected meal, with its MealEntries loaded through an adapter
    ''' whose commands come from a command builder. On save, the meal row is updated, with Nothing
    ''' mapped to DBNull, and the entries are written back.
    ''' </summary>
    Private Sub cmdEditMeals_Click(sender As Object, e As RoutedEventArgs) Handles cmdEditMeals.Click
        ' Launch new dialog to edit the selected item
        If listMeals.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", MsgBoxStyle.Exclamation, "Edit Meal or Recipe")
        Else
            Dim wMealsRecipes As New MealsRecipes
            wMealsRecipes.Title = "Edit Meal or Recipe"
            wMealsRecipes.ratioCarbs = dblRatioCarbs
            wMealsRecipes.ratioProtein = dblRatioProtein
            wMealsRecipes.ratioFat = dblRatioFat
            wMealsRecipes.ratioAlcohol = dblRatioAlcohol
            Dim dvr As DataRowView = listMeals.SelectedItem
            ' Set editing values for form
            wMealsRecipes.Meal_ID = dvr!Meal_ID

            If Not IsDBNull(dvr!Desc) Then wMealsRecipes.Desc = dvr!Desc
            If Not IsDBNull(dvr!fkCategory_ID) Then wMealsRecipes.Category = dvr!fkCategory_ID
            If Not IsDBNull(dvr!Directions) Then wMealsRecipes.Directions = dvr!Directions
            If Not IsDBNull(dvr!TotalWeight) Then wMealsRecipes.PreparedWeight = dvr!TotalWeight
            If Not IsDBNull(dvr!Servings) Then wMealsRecipes.Servings = dvr!Servings
            If Not IsDBNull(dvr!Source) Then wMealsRecipes.Source = dvr!Source
            If Not IsDBNull(dvr!WeightUnknown) Then wMealsRecipes.Unknown = dvr!WeightUnknown
            If Not IsDBNull(dvr!UseTotalGrams) Then wMealsRecipes.UseTotalGrams = dvr!UseTotalGrams
            If Not IsDBNull(dvr!Picture) Then wMealsRecipes.PhotoInDB = dvr!Picture

            ' DEV NOTE: Do not put [Picture] in the query as files are potentially VERY large for this table
            Dim dsMealEntries As New DataSet

            Dim cmd As New SQLiteCommand("SELECT * FROM MealEntries
            WHERE [_Meal_ID] = @param1", conRecipes)
            ' The Meal_ID is passed as a parameter, so only that meal's entries are loaded.
            cmd.Parameters.AddWithValue("@param1", dvr("Meal_ID"))

            Dim adapter As New SQLiteDataAdapter(cmd)
            adapter.Fill(dsMealEntries, "MealEntries")
            ' The builder derives its commands from the SELECT's schema. Bracket quoting is set so
            ' that column names that are SQL keywords are quoted.
            Dim cmdbMeals As New SQLiteCommandBuilder(adapter)
            cmdbMeals.QuotePrefix = "["
            cmdbMeals.QuoteSuffix = "]"

            ' Expression columns compute per-entry totals live. FoodKcals 150 with UOMFactor 2.5
            ' and FoodPortion 2 gives TotalCals 750, and TotalGrams is 2 * 2.5 * 100 = 500. A null
            ' operand makes the total null.
            dsMealEntries.Tables("MealEntries").Columns.Add("TotalCals", Type.GetType("System.Double"), "FoodKcals*UOMFactor*FoodPortion")
            dsMealEntries.Tables("MealEntries").Columns.Add("TotalProtein", Type.GetType("System.Double"), "FoodProtein*UOMFactor*FoodPortion")
            dsMealEntries.Tables("MealEntries").Columns.Add("TotalCarbs", Type.GetType("System.Double"), "FoodCarbs*UOMFactor*FoodPortion")
            dsMealEntries.Tables("MealEntries").Columns.Add("TotalFat", Type.GetType("System.Double"), "FoodFat*UOMFactor*FoodPortion")
            dsMealEntries.Tables("MealEntries").Columns.Add("TotalAlcohol", Type.GetType("System.Double"), "FoodAlcohol*UOMFactor*FoodPortion")
            dsMealEntries.Tables("MealEntries").Columns.Add("TotalGrams", Type.GetType("System.Double"), "FoodPortion*UOMFactor*100")

            ' Set dialog parameters
            wMealsRecipes.dsRecipes = dsMealEntries
            ' A fresh view of Categories, sorted by name, is built for each dialog.
            wMealsRecipes.CategoryView = New DataView(dsRecipes.Tables("Categories"), "", "Category ASC", DataViewRowState.CurrentRows)
            ' The dialog gets the same dvMealsSources view that Update_listMeals filters.
            wMealsRecipes.MealsSources = dvMealsSources

            ' Open modal dialog to edit item
            wMealsRecipes.Owner = Me
            wMealsRecipes.WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner

            ' Set screen resolution adjustments
            Dim fac As New LayoutSize
            fac.Update(wMealsRecipes)

            ' Display window
            wMealsRecipes.ShowDialog()

            If wMealsRecipes.SaveFlag = True Then
                ' Save changes to database
                ' Update the local dataset
                dvr.BeginEdit()
                If IsNothing(wMealsRecipes.Desc) Then
                    dvr!Desc = DBNull.Value
                Else
                    dvr!Desc = wMealsRecipes.Desc
                End If
                If IsNothing(wMealsRecipes.Category) Then
                    dvr!fkCategory_ID = DBNull.Value
                Else
                    dvr!fkCategory_ID = wMealsRecipes.Category
                End If
                If IsNothing(wMealsRecipes.Directions) Then
                    dvr!Directions = DBNull.Value
                Else
                    dvr!Directions = wMealsRecipes.Directions
                End If
                If IsNothing(wMealsRecipes.PreparedWeight) Then
                    dvr!TotalWeight = DBNull.Value
                Else
                    dvr!TotalWeight = wMealsRecipes.PreparedWeight
                End If
                If IsNothing(wMealsRecipes.Servings) Then
                    dvr!Servings = DBNull.Value
                Else
                    dvr!Servings = wMealsRecipes.Servings
                End If
                If IsNothing(wMealsRecipes.Unknown) Then
                    dvr!WeightUnknown = DBNull.Value
                Else
                    dvr!WeightUnknown = wMealsRecipes.Unknown
                End If
                If IsNothing(wMealsRecipes.UseTotalGrams) Then
                    dvr!UseTotalGrams = DBNull.Value
                Else
                    dvr!UseTotalGrams = wMealsRecipes.UseTotalGrams
                End If
                If IsNothing(wMealsRecipes.PhotoInDB) Then
                    dvr!Picture = DBNull.Value
                Else
                    dvr!Picture = wMealsRecipes.PhotoInDB
                End If

                If IsNothing(wMealsRecipes.Cals) Then
                    dvr!Kcals = DBNull.Value
                Else
                    dvr!Kcals = wMealsRecipes.Cals
                End If
                If IsNothing(wMealsRecipes.Protein) Then
                    dvr!Protein = DBNull.Value
                Else
                    dvr!Protein = wMealsRecipes.Protein
                End If
                If IsNothing(wMealsRecipes.Carbs) Then
                    dvr!Carbs = DBNull.Value
                Else
                    dvr!Carbs = wMealsRecipes.Carbs
                End If
                If IsNothing(wMealsRecipes.Fat) Then
                    dvr!Fat = DBNull.Value
                Else
                    dvr!Fat = wMealsRecipes.Fat
                End If
                If IsNothing(wMealsRecipes.Alcohol) Then
                    dvr!Alcohol = DBNull.Value
                Else
                    dvr!Alcohol = wMealsRecipes.Alcohol
                End If
                dvr!Source = wMealsRecipes.Source
                ' EndEdit commits the meal row. Its nutrient totals come from the dialog's Cals,
                ' Protein and other values and are not recomputed here. The entries are saved
                ' next, and the meal is shown again.
                dvr.EndEdit()

                ' Update the MealEntries table with any changes made
                adapter.Update(dsMealEntries, "MealEntries")

                ' Scroll to selected item
                listMeals.ScrollIntoView(listMeals.SelectedItem)

                ' Update the screen
                Update_listMeals()
            End If

            ' Dispose of command builder
            cmdbMeals.Dispose()
            ' Dispose of mealentries adapter
            adapter.Dispose()
            ' Dispose of dataset
            dsMealEntries.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Works like cmdAddFood_Click, but for meals. Entries are collected in a dataset whose adapter
    ''' has builder-made commands. After the new Meals row is added, each entry receives its Meal_ID
    ''' and is then inserted.
    ''' </summary>
    Private Sub cmdAddMeals_Click(sender As Object, e As RoutedEventArgs) Handles cmdAddMeals.Click
        ' Launch new dialog to add a new meal or recipe
        Dim wMealsRecipes As New MealsRecipes
        wMealsRecipes.Title = "Add Meal or Recipe"
        wMealsRecipes.Source = "CUSTOM"
        wMealsRecipes.ratioCarbs = dblRatioCarbs
        wMealsRecipes.ratioProtein = dblRatioProtein
        wMealsRecipes.ratioFat = dblRatioFat
        wMealsRecipes.ratioAlcohol = dblRatioAlcohol

        ' Set up dataset for mealentries to pass to form
        Dim dsMealEntries As New DataSet
        ' Filtering on _Meal_ID IS NULL gives the dialog the MealEntries schema to add rows to,
        ' and the builder needs this SELECT to generate its commands.
        Dim cmd As New SQLiteCommand("SELECT * FROM MealEntries WHERE [_Meal_ID] IS NULL ", conRecipes)
        Dim adapter As New SQLiteDataAdapter(cmd)
        adapter.Fill(dsMealEntries, "MealEntries")
        Dim cmdbMeals As New SQLiteCommandBuilder(adapter)
        cmdbMeals.QuotePrefix = "["
        cmdbMeals.QuoteSuffix = "]"

        ' Add new column to work out total cals
        dsMealEntries.Tables("MealEntries").Columns.Add("TotalCals", Type.GetType("System.Double"), "FoodKcals*UOMFactor*FoodPortion")
        dsMealEntries.Tables("MealEntries").Columns.Add("TotalProtein", Type.GetType("System.Double"), "FoodProtein*UOMFactor*FoodPortion")
        dsMealEntries.Tables("MealEntries").Columns.Add("TotalCarbs", Type.GetType("System.Double"), "FoodCarbs*UOMFactor*FoodPortion")
        dsMealEntries.Tables("MealEntries").Columns.Add("TotalFat", Type.GetType("System.Double"), "FoodFat*UOMFactor*FoodPortion")
        dsMealEntries.Tables("MealEntries").Columns.Add("TotalAlcohol", Type.GetType("System.Double"), "FoodAlcohol*UOMFactor*FoodPortion")
        ' Add new column to work out total grams
        dsMealEntries.Tables("MealEntries").Columns.Add("TotalGrams", Type.GetType("System.Double"), "FoodPortion*UOMFactor*100")

        ' Note: The "Ratio" controls are set where required to ensure that other form controls
        ' (including the Macro Nutrient Ratio Graph) display correctly

        ' Set dialog parameters
        wMealsRecipes.dsRecipes = dsMealEntries
        wMealsRecipes.CategoryView = New DataView(dsRecipes.Tables("Categories"), "", "Category ASC", DataViewRowState.CurrentRows)
        wMealsRecipes.MealsSources = dvMealsSources
        ' New meals default to one serving, with UseTotalGrams on.
        wMealsRecipes.Servings = 1
        wMealsRecipes.UseTotalGrams = True

        ' Open modal dialog to add meal
        wMealsRecipes.Owner = Me
        wMealsRecipes.WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner

        ' Set screen resolution adjustments
        Dim fac As New LayoutSize
        fac.Update(wMealsRecipes)

        ' Display window
        wMealsRecipes.ShowDialog()

        If wMealsRecipes.SaveFlag = True Then
            ' Save changes to database
            ' Update the local dataset
            Dim drMealsRecipes As DataRow
            drMealsRecipes = dsRecipes.Tables("Meals").NewRow
            ' Save new item to database
            If Not IsNothing(wMealsRecipes.Desc) Then drMealsRecipes!Desc = wMealsRecipes.Desc
            If Not IsNothing(wMealsRecipes.Category) Then drMealsRecipes!fkCategory_ID = wMealsRecipes.Category
            If Not IsNothing(wMealsRecipes.Directions) Then drMealsRecipes!Directions = wMealsRecipes.Directions
            If Not IsNothing(wMealsRecipes.PreparedWeight) Then drMealsRecipes!TotalWeight = wMealsRecipes.PreparedWeight
            If Not IsNothing(wMealsRecipes.Servings) Then drMealsRecipes!Servings = wMealsRecipes.Servings
            If Not IsNothing(wMealsRecipes.Source) Then drMealsRecipes!Source = wMealsRecipes.Source
            If Not IsNothing(wMealsRecipes.Unknown) Then drMealsRecipes!WeightUnknown = wMealsRecipes.Unknown
            If Not IsNothing(wMealsRecipes.UseTotalGrams) Then drMealsRecipes!UseTotalGrams = wMealsRecipes.UseTotalGrams
            If Not IsNothing(wMealsRecipes.PhotoInDB) Then drMealsRecipes!Picture = wMealsRecipes.PhotoInDB

            If Not IsNothing(wMealsRecipes.Cals) Then drMealsRecipes!Kcals = wMealsRecipes.Cals
            If Not IsNothing(wMealsRecipes.Protein) Then drMealsRecipes!Protein = wMealsRecipes.Protein
            If Not IsNothing(wMealsRecipes.Carbs) Then drMealsRecipes!Carbs = wMealsRecipes.Carbs
            If Not IsNothing(wMealsRecipes.Fat) Then drMealsRecipes!Fat = wMealsRecipes.Fat
            If Not IsNothing(wMealsRecipes.Alcohol) Then drMealsRecipes!Alcohol = wMealsRecipes.Alcohol

            dsRecipes.Tables("Meals").Rows.Add(drMealsRecipes)
            ' Push the change down to the MealEntries in the dataset and update the table
            For iRowCtr = 0 To dsMealEntries.Tables("MealEntries").Rows.Count - 1
                ' As with foods, the new id comes from Data_Recipes.Added2Meals_Row, read after
                ' Rows.Add, and every entry gets it before the insert.
                dsMealEntries.Tables("MealEntries").Rows(iRowCtr).Item("_Meal_ID") = Data_Recipes.Added2Meals_Row!Meal_ID
            Next
            adapter.Update(dsMealEntries, "MealEntries")

            ' Set up the search field to anticipate the new meal
            Dim strFoodText As String = ""
            If Not IsNothing(wMealsRecipes.Desc) Then strFoodText &= wMealsRecipes.Desc
            ' The category selected in the dialog is added in brackets, e.g. "Chili (Dinner)"; the
            ' meals filter then searches DescBrand for each word.
            If wMealsRecipes.boxCategory.SelectedIndex > -1 Then strFoodText += " (" & wMealsRecipes.boxCategory.SelectedItem("Category") & ")"
            txtSearch.Text = strFoodText
            checkCustom.IsChecked = False
            ExecuteSearch()
            ' SelectedValuePath is Meal_ID, so the new meal can be selected by its id.
            listMeals.SelectedValue = Data_Recipes.Added2Meals_Row!Meal_ID
            listMeals.ScrollIntoView(listMeals.SelectedItem)
            listMeals.Focus()
        End If

        ' Dispose of command builder
        cmdbMeals.Dispose()
        ' Dispose of mealentries adapter
        adapter.Dispose()
        ' Dispose of dataset
        dsMealEntries.Dispose()
    End Sub

    Private Sub cmdDeleteMeals_Click(sender As Object, e As RoutedEventArgs) Handles cmdDeleteMeals.Click
        ' Deletes selected meal item
        Delete_Meals()
    End Sub

    Private Sub listMeals_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles listMeals.KeyDown
        ' Check if Delete Key is being entered
        If e.Key = Key.Delete Then
            Delete_Meals()
        End If
    End Sub

    ''' <summary>
    ''' Unlike Delete_Food, there is no Source check: any selected meal can be deleted after the
    ''' user clicks OK.
    ''' </summary>
    Private Sub Delete_Meals()
        ' Deletes selected item from meal lists
        If listMeals.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", MsgBoxStyle.Exclamation, "Delete Meal or Recipe")
        Else
            If MsgBox("Are you sure you want to delete this item?", MsgBoxStyle.Question + MsgBoxStyle.OkCancel, "Delete Meal or Recipe") = MsgBoxResult.Ok Then
                Dim drv As DataRowView = listMeals.SelectedItem
                drv.Delete()
                ExecuteSearch()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The report window is shown modeless, and only if LoadReport returns True for the meal's id.
    ''' </summary>
    Private Sub cmdViewMeal_Click(sender As Object, e As RoutedEventArgs) Handles cmdViewMeal.Click
        ' Load and show meals and recipes report
        If listMeals.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", MsgBoxStyle.Exclamation, "View Meal or Recipe")
        Else
            ' Load and show meals and recipes report
            Dim wRecipeReport As New RecipeReport
            Dim drv As DataRowView = listMeals.SelectedItem
            If wRecipeReport.LoadReport(drv!Meal_ID) Then
                wRecipeReport.Owner = Me
                wRecipeReport.WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner
                wRecipeReport.Show()
            End If
        End If
    End Sub

    ''' <summary>
    ''' After the first render, the window stops sizing to its content and keeps that size as its
    ''' minimum. Row1's MaxHeight is raised to infinity so the row can grow when the window is
    ''' enlarged.
    ''' </summary>
    Private Sub wFoodSearch_ContentRendered(sender As Object, e As EventArgs) Handles wFoodSearch.ContentRendered
        ' Establish screen sizes
        SizeToContent = SizeToContent.Manual
        MinWidth = ActualWidth
        MinHeight = ActualHeight
        Row1.MaxHeight = Double.PositiveInfinity
    End Sub
End Class
