' Edits one meal or recipe: its description, category, source, directions, servings, prepared
' weight and photo, plus its food entries held in the "MealEntries" table of a DataSet passed in
' through dsRecipes. Entries come from a food search dialog, a quick-add panel, or a
' double-clicked favorite. Each added or edited row raises RowChanged, which runs Update_Entries;
' that refreshes the sums and then Update_NutInfo and Update_Ratio. Favorites belong to the
' journal page found on the main window, and deleting them writes to the database through that
' page's adapter. Save and Cancel only set SaveFlag and close the window.
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

''' <summary>
''' Values move in and out through properties. The text-backed getters return Nothing for empty or
''' non-numeric input, so an unset field can be told apart from zero.
''' </summary>
Public Class MealsRecipes
    ''' <summary>
    ''' The caller's DataSet. Window_Loaded and every entry method expect a "MealEntries" table with
    ''' TotalCals, TotalGrams, TotalProtein, TotalCarbs, TotalFat and TotalAlcohol columns for
    ''' Compute.
    ''' </summary>
    Property dsRecipes() As DataSet
        Get
            Return ds
        End Get
        Set(ByVal Value As DataSet)
            ds = Value
        End Set
    End Property
    ''' <summary>
    ''' Category rows bound to boxCategory. The same view is handed to the Categories dialog, so
    ''' edits made there show up in the combo box.
    ''' </summary>
    Property CategoryView() As DataView
        Get
            Return dvCat
        End Get
        Set(ByVal Value As DataView)
            dvCat = Value
        End Set
    End Property
    ''' <summary>
    ''' Written into _Meal_ID on every entry row this window creates.
    ''' </summary>
    Property Meal_ID() As Double
        Get
            Return dblMeal_ID
        End Get
        Set(ByVal Value As Double)
            dblMeal_ID = Value
        End Set
    End Property

    ''' <summary>
    ''' True only after cmdSave_Click, false after cmdCancel_Click. Closing the window any other way
    ''' leaves whatever value was set before.
    ''' </summary>
    Property SaveFlag() As Boolean
        Get
            Return boolSaveFlag
        End Get
        Set(ByVal Value As Boolean)
            boolSaveFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty box reads back as Nothing rather than "".
    ''' </summary>
    Property Desc() As String
        Get
            If Len(txtDesc.Text) > 0 Then
                Return txtDesc.Text
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As String)
            txtDesc.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' A selected value of 0 or less, such as the 0 set by cmdDelCat_Click, reads back as Nothing,
    ''' meaning no category.
    ''' </summary>
    Property Category() As Long?
        Get
            If boxCategory.SelectedValue > 0 Then
                Return boxCategory.SelectedValue
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As Long?)
            boxCategory.SelectedValue = Value
        End Set
    End Property

    Property Directions() As String
        Get
            If Len(txtDirections.Text) > 0 Then
                Return txtDirections.Text
            Else
                Return Nothing
            End If

        End Get

        Set(ByVal Value As String)
            txtDirections.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' The box text is converted to Double. Empty or non-numeric text gives Nothing.
    ''' </summary>
    Property PreparedWeight() As Double?
        Get
            If IsNumeric(txtTotalWeight.Text) Then
                Return txtTotalWeight.Text
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As Double?)
            txtTotalWeight.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' Read as typed. Update_NutInfo treats blank, non-numeric or 0 servings as 1 when it divides.
    ''' </summary>
    Property Servings() As Double?
        Get
            If IsNumeric(txtServings.Text) Then
                Return txtServings.Text
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As Double?)
            txtServings.Text = Value
        End Set
    End Property
    Property Source() As String
        Get
            If Len(txtSource.Text) > 0 Then
                Return txtSource.Text
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As String)
            txtSource.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' When checked, the nutrition fields are per serving instead of per 100 g, and the weight and
    ''' ratio boxes are locked.
    ''' </summary>
    Property Unknown() As Boolean
        Get
            Return ticUnknown.IsChecked
        End Get
        Set(value As Boolean)
            ticUnknown.IsChecked = value
        End Set
    End Property
    ''' <summary>
    ''' When checked, the prepared weight follows the sum of the entry grams, and the weight and
    ''' ratio boxes are locked.
    ''' </summary>
    Property UseTotalGrams() As Boolean
        Get
            Return ticUseGrams.IsChecked
        End Get
        Set(ByVal Value As Boolean)
            ticUseGrams.IsChecked = Value
        End Set
    End Property
    ''' <summary>
    ''' The meal's own picture bytes. Nothing makes Update_Photo fall back to the picture of the
    ''' matching source row.
    ''' </summary>
    Property PhotoInDB() As Byte()
        Get
            Return bytePhoto
        End Get
        Set(ByVal Value As Byte())
            bytePhoto = Value
        End Set
    End Property
    ''' <summary>
    ''' Cals, Protein, Carbs, Fat and Alcohol read back what Update_NutInfo wrote: per serving or
    ''' per 100 g depending on Unknown, rounded to one decimal.
    ''' </summary>
    Property Cals As Double?
        Get
            If IsNumeric(txtCals.Text) Then
                Return txtCals.Text
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As Double?)
            txtCals.Text = Value
        End Set
    End Property
    Property Protein As Double?
        Get
            If IsNumeric(txtProtein.Text) Then
                Return txtProtein.Text
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As Double?)
            txtProtein.Text = Value
        End Set
    End Property
    Property Carbs As Double?
        Get
            If IsNumeric(txtCarbs.Text) Then
                Return txtCarbs.Text
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As Double?)
            txtCarbs.Text = Value
        End Set
    End Property
    Property Fat As Double?
        Get
            If IsNumeric(txtFat.Text) Then
                Return txtFat.Text
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As Double?)
            txtFat.Text = Value
        End Set
    End Property
    Property Alcohol As Double?
        Get
            If IsNumeric(txtAlcohol.Text) Then
                Return txtAlcohol.Text
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As Double?)
            txtAlcohol.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' The four target ratios are write-only. They go to the macronutrient graph and to the
    ''' EntryDetails and FoodSearch dialogs.
    ''' </summary>
    WriteOnly Property ratioCarbs As Double
        Set(ByVal Value As Double)
            dblRatioCarbs = Value
        End Set
    End Property
    WriteOnly Property ratioProtein As Double
        Set(ByVal Value As Double)
            dblRatioProtein = Value
        End Set
    End Property
    WriteOnly Property ratioFat As Double
        Set(ByVal Value As Double)
            dblRatioFat = Value
        End Set
    End Property
    WriteOnly Property ratioAlcohol As Double
        Set(ByVal Value As Double)
            dblRatioAlcohol = Value
        End Set
    End Property
    ''' <summary>
    ''' Update_Photo sets a RowFilter on this view and leaves it in place, so anything else reading
    ''' the same view sees only the matching source.
    ''' </summary>
    Property MealsSources() As DataView
        Get
            Return dvMealsSources
        End Get
        Set(ByVal Value As DataView)
            dvMealsSources = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty DataSet, but it needs to be replaced through dsRecipes before the window
    ''' loads, because Window_Loaded reads ds.Tables("MealEntries").
    ''' </summary>
    Private ds As New DataSet
    Private dvCat As DataView
    Private dblMeal_ID As Double
    Private boolSaveFlag As Boolean
    Private bytePhoto As Byte()
    Private dblRatioCarbs As Double
    Private dblRatioProtein As Double
    Private dblRatioFat As Double
    Private dblRatioAlcohol As Double
    Private dvMealsSources As DataView
    ''' <summary>
    ''' Created in Window_Loaded and sorted by timestamp. Every add path selects its new row by that
    ''' timestamp.
    ''' </summary>
    Private dvMealEntries As DataView
    Private dvFavorites As DataView
    ''' <summary>
    ''' dtFavs and daFavs come from the journal page p. They stay Nothing when p is Nothing, and the
    ''' favorites tab and the add-to-favorites button are then disabled.
    ''' </summary>
    Private dtFavs As DataTable
    Private daFavs As SQLiteDataAdapter
    Private rowAdded2Favorites As DataRow
    ''' <summary>
    ''' Evaluated when the window is constructed. It finds the element named "FoodPlannerMain" on
    ''' the application's main window and takes its page2.
    ''' </summary>
    Dim p As Journal = Application.Current.MainWindow.FindName("FoodPlannerMain").page2
    ''' <summary>
    ''' Setting Language from the current culture makes bindings and formatting in the window follow
    ''' regional settings, such as the decimal separator.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.Name)

        ' categories...
        boxCategory.ItemsSource = dvCat
        boxCategory.DisplayMemberPath = "Category"
        boxCategory.SelectedValuePath = "Category_ID"
        ' Runs the value through the Category getter after ItemsSource is in place, so the current
        ' selection is matched against the bound rows. A value of 0 or below becomes Nothing.
        boxCategory.SelectedValue = Category

        ' meal entries...
        dvMealEntries = New DataView(ds.Tables("MealEntries"), "", "MealEntryTimeStamp ASC", DataViewRowState.CurrentRows)
        gridEntries1.ItemsSource = dvMealEntries
        gridEntries1.SelectedValuePath = "MealEntryTimeStamp"

        ' favorites...
        If IsNothing(p) Then
            tabitemFavs.IsEnabled = False
            cmdAdd2Fav.IsEnabled = False
        Else
            dvFavorites = p.Favs_View
            listFavorites.ItemsSource = dvFavorites
            listFavorites.SelectedValuePath = "Fav_ID"

            dtFavs = p.Favs_dt
            daFavs = p.Favs_da
        End If

        ' The photo comes first. Update_Entries then fills the sums and nutrition fields before
        ' the ratio is worked out below.
        Update_Photo()
        Update_Entries()


        ' what amount of dish is represented by the meal entries
        Dim dblTotalWt As Double = IIf(IsNumeric(txtTotalWeight.Text), txtTotalWeight.Text, 0)
        Dim dblSumGrams As Double = IIf(IsNumeric(txtSumGrams.Text), txtSumGrams.Text, 0)
        If dblSumGrams = 0 Then
            txtRatio.Text = 0
        Else
            ' ToString("F1") rounds to one decimal, and CDbl turns it back into a number, which
            ' drops a trailing ".0" when shown.
            txtRatio.Text = CDbl((dblTotalWt / dblSumGrams * 100).ToString("F1"))
        End If
        ' if cals per 100g, then lock out some of the settings
        If ticUnknown.IsChecked = True Or
            ticUseGrams.IsChecked = True Then
            txtTotalWeight.IsEnabled = False
            txtRatio.IsEnabled = False
        End If

        txtDesc.Focus()

        ' Attached last, so rows touched while loading do not trigger updates. The handler only
        ' reacts to adds and changes; deletions are refreshed by cmdDelEntry_Click itself.
        AddHandler ds.Tables("MealEntries").RowChanged, New DataRowChangeEventHandler(AddressOf ds_MealEntries_OnRowUpdated)
    End Sub

    ''' <summary>
    ''' Runs after each added or edited MealEntries row, once the change is in the table, so Compute
    ''' in Update_Entries already counts the new values.
    ''' </summary>
    Private Sub ds_MealEntries_OnRowUpdated(sender As Object, args As DataRowChangeEventArgs)
        If args.Action = DataRowAction.Add Or args.Action = DataRowAction.Change Then
            Update_Entries()
        End If
    End Sub

    ''' <summary>
    ''' Fills the nutrition boxes by dividing each column sum by a serving count and by I. Unknown
    ''' mode: servings = n and I = 1, so 900 kcal over 4 servings gives 225.0 per serving.
    ''' Otherwise: servings = 1 and I = weight / 100, so 900 kcal at 450 g gives 900 / 4.5 = 200.0
    ''' per 100 g.
    ''' </summary>
    Private Sub Update_NutInfo()
        Dim I As Double
        Dim dblServings As Double
        Dim dblTotalWt As Double = IIf(IsNumeric(txtTotalWeight.Text), txtTotalWeight.Text, 0)
        ' Blank, non-numeric or 0 servings become 1, so the divisions below never divide by zero
        ' servings.
        Dim dblRealServings As Double = IIf(IIf(IsNumeric(txtServings.Text), txtServings.Text, 0) = 0, 1, txtServings.Text)
        Dim dblCarbs As Double
        Dim dblProtein As Double
        Dim dblFat As Double
        Dim dblAlcohol As Double
        If ticUnknown.IsChecked = True Then
            dblServings = dblRealServings  ' recipe makes "n" servings
            ' total cals provided per serving, whatever the total weight
            I = 1
        Else
            dblServings = 1 ' recipe makes 1 serving
            I = (dblTotalWt / 100) ' total cals provided per (dblTotalWt * 100)
        End If

        ' total calories
        If Not IsDBNull(ds.Tables("MealEntries").Compute("SUM(TotalCals)", "")) And I > 0 Then
            txtCals.Text = CDbl(((ds.Tables("MealEntries").Compute("SUM(TotalCals)", "")) / dblServings) / I).ToString("F1")
        Else
            txtCals.Text = ""
        End If

        ' total protein
        If Not IsDBNull(ds.Tables("MealEntries").Compute("SUM(TotalProtein)", "")) And I > 0 Then
            txtProtein.Text = CDbl(((ds.Tables("MealEntries").Compute("SUM(TotalProtein)", "")) / dblServings) / I).ToString("F1")
        Else
            txtProtein.Text = ""
        End If

        ' total carbs
        If Not IsDBNull(ds.Tables("MealEntries").Compute("SUM(TotalCarbs)", "")) And I > 0 Then
            txtCarbs.Text = CDbl((ds.Tables("MealEntries").Compute("SUM(TotalCarbs)", "") / dblServings) / I).ToString("F1")
        Else
            txtCarbs.Text = ""
        End If

        ' total fats
        If Not IsDBNull(ds.Tables("MealEntries").Compute("SUM(TotalFat)", "")) And I > 0 Then
            txtFat.Text = CDbl((ds.Tables("MealEntries").Compute("SUM(TotalFat)", "") / dblServings) / I).ToString("F1")
        Else
            txtFat.Text = ""
        End If

        ' total alcohol
        If Not IsDBNull(ds.Tables("MealEntries").Compute("SUM(TotalAlcohol)", "")) And I > 0 Then
            txtAlcohol.Text = CDbl((ds.Tables("MealEntries").Compute("SUM(TotalAlcohol)", "") / dblServings) / I).ToString("F1")
        Else
            txtAlcohol.Text = ""
        End If
        ' Re-reads the calories just written. An empty box counts as 0.
        Dim dblCals As Double = IIf(IsNumeric(txtCals.Text), txtCals.Text, 0)
        ' The per-serving line. In Unknown mode the calorie box is already per serving. Otherwise
        ' serving size = weight / servings and serving calories = raw total / servings; for
        ' example 450 g, 900 kcal and 4 servings give 112.5 g and 225.0 kcal.
        If ticUnknown.IsChecked = True Then
            lblNutInfo.Content = "Nutritional Info per Serving"
            txtServingSize.Text = "unknown"
            If I > 0 Then
                txtServingCals.Text = dblCals.ToString("F1")
            Else
                txtServingCals.Text = ""
            End If
        Else
            lblNutInfo.Content = "Nutritional Info per 100g"
            txtServingSize.Text = (dblTotalWt / dblRealServings).ToString("F1")
            If I > 0 Then
                txtServingCals.Text = CDbl(IIf(IsNumeric(txtSumCals.Text), txtSumCals.Text, 0) / dblRealServings).ToString("F1")
            Else
                txtServingCals.Text = ""
            End If
        End If

        ' update macronients ratio graph with calorie values from meal entries
        If IsNumeric(txtCarbs.Text) Then dblCarbs = txtCarbs.Text
        If IsNumeric(txtProtein.Text) Then dblProtein = txtProtein.Text
        If IsNumeric(txtFat.Text) Then dblFat = txtFat.Text
        If IsNumeric(txtAlcohol.Text) Then dblAlcohol = txtAlcohol.Text
        ctlMacroNutrientRatio.UpdateGraph(dblCarbs,
                       dblProtein,
                       dblFat,
                       dblAlcohol,
                       dblRatioCarbs,
                       dblRatioProtein,
                       dblRatioFat,
                       dblRatioAlcohol)
    End Sub

    ''' <summary>
    ''' Writes the entry totals into txtSumCals and txtSumGrams. An empty table, where Compute
    ''' returns DBNull, leaves both blank.
    ''' </summary>
    Private Sub Update_Entries()
        Dim dblWeight As Double
        If Not IsDBNull(ds.Tables("MealEntries").Compute("SUM(TotalCals)", "")) Then
            txtSumCals.Text = CDbl(ds.Tables("MealEntries").Compute("SUM(TotalCals)", "")).ToString("F1")
        Else
            txtSumCals.Text = ""
        End If
        If Not IsDBNull(ds.Tables("MealEntries").Compute("SUM(TotalGrams)", "")) Then
            txtSumGrams.Text = CDbl(ds.Tables("MealEntries").Compute("SUM(TotalGrams)", "")).ToString("F1")
        Else
            txtSumGrams.Text = ""
        End If

        ' Blank sum grams count as 0 here and in the comparison below.
        dblWeight = IIf(IsNumeric(txtSumGrams.Text), txtSumGrams.Text, 0)

        ' In use-grams mode the weight is copied from the sum. That assignment fires
        ' txtTotalWeight_TextChanged, which runs Update_NutInfo and Update_Ratio. When the numbers
        ' already match the text may not change and no event would fire, so Update_NutInfo is
        ' called directly. Example: the sum moves from 300 to 320 g, the weight becomes "320", and
        ' the event recalculates.
        If ticUseGrams.IsChecked = True Then
            If IIf(IsNumeric(txtTotalWeight.Text), txtTotalWeight.Text, 0) = dblWeight Then
                Update_NutInfo()
            End If
            txtTotalWeight.Text = CDbl(IIf(IsNumeric(txtSumGrams.Text), txtSumGrams.Text, 0))
        Else
            Update_NutInfo()
        End If

        ' Runs in both modes, so the percent stays in step with the new sum even when the weight
        ' is unchanged.
        Update_Ratio()
    End Sub

    ''' <summary>
    ''' The IsLoaded check skips text set through the properties before the window has loaded.
    ''' </summary>
    Private Sub txtTotalWeight_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtTotalWeight.TextChanged
        If Me.IsLoaded Then
            Update_NutInfo()
            Update_Ratio()
        End If
    End Sub

    ''' <summary>
    ''' Writes weight / sum * 100 to txtRatio unless the user is typing in it. Overwriting it then
    ''' would fight txtRatio_TextChanged, which turns the typed ratio back into a weight.
    ''' </summary>
    Private Sub Update_Ratio()
        Dim dblTotalWt As Double = IIf(IsNumeric(txtTotalWeight.Text), txtTotalWeight.Text, 0)
        Dim dblSumGrams As Double = IIf(IsNumeric(txtSumGrams.Text), txtSumGrams.Text, 0)
        If Not txtRatio.IsFocused Then
            If dblSumGrams = 0 Then
                txtRatio.Text = 0
            Else
                txtRatio.Text = CDbl((dblTotalWt / dblSumGrams * 100).ToString("F1"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' The reverse of Update_Ratio: weight = sum grams * ratio / 100. For example, 500 g at 90
    ''' gives 450.0. It only acts while txtRatio has focus, so ratios written by Update_Ratio do not
    ''' feed back into the weight.
    ''' </summary>
    Private Sub txtRatio_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtRatio.TextChanged
        If Not Me.IsLoaded Then
            Exit Sub
        End If
        Dim dblRatio As Double = IIf(IsNumeric(txtRatio.Text), txtRatio.Text, 0)
        Dim dblSumGrams As Double = IIf(IsNumeric(txtSumGrams.Text), txtSumGrams.Text, 0)
        If txtRatio.IsFocused Then
            txtTotalWeight.Text = CDbl((dblSumGrams * dblRatio / 100).ToString("F1"))
        End If

    End Sub

    ''' <summary>
    ''' Servings only affect the divisions in Update_NutInfo, so the ratio is left alone.
    ''' </summary>
    Private Sub txtServings_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtServings.TextChanged
        If Me.IsLoaded Then
            Update_NutInfo()
        End If
    End Sub

    ''' <summary>
    ''' The boxes are locked while either checkbox is set and unlocked only when both are clear.
    ''' Update_NutInfo then switches between per-serving and per-100 g figures.
    ''' </summary>
    Private Sub ticUnknown_Click(sender As Object, e As RoutedEventArgs) Handles ticUnknown.Click
        If ticUnknown.IsChecked = True Or
            ticUseGrams.IsChecked = True Then
            txtTotalWeight.IsEnabled = False
            txtRatio.IsEnabled = False
        Else
            txtTotalWeight.IsEnabled = True
            txtRatio.IsEnabled = True
        End If

        Update_NutInfo()
    End Sub

    ''' <summary>
    ''' Checking copies the sum grams into the weight. The resulting TextChanged recalculates, so no
    ''' direct Update_NutInfo call is needed. Unchecking leaves the weight as it is and unlocks the
    ''' boxes only when Unknown is also clear.
    ''' </summary>
    Private Sub ticUseGrams_Click(sender As Object, e As RoutedEventArgs) Handles ticUseGrams.Click
        If ticUseGrams.IsChecked = True Then
            ' force grams
            txtTotalWeight.Text = CDbl(IIf(IsNumeric(txtSumGrams.Text), txtSumGrams.Text, 0))
            txtTotalWeight.IsEnabled = False
            txtRatio.IsEnabled = False
        Else
            If ticUnknown.IsChecked = False Then
                txtTotalWeight.IsEnabled = True
                txtRatio.IsEnabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' OpenImageFile gives Nothing when no image is chosen, which keeps the current photo.
    ''' </summary>
    Private Sub cmdChangePic_Click(sender As Object, e As RoutedEventArgs) Handles cmdChangePic.Click
        Dim bytes() As Byte
        bytes = GetImage.OpenImageFile
        If Not IsNothing(bytes) Then
            bytePhoto = bytes
            Update_Photo()
        End If
    End Sub

    ''' <summary>
    ''' After clearing, Update_Photo shows the matching source's picture if there is one.
    ''' </summary>
    Private Sub cmdDeletePic_Click(sender As Object, e As RoutedEventArgs) Handles cmdDeletePic.Click
        bytePhoto = Nothing
        Update_Photo()
    End Sub

    ''' <summary>
    ''' Shows bytePhoto, or the first SourcePic of the source matching txtSource when bytePhoto is
    ''' Nothing.
    ''' </summary>
    Private Sub Update_Photo()
        Dim bit As BitmapImage = New BitmapImage
        Dim bytes() As Byte
        If IsNothing(bytePhoto) Then
            dvMealsSources.RowFilter = "Source = '" & txtSource.Text.Replace("'", "''") & "'"
            ' With no photo of its own, the meal shows the picture of the first source row whose
            ' Source equals txtSource. Doubling quotes keeps a quote in the name from ending the
            ' RowFilter literal. The filter stays set on the shared MealsSources view. With no such
            ' row there is no picture to show.
            If dvMealsSources.Count = 0 Then
                foodPic.ImageSource = Nothing
                Exit Sub
            End If
            bytes = dvMealsSources(0)("SourcePic")
        Else
            bytes = bytePhoto
        End If
        ' With CacheOption None the bitmap decodes from the MemoryStream on demand, so the stream
        ' stays open and referenced by the image.
        bit.BeginInit()
        bit.CacheOption = BitmapCacheOption.None
        bit.StreamSource = New IO.MemoryStream(bytes)
        bit.EndInit()
        foodPic.ImageSource = bit
    End Sub

    ''' <summary>
    ''' This window does not undo rows added, edited or deleted in ds. SaveFlag is the only signal
    ''' of whether to keep the edits.
    ''' </summary>
    Private Sub cmdSave_Click(sender As Object, e As RoutedEventArgs) Handles cmdSave.Click
        SaveFlag = True
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        SaveFlag = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies every non-null column of the selected entry into EntryDetails and shows it modally.
    ''' If saved, it writes each value back, storing DBNull for Nothing. EndEdit raises RowChanged
    ''' with Change, so the sums and nutrition fields update.
    ''' </summary>
    Private Sub cmdDetails_Click(sender As Object, e As RoutedEventArgs) Handles cmdDetails.Click
        Dim dlgNotes As New EntryDetails

        If gridEntries1.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", vbExclamation, "View Details")
            Exit Sub
        Else
            Dim rowView As DataRowView = gridEntries1.SelectedItem

            If Not IsDBNull(rowView("FoodDesc")) Then
                dlgNotes.FoodDesc = rowView("FoodDesc")
            End If

            If Not IsDBNull(rowView("FoodPortion")) Then
                dlgNotes.Portion = rowView("FoodPortion")
            End If

            If Not IsDBNull(rowView("UOMDesc")) Then
                dlgNotes.UOM = rowView("UOMDesc")
            End If
            If Not IsDBNull(rowView("UOMFactor")) Then
                dlgNotes.Factor = rowView("UOMFactor")
            End If
            If Not IsDBNull(rowView("Notes")) Then
                dlgNotes.Notes = rowView("Notes")
            End If
            If Not IsDBNull(rowView("FoodKcals")) Then
                dlgNotes.Cals = rowView("FoodKcals")
            End If

            If Not IsDBNull(rowView("FoodProtein")) Then
                dlgNotes.Protein = rowView("FoodProtein")
            End If

            If Not IsDBNull(rowView("FoodCarbs")) Then
                dlgNotes.Carbs = rowView("FoodCarbs")
            End If

            If Not IsDBNull(rowView("FoodFat")) Then
                dlgNotes.Fat = rowView("FoodFat")
            End If

            If Not IsDBNull(rowView("FoodAlcohol")) Then
                dlgNotes.Alcohol = rowView("FoodAlcohol")
            End If

            If Not IsDBNull(rowView("MealEntryTimeStamp")) Then
                dlgNotes.TimeStamp = rowView("MealEntryTimeStamp")
            End If

            ' update macronients ratio graph with ratio values from database
            dlgNotes.ratioCarbs = dblRatioCarbs
            dlgNotes.ratioProtein = dblRatioProtein
            dlgNotes.ratioFat = dblRatioFat
            dlgNotes.ratioAlcohol = dblRatioAlcohol
            dlgNotes.Owner = Me
            dlgNotes.WindowStartupLocation = WindowStartupLocation.CenterOwner

            ' LayoutSize.Update is applied to the dialog before it is shown.
            Dim layout As New LayoutSize
            layout.Update(dlgNotes)

            dlgNotes.ShowDialog()

            If dlgNotes.SaveCancelFlag Then
                ' BeginEdit holds the field writes as one edit, so RowChanged fires once, at
                ' EndEdit, instead of once per column.
                rowView.BeginEdit()

                If IsNothing(dlgNotes.FoodDesc) Then
                    rowView("FoodDesc") = DBNull.Value
                Else
                    rowView("FoodDesc") = dlgNotes.FoodDesc
                End If

                If IsNothing(dlgNotes.Portion) Then
                    rowView("FoodPortion") = DBNull.Value
                Else
                    rowView("FoodPortion") = dlgNotes.Portion
                End If

                If IsNothing(dlgNotes.UOM) Then
                    rowView("UOMDesc") = DBNull.Value
                Else
                    rowView("UOMDesc") = dlgNotes.UOM
                End If

                If IsNothing(dlgNotes.Factor) Then
                    rowView("UOMFactor") = DBNull.Value
                Else
                    rowView("UOMFactor") = dlgNotes.Factor
                End If

                If IsNothing(dlgNotes.Notes) Then
                    rowView("Notes") = DBNull.Value
                Else
                    rowView("Notes") = dlgNotes.Notes
                End If

                If IsNothing(dlgNotes.Cals) Then
                    rowView("FoodKcals") = DBNull.Value
                Else
                    rowView("FoodKcals") = dlgNotes.Cals
                End If

                If IsNothing(dlgNotes.Protein) Then
                    rowView("FoodProtein") = DBNull.Value
                Else
                    rowView("FoodProtein") = dlgNotes.Protein
                End If

                If IsNothing(dlgNotes.Carbs) Then
                    rowView("FoodCarbs") = DBNull.Value
                Else
                    rowView("FoodCarbs") = dlgNotes.Carbs
                End If

                If IsNothing(dlgNotes.Fat) Then
                    rowView("FoodFat") = DBNull.Value
                Else
                    rowView("FoodFat") = dlgNotes.Fat
                End If

                If IsNothing(dlgNotes.Alcohol) Then
                    rowView("FoodAlcohol") = DBNull.Value
                Else
                    rowView("FoodAlcohol") = dlgNotes.Alcohol
                End If

                rowView.EndEdit()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Marks the selected rows deleted before asking for confirmation, so they vanish from the grid
    ''' while the question is shown. Example: three rows selected gives "Are you sure you want to
    ''' delete these 3 items?".
    ''' </summary>
    Private Sub cmdDelEntry_Click(sender As Object, e As RoutedEventArgs) Handles cmdDelEntry.Click
        If gridEntries1.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", vbExclamation, "Delete Entries")
            Exit Sub
        End If

        Dim intCount As Integer = gridEntries1.SelectedItems.Count

        ' marked selected rows for deletion
        Do While gridEntries1.SelectedItems.Count > 0
            Dim rowView As DataRowView = gridEntries1.SelectedItem
            rowView.Delete()
        Loop

        ' confirm the deletion
        Dim strMsg As String = "Are you sure you want to delete "
        If intCount > 1 Then
            strMsg = strMsg & "these " & intCount & " items?"
        Else
            strMsg = strMsg & "this item?"
        End If
        If MsgBox(strMsg, vbOKCancel + vbQuestion, "Delete Entries") = vbCancel Then
            ' discard any deletion marking
            For Each r As DataRow In ds.Tables("MealEntries").Rows
                If r.RowState = DataRowState.Deleted Then r.RejectChanges()
            Next
        Else
            ' Needed here because the RowChanged handler ignores deletions.
            Update_Entries()
        End If
    End Sub

    Private Sub cmdFindGo_Click(sender As Object, e As RoutedEventArgs) Handles cmdFindGo.Click
        OpenFoodSearch()
    End Sub

    Private Sub txtFind_KeyDown(sender As Object, e As KeyEventArgs) Handles txtFind.KeyDown
        If e.Key = Key.Enter Then
            OpenFoodSearch()
        End If
    End Sub


    Private Sub cmdFindReset_Click(sender As Object, e As RoutedEventArgs) Handles cmdFindReset.Click
        txtFind.Text = ""
        txtFind.Focus()
    End Sub

    ''' <summary>
    ''' Opens FoodSearch as a picker. It passes the target ratios, disables its meal add, edit and
    ''' delete buttons, and moves txtFind's text into its search box.
    ''' </summary>
    Private Sub OpenFoodSearch()
        Dim wFoodSearch As New FoodSearch
        wFoodSearch.Name = "wFoodSearch2"

        ' set macronutrient ratios
        wFoodSearch.ratioCarbs = dblRatioCarbs
        wFoodSearch.ratioProtein = dblRatioProtein
        wFoodSearch.ratioFat = dblRatioFat
        wFoodSearch.ratioAlcohol = dblRatioAlcohol

        wFoodSearch.cmdAddMeals.IsEnabled = False
        wFoodSearch.cmdEditMeals.IsEnabled = False
        wFoodSearch.cmdDeleteMeals.IsEnabled = False

        wFoodSearch.txtSearch.Text = txtFind.Text
        txtFind.Text = ""
        txtFind.Focus()

        ' set macronutrient ratios
        wFoodSearch.ratioCarbs = dblRatioCarbs
        wFoodSearch.ratioProtein = dblRatioProtein
        wFoodSearch.ratioFat = dblRatioFat
        wFoodSearch.ratioAlcohol = dblRatioAlcohol

        wFoodSearch.Owner = Me
        wFoodSearch.WindowStartupLocation = WindowStartupLocation.CenterOwner

        ' restore window position and size
        Dim layout As New LayoutSize
        layout.Update(wFoodSearch)

        wFoodSearch.ShowDialog()

        ' A selection in either the meals selector or the foods selector adds a row. Optional
        ' values that come back as Nothing stay DBNull in the new row.
        If wFoodSearch.ctlSelectorMeals.SelectFlag Or wFoodSearch.ctlSelectorFoods.SelectFlag = True Then

            Dim row As DataRow = ds.Tables("MealEntries").NewRow
            row("_Meal_ID") = Meal_ID
            If Not IsNothing(wFoodSearch.Recipe_ID) Then row("fkRecipe_ID") = wFoodSearch.Recipe_ID
            row("FoodDesc") = wFoodSearch.FoodDesc
            If Not IsNothing(wFoodSearch.FoodPortion) Then row("FoodPortion") = wFoodSearch.FoodPortion
            If Not IsNothing(wFoodSearch.FoodKcals) Then row("FoodKcals") = wFoodSearch.FoodKcals
            If Not IsNothing(wFoodSearch.FoodProtein) Then row("FoodProtein") = wFoodSearch.FoodProtein
            If Not IsNothing(wFoodSearch.FoodCarbs) Then row("FoodCarbs") = wFoodSearch.FoodCarbs
            If Not IsNothing(wFoodSearch.FoodFat) Then row("FoodFat") = wFoodSearch.FoodFat
            If Not IsNothing(wFoodSearch.FoodAlcohol) Then row("FoodAlcohol") = wFoodSearch.FoodAlcohol
            row("UOMDesc") = wFoodSearch.UOMDesc
            If Not IsNothing(wFoodSearch.UOMFactor) Then row("UOMFactor") = wFoodSearch.UOMFactor
            row("Notes") = wFoodSearch.Notes
            ' Date.Now is the sort key and the grid's selected value, so it both orders the entry
            ' and lets the grid select it right after the add.
            row("MealEntryTimeStamp") = Date.Now
            ' Rows.Add raises RowChanged, which updates the sums and nutrition fields before the
            ' grid scrolls.
            ds.Tables("MealEntries").Rows.Add(row)

            With gridEntries1   '  automatically scroll to the new entry
                .SelectedValue = row("MealEntryTimeStamp")
                .ScrollIntoView(.SelectedItem)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Selecting the whole value on focus lets a new number replace the old one.
    ''' </summary>
    Private Sub txtQAcals_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtQAcals.GotFocus
        txtQAcals.SelectAll()
    End Sub

    Private Sub txtQAcals_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtQAcals.TextChanged
        UpdateQAtotalcals()
    End Sub

    Private Sub txtQAqty_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles txtQAqty.ValueChanged
        UpdateQAtotalcals()
    End Sub


    ''' <summary>
    ''' Enter adds the quick entry unless the quantity popup is open. Plus or minus keys, on the
    ''' main keyboard or the keypad, open the popup.
    ''' </summary>
    Private Sub txtQAqty_KeyDown(sender As Object, e As KeyEventArgs) Handles txtQAqty.KeyDown
        If e.Key = Key.Enter And Not txtQAqty.IsOpen Then
            Selection_Made()
        End If
        If (e.Key = Key.OemPlus Or
            e.Key = Key.OemMinus Or
            e.Key = Key.Add Or
            e.Key = Key.Subtract) And Not txtQAqty.IsOpen Then
            txtQAqty.IsOpen = True
        End If
    End Sub

    ''' <summary>
    ''' Switching units resets the quantity to that unit's default: 100 for grams, 1 for a portion.
    ''' </summary>
    Private Sub rb100g_Click(sender As Object, e As RoutedEventArgs) Handles rb100g.Click
        txtQAqty.Text = 100
        UpdateQAtotalcals()
    End Sub

    Private Sub rbPortion_Click(sender As Object, e As RoutedEventArgs) Handles rbPortion.Click
        txtQAqty.Text = 1
        UpdateQAtotalcals()
    End Sub

    Private Sub cmdQAadd_Click(sender As Object, e As RoutedEventArgs) Handles cmdQAadd.Click
        Selection_Made()
    End Sub

    Private Sub cmdQAreset_Click(sender As Object, e As RoutedEventArgs) Handles cmdQAreset.Click
        QA_Reset()
    End Sub

    ''' <summary>
    ''' In gram mode calories are per 100 g: 250 kcal at 40 g gives 250 * (40 / 100) = 100.0. In
    ''' portion mode: 80 kcal at 3 portions gives 240.0. Blank inputs count as 0. Events raised
    ''' before the window has loaded are ignored.
    ''' </summary>
    Private Sub UpdateQAtotalcals()
        Dim intRatio As Integer
        If Me.IsLoaded Then
            If rb100g.IsChecked Then
                intRatio = 100
            Else
                intRatio = 1
            End If
            Dim dblCals As Double = IIf(IsNumeric(txtQAcals.Text), txtQAcals.Text, 0)
            Dim dblQty As Double = IIf(IsNumeric(txtQAqty.Text), txtQAqty.Text, 0)
            txtQAtotalcals.Text = CDbl((dblCals * (dblQty / intRatio)).ToString("F1"))
        End If
    End Sub

    ''' <summary>
    ''' Restores the quick-add panel to gram mode with 100 g and puts the cursor back in the
    ''' description box.
    ''' </summary>
    Private Sub QA_Reset()
        txtQAdesc.Text = Nothing
        txtQAcals.Text = Nothing
        rb100g.IsChecked = True
        txtQAqty.Text = 100
        txtQAdesc.Focus()
        UpdateQAtotalcals()
    End Sub

    ''' <summary>
    ''' Adds the quick entry as a MealEntries row. FoodKcals holds calories per 100 g or per
    ''' portion, FoodPortion the quantity, and UOMFactor the per-unit scale: 1 / 100 = 0.01 for
    ''' "gram", 1 for "portion". Non-numeric calories or quantity leave those columns DBNull.
    ''' </summary>
    Private Sub Selection_Made()
        Dim intRatio As Integer
        Dim strUOM As String
        If rb100g.IsChecked Then
            intRatio = 100
            strUOM = "gram"
        Else
            intRatio = 1
            strUOM = "portion"
        End If
        Dim row As DataRow = ds.Tables("MealEntries").NewRow
        row("_Meal_ID") = Meal_ID
        row("FoodDesc") = txtQAdesc.Text
        If IsNumeric(txtQAcals.Text) Then row("FoodKcals") = txtQAcals.Text
        If IsNumeric(txtQAqty.Text) Then row("FoodPortion") = txtQAqty.Text
        row("UOMDesc") = strUOM
        row("UOMFactor") = 1.0# / intRatio
        row("MealEntryTimeStamp") = Date.Now
        ds.Tables("MealEntries").Rows.Add(row)

        With gridEntries1   '  automatically scroll to the new entry
            .SelectedValue = row("MealEntryTimeStamp")
            .ScrollIntoView(.SelectedItem)
        End With

        QA_Reset()
    End Sub

    ''' <summary>
    ''' The dialog edits the shared category view. Its chosen category is applied only when
    ''' SaveEditFlag is set.
    ''' </summary>
    Private Sub cmdCategories_Click(sender As Object, e As RoutedEventArgs) Handles cmdCategories.Click

        Dim dlgCat As New Categories

        dlgCat.CategoryView = dvCat
        dlgCat.Category = boxCategory.SelectedValue

        dlgCat.Owner = Me
        dlgCat.WindowStartupLocation = WindowStartupLocation.CenterOwner

        Dim layout As New LayoutSize
        layout.Update(dlgCat)

        dlgCat.ShowDialog()

        ' set category
        If dlgCat.SaveEditFlag Then
            boxCategory.SelectedValue = dlgCat.Category
        End If

    End Sub

    ''' <summary>
    ''' 0 matches no category, so Category reads back as Nothing.
    ''' </summary>
    Private Sub cmdDelCat_Click(sender As Object, e As RoutedEventArgs) Handles cmdDelCat.Click
        boxCategory.SelectedValue = 0
    End Sub

    ''' <summary>
    ''' Copies the selected entry's food columns, DBNull values included, into the journal's
    ''' favorites table. No adapter update happens here.
    ''' </summary>
    Private Sub cmdAdd2Fav_Click(sender As Object, e As RoutedEventArgs) Handles cmdAdd2Fav.Click
        If gridEntries1.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", vbExclamation, "Add to Favorites")
            Exit Sub
        End If


        Dim rowView As DataRowView = gridEntries1.SelectedItem


        ' copy selected item to favorites data table
        Dim row As DataRow = dtFavs.NewRow
        row("FoodDesc") = rowView("FoodDesc")
        row("FoodPortion") = rowView("FoodPortion")
        row("FoodKcals") = rowView("FoodKcals")
        row("FoodProtein") = rowView("FoodProtein")
        row("FoodCarbs") = rowView("FoodCarbs")
        row("FoodFat") = rowView("FoodFat")
        row("FoodAlcohol") = rowView("FoodAlcohol")
        row("UOMDesc") = rowView("UOMDesc")
        row("UOMFactor") = rowView("UOMFactor")
        row("Notes") = rowView("Notes")
        row("fkRecipe_ID") = rowView("fkRecipe_ID")
        dtFavs.Rows.Add(row)

        ' change tab to favorites
        rowAdded2Favorites = p.Favs_added2row
        tabSearch.SelectedIndex = 2

        ' jump to the new row
        With listFavorites
            .SelectedValue = rowAdded2Favorites("Fav_ID")
            .ScrollIntoView(.SelectedItem)
            .Focus()
        End With

    End Sub

    ''' <summary>
    ''' Sets column 0 to fill whatever the other columns leave. It walks child 0 (Border), then its
    ''' ScrollViewer, then the ItemsPresenter. Example: presenter 400, other columns 120 and 80,
    ''' gives 400 - 200 - 8 = 192.
    ''' </summary>
    Private Sub listFavorites_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles listFavorites.SizeChanged
        'this method is designed to adjust the first column width so the last column width is automatic
        If e.WidthChanged Then
            Dim gv As New GridView()
            gv = listFavorites.View
            Dim actualWidth As Integer = 0
            ' get a reference to the Border
            Dim dec As New Decorator()
            dec = VisualTreeHelper.GetChild(listFavorites, 0)
            If dec IsNot Nothing Then
                ' get a refernece to the ScrollViewer
                Dim scroller As New ScrollViewer()
                scroller = dec.Child
                If scroller IsNot Nothing Then
                    ' get a reference to the ItemsPresenter
                    Dim ip As New ItemsPresenter()
                    ip = scroller.Content
                    If ip IsNot Nothing Then
                        For i As Integer = 1 To gv.Columns.Count - 1
                            actualWidth += gv.Columns(i).ActualWidth
                        Next
                        gv.Columns(0).Width = ip.ActualWidth - actualWidth - 8
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' txtSource starts locked. Editing it does not refresh the fallback picture until Update_Photo
    ''' runs again.
    ''' </summary>
    Private Sub lblSource_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs) Handles lblSource.MouseRightButtonUp
        ' allow the user to modify or add source of this meal entry
        txtSource.IsReadOnly = False
        txtSource.IsEnabled = True

    End Sub

    ''' <summary>
    ''' Delete marks the selected favorites, then asks for confirmation. Cancel calls RejectChanges
    ''' on the whole table, so any other unsaved changes in dtFavs are undone too. OK sends every
    ''' pending change in dtFavs to the database through daFavs.
    ''' </summary>
    Private Sub listFavorites_KeyDown(sender As Object, e As KeyEventArgs) Handles listFavorites.KeyDown
        Dim intCount As Integer

        If listFavorites.SelectedIndex = -1 Then
            Exit Sub
        End If

        ' delete selected records from favorites
        If e.Key = Key.Delete Then
            ' count how many selected and mark rows for deletion
            intCount = listFavorites.SelectedItems.Count
            Do While listFavorites.SelectedItems.Count > 0
                Dim rowView As DataRowView = listFavorites.SelectedItem
                rowView.Delete()
            Loop

            ' are you sure you want to delete?
            Dim strMsg As String = "Are you sure you want to delete "
            If intCount > 1 Then
                strMsg = strMsg & "these " & intCount & " items?"
            Else
                strMsg = strMsg & "this item?"
            End If

            If MsgBox(strMsg, vbOKCancel + vbQuestion, "Delete Favorites") = vbCancel Then
                ' reject all deletions made if the user cancels
                dtFavs.RejectChanges()
            Else
                ' update database to process the delete
                daFavs.Update(dtFavs)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only entries with an fkRecipe_ID can open a report. The report is shown without a modal
    ''' loop, and only when LoadReport returns True.
    ''' </summary>
    Private Sub cmdViewRecipe_Click(sender As Object, e As RoutedEventArgs) Handles cmdViewRecipe.Click
        If gridEntries1.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", vbExclamation, "View Meal or Recipe")
            Exit Sub
        End If

        Dim rowView As DataRowView = gridEntries1.SelectedItem
        If IsDBNull(rowView("fkRecipe_ID")) Then
            MsgBox("There is no corresponding meal or recipe for this item.", vbExclamation, "View Meal or Recipe")
            Exit Sub
        End If

        Dim wRecipeReport As New RecipeReport
        If wRecipeReport.LoadReport(CType(rowView("fkRecipe_ID"), Long)) Then
            wRecipeReport.Owner = Me
            wRecipeReport.WindowStartupLocation = WindowStartupLocation.CenterOwner
            wRecipeReport.Show()
        End If
    End Sub

    ''' <summary>
    ''' Once the first layout has rendered, the size the content produced becomes the minimum size.
    ''' Lifting the limits on Col1 and Row1 then lets them grow with the window.
    ''' </summary>
    Private Sub Window_ContentRendered(sender As Object, e As EventArgs)
        ' to know initial window size, then allow resizing to min size
        SizeToContent = Windows.SizeToContent.Manual
        MinWidth = ActualWidth
        MinHeight = ActualHeight

        ' allow columns and rows to expand
        Col1.MaxWidth = Double.PositiveInfinity
        Row1.MaxHeight = Double.PositiveInfinity

    End Sub

    ''' <summary>
    ''' Copies the selected favorite into a new entry with this window's Meal_ID and a fresh
    ''' timestamp. Rows.Add triggers the usual sum and nutrition update.
    ''' </summary>
    Private Sub FavDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Dim rowView As DataRowView

        ' copy selected item to gridEntries
        Dim row As DataRow = ds.Tables("MealEntries").NewRow
        rowView = listFavorites.SelectedItem
        row("_Meal_ID") = Meal_ID
        row("fkRecipe_ID") = rowView("fkRecipe_ID")
        row("FoodDesc") = rowView("FoodDesc")
        row("FoodPortion") = rowView("FoodPortion")
        row("FoodKcals") = rowView("FoodKcals")
        row("FoodProtein") = rowView("FoodProtein")
        row("FoodCarbs") = rowView("FoodCarbs")
        row("FoodFat") = rowView("FoodFat")
        row("FoodAlcohol") = rowView("FoodAlcohol")
        row("UOMDesc") = rowView("UOMDesc")
        row("UOMFactor") = rowView("UOMFactor")
        row("Notes") = rowView("Notes")
        row("MealEntryTimeStamp") = Date.Now
        ds.Tables("MealEntries").Rows.Add(row)

        ' jump to and select the new row:  not working
        With gridEntries1
            .SelectedValue = row("MealEntryTimeStamp")
            .ScrollIntoView(.SelectedItem)
            .Focus()
        End With

        ' do not process double click any further
        e.Handled = True
    End Sub

End Class
