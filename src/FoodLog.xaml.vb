''' <summary>
''' A WPF dialog for adding or editing one food item: its text boxes are exposed as properties,
''' where empty text reads as Nothing and numbers parse in the current culture. Before showing it,
''' the caller sets dsFoods, FoodSources, Food_ID, the four target ratios and optionally PhotoInDB;
''' on load it lists the dataset's UOM table and draws the photo, macro graph and computed calories.
''' Each macro text change redraws the graph and recomputes calories. Adding or deleting units edits
''' the shared UOM table directly. Save and Cancel set SaveFlag and close, after which the caller
''' reads the properties.
''' </summary>
Public Class AddEditFoodItem

    ''' <summary>
    ''' Replaced by the caller through dsFoods; Window_Loaded and both UOM buttons read its "UOM"
    ''' table, so it must be set before the window loads.
    ''' </summary>
    Private ds As New DataSet
    Private dblFood_ID As Double
    Private boolSelectFlag As Boolean
    ''' <summary>
    ''' When Nothing, Update_Photo falls back to the picture of the row in dvFoodSources matching
    ''' the Source text.
    ''' </summary>
    Private bytePhoto() As Byte
    Private boolUOMChanged As Boolean
    ''' <summary>
    ''' Update_Photo overwrites its RowFilter on every call that has no photo.
    ''' </summary>
    Private dvFoodSources As DataView
    ''' <summary>
    ''' View over the UOM table with CurrentRows, so rows deleted through cmdDeleteUOM drop out of
    ''' listUOM at once.
    ''' </summary>
    Private dv As DataView
    ''' <summary>
    ''' These four target ratios are passed only to the graph control in Update_Graph.
    ''' </summary>
    Private dblRatioCarbs As Double
    Private dblRatioProtein As Double
    Private dblRatioFat As Double
    Private dblRatioAlcohol As Double

    Public Property dsFoods() As DataSet
        Get
            Return ds
        End Get
        Set(ByVal value As DataSet)
            ds = value
        End Set
    End Property

    ''' <summary>
    ''' The Long is held in a Double field and is written as _Food_ID into each unit row added by
    ''' cmdAddUOM_Click.
    ''' </summary>
    Public Property Food_ID() As Long
        Get
            Return dblFood_ID
        End Get
        Set(ByVal value As Long)
            dblFood_ID = value
        End Set
    End Property

    ''' <summary>
    ''' Only the Save button sets True and only Cancel sets False; closing the window another way
    ''' leaves the prior value.
    ''' </summary>
    Public Property SaveFlag() As Boolean
        Get
            Return boolSelectFlag
        End Get
        Set(ByVal value As Boolean)
            boolSelectFlag = value
        End Set
    End Property

    ''' <summary>
    ''' Empty text reads as Nothing rather than an empty string; Brand and Source follow the same
    ''' rule.
    ''' </summary>
    Public Property FoodDesc() As String
        Get
            If Len(txtFoodDesc.Text) > 0 Then
                Return txtFoodDesc.Text
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As String)
            txtFoodDesc.Text = value
        End Set
    End Property

    Public Property Brand() As String
        Get
            If Len(txtBrand.Text) > 0 Then
                Return txtBrand.Text
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As String)
            txtBrand.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Text that IsNumeric rejects, such as "" or "abc", reads as Nothing; the macro and calorie
    ''' properties below use the same pattern.
    ''' </summary>
    Public Property DefaultPortion() As Double?
        Get
            If IsNumeric(txtDefaultPortion.Text) Then
                Return CDbl(txtDefaultPortion.Text)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Double?)
            Me.txtDefaultPortion.Text = value
        End Set
    End Property

    Public Property Source() As String
        Get
            If Len(txtSource.Text) > 0 Then
                Return txtSource.Text
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As String)
            txtSource.Text = value
        End Set
    End Property

    Public Property Cals() As Double?
        Get
            If IsNumeric(txtCals.Text) Then
                Return CDbl(txtCals.Text)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Double?)
            Me.txtCals.Text = value
        End Set
    End Property

    Public Property Protein() As Double?
        Get
            If IsNumeric(txtProtein.Text) Then
                Return CDbl(txtProtein.Text)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Double?)
            Me.txtProtein.Text = value
        End Set
    End Property

    Public Property Carbs() As Double?
        Get
            If IsNumeric(txtCarbs.Text) Then
                Return CDbl(txtCarbs.Text)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Double?)
            Me.txtCarbs.Text = value
        End Set
    End Property

    Public Property Fat() As Double?
        Get
            If IsNumeric(txtFat.Text) Then
                Return CDbl(txtFat.Text)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Double?)
            Me.txtFat.Text = value
        End Set
    End Property

    Public Property Alcohol() As Double?
        Get
            If IsNumeric(txtAlcohol.Text) Then
                Return CDbl(txtAlcohol.Text)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Double?)
            Me.txtAlcohol.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Setting Nothing makes the next Update_Photo show the source picture instead.
    ''' </summary>
    Public Property PhotoInDB() As Byte()
        Get
            Return bytePhoto
        End Get
        Set(ByVal value As Byte())
            bytePhoto = value
        End Set
    End Property

    ''' <summary>
    ''' Copied from the SelectUOM dialog after every add, whether or not a unit was chosen.
    ''' </summary>
    Public Property UOMChanged() As Boolean
        Get
            Return boolUOMChanged
        End Get
        Set(ByVal value As Boolean)
            boolUOMChanged = value
        End Set
    End Property

    Public Property FoodSources() As DataView
        Get
            Return dvFoodSources
        End Get
        Set(ByVal value As DataView)
            dvFoodSources = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only: nothing here reads these back; set them before load so the first graph uses
    ''' them.
    ''' </summary>
    Public WriteOnly Property ratioCarbs() As Double
        Set(ByVal value As Double)
            dblRatioCarbs = value
        End Set
    End Property

    Public WriteOnly Property ratioProtein() As Double
        Set(ByVal value As Double)
            dblRatioProtein = value
        End Set
    End Property

    Public WriteOnly Property ratioFat() As Double
        Set(ByVal value As Double)
            dblRatioFat = value
        End Set
    End Property

    Public WriteOnly Property ratioAlcohol() As Double
        Set(ByVal value As Double)
            dblRatioAlcohol = value
        End Set
    End Property

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        ' WPF defaults to en-US for formatting and parsing in the visual tree, so the language is
        ' aligned with the user's culture.
        Language = Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.Name)

        dv = New DataView(dsFoods.Tables("UOM"), "", "", DataViewRowState.CurrentRows)
        listUOM.ItemsSource = dv

        txtFoodDesc.Focus()

        ' Update_Graph and UpdateCalcCals skip their work until IsLoaded, because the caller's
        ' property setters fire TextChanged before load; these calls draw the first state.
        Update_Photo()
        Update_Graph()
        UpdateCalcCals()
    End Sub

    Private Sub Update_Photo()
        Dim bitmap As New Windows.Media.Imaging.BitmapImage
        Dim bytePic() As Byte

        ' A photo held in bytePhoto wins; otherwise the first row of the current source supplies
        ' SourcePic.
        If IsNothing(bytePhoto) Then
            ' Single quotes are doubled so the text stays one RowFilter literal, for example
            ' O'Brien becomes 'O''Brien'. With no such row there is no picture to show.
            dvFoodSources.RowFilter = "Source = '" & txtSource.Text.Replace("'", "''") & "'"
            If dvFoodSources.Count = 0 Then
                foodPic.ImageSource = Nothing
                Exit Sub
            End If
            bytePic = dvFoodSources(0)("SourcePic")
        Else
            bytePic = bytePhoto
        End If

        ' StreamSource can only be set between BeginInit and EndInit. With CacheOption None the
        ' bitmap keeps reading the MemoryStream, which is not closed here.
        bitmap.BeginInit()
        bitmap.CacheOption = Windows.Media.Imaging.BitmapCacheOption.None
        bitmap.StreamSource = New IO.MemoryStream(bytePic)
        bitmap.EndInit()
        foodPic.ImageSource = bitmap
    End Sub

    Private Sub cmdAddUOM_Click(sender As Object, e As RoutedEventArgs) Handles cmdAddUOM.Click
        ' SelectUOM shares the same dataset; a UOM_ID of -1 means no unit was chosen.
        Dim dlgUOM As New SelectUOM
        dlgUOM.dsFoods = dsFoods
        dlgUOM.Owner = Me
        dlgUOM.WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner
        ' Update the dialog size to incorporate display size factor
        Dim newsize As New LayoutSize
        newsize.Update(dlgUOM)
        dlgUOM.ShowDialog()
        UOMChanged = dlgUOM.UOMChanged
        If dlgUOM.UOM_ID <> -1 Then
            Dim rowNew As DataRow
            rowNew = dsFoods.Tables("UOM").NewRow
            rowNew.Item("_Food_ID") = Food_ID
            rowNew.Item("_UOM_ID") = dlgUOM.UOM_ID
            rowNew.Item("Desc") = dlgUOM.Desc
            rowNew.Item("Factor") = dlgUOM.Factor
            ' "CUSTOM" is what cmdDeleteUOM_Click checks before allowing a delete.
            rowNew.Item("Source") = "CUSTOM"
            dsFoods.Tables("UOM").Rows.Add(rowNew)
            ' The view has no sort, so the added row is last: with 3 units listed it lands at
            ' index 3, which is dv.Count - 1.
            listUOM.SelectedIndex = dv.Count - 1
            listUOM.ScrollIntoView(listUOM.SelectedItem)
            listUOM.Focus()
        End If

    End Sub

    Private Sub cmdDeleteUOM_Click(sender As Object, e As RoutedEventArgs) Handles cmdDeleteUOM.Click
        Dim dvr As DataRowView

        If listUOM.SelectedIndex <> -1 Then
            dvr = listUOM.SelectedItem
            ' Any _UOM_ID below 65536 is refused; for example 1 is rejected, while 70000 passes to
            ' the source check.
            If dvr("_UOM_ID") < 65536 Then
                MsgBox("The Unit of Measure - gram - cannot be deleted.", MsgBoxStyle.Exclamation, "Delete Unit of Measure")
                Exit Sub
            End If
            If dvr("SOURCE") <> "CUSTOM" Then
                MsgBox("Units of Measures from non-custom sources cannot be deleted.", MsgBoxStyle.Exclamation, "Delete Unit of Measure")
                Exit Sub
            End If
            ' Marks the row deleted, or removes it if it was added in this session; the
            ' CurrentRows view then hides it.
            dvr.Delete()
        End If
    End Sub

    Private Sub cmdSave_Click(sender As Object, e As RoutedEventArgs) Handles cmdSave.Click
        ' The window object still exists after Close, so the caller can read SaveFlag and the
        ' field properties once ShowDialog returns.
        SaveFlag = True
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        SaveFlag = False
        Me.Close()
    End Sub

    Private Sub cmdChangePic_Click(sender As Object, e As RoutedEventArgs) Handles cmdChangePic.Click

        Dim byteImage() As Byte

        ' Nothing, such as when no file is chosen, leaves the current picture unchanged.
        byteImage = GetImage.OpenImageFile()
        If Not IsNothing(byteImage) Then
            bytePhoto = byteImage
            Update_Photo()
        End If

    End Sub

    ''' <summary>
    ''' Clearing the held photo lets Update_Photo fall back to the source picture.
    ''' </summary>
    Private Sub cmdDeletePic_Click(sender As Object, e As RoutedEventArgs) Handles cmdDeletePic.Click
        PhotoInDB = Nothing
        Update_Photo()
    End Sub

    Private Sub Update_Graph()
        Dim dblCarbs, dblProtein, dblFat, dblAlcohol As Double

        ' Blank or non-numeric macro boxes count as 0 here, so a partly filled form still draws.
        If IsLoaded Then
            If Not IsNothing(Carbs) Then
                dblCarbs = Carbs
            End If
            If Not IsNothing(Protein) Then
                dblProtein = Protein
            End If
            If Not IsNothing(Fat) Then
                dblFat = Fat
            End If
            If Not IsNothing(Alcohol) Then
                dblAlcohol = Alcohol
            End If
            ctlMacroNutrientRatio.UpdateGraph(dblCarbs, dblProtein, dblFat, dblAlcohol, dblRatioCarbs, dblRatioProtein, dblRatioFat, dblRatioAlcohol)
        End If
    End Sub

    Private Sub UpdateCalcCals()
        Dim dblCalcCals, dblCarbs, dblProtein, dblFat, dblAlcohol As Double

        If IsLoaded Then
            If Not IsNothing(Carbs) Then
                dblCarbs = Carbs
            End If
            If Not IsNothing(Protein) Then
                dblProtein = Protein
            End If
            If Not IsNothing(Fat) Then
                dblFat = Fat
            End If
            If Not IsNothing(Alcohol) Then
                dblAlcohol = Alcohol
            End If
            ' Uses 4 kcal per gram for protein and carbs, 9 for fat and 7 for alcohol: protein 10,
            ' carbs 20, fat 5 and alcohol 0 give 40 + 80 + 45 = 165, shown as "165.0" with one
            ' decimal in the current culture.
            dblCalcCals = dblProtein * 4 + dblCarbs * 4 + dblFat * 9 + dblAlcohol * 7
            txtCalcCals.Text = dblCalcCals.ToString("F1")
        End If

    End Sub

    ''' <summary>
    ''' Each macro box redraws both the graph and the computed calories; the Cals box has no handler
    ''' and is not compared with the result.
    ''' </summary>
    Private Sub txtProtein_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtProtein.TextChanged
        Update_Graph()
        UpdateCalcCals()
    End Sub

    Private Sub txtCarbs_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtCarbs.TextChanged
        Update_Graph()
        UpdateCalcCals()
    End Sub

    Private Sub txtFat_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtFat.TextChanged
        Update_Graph()
        UpdateCalcCals()
    End Sub

    Private Sub txtAlcohol_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtAlcohol.TextChanged
        Update_Graph()
        UpdateCalcCals()
    End Sub

    ''' <summary>
    ''' Fixes the window at its first rendered size: Manual sizing keeps later content changes from
    ''' resizing it, and equal min and max sizes stop the user resizing it.
    ''' </summary>
    Private Sub Window_ContentRendered(sender As Object, e As EventArgs)
        SizeToContent = SizeToContent.Manual
        MinWidth = ActualWidth
        MaxWidth = ActualWidth
        MinHeight = ActualHeight
        MaxHeight = ActualHeight
    End Sub
End Class
