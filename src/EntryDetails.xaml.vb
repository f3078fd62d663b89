' A WPF dialog for editing one food entry, with properties that map its text boxes to typed
' values. Numeric fields read back as Nothing when their text is blank or not numeric. Editing
' portion, factor, calories or a macronutrient recomputes the totals, which are each per-unit
' value times portion times factor. Macronutrient edits also redraw the ratio chart and recompute
' calories from grams. Every recalculation is skipped until the window has loaded, so a caller can
' fill the properties and ratios first, then show the window and read SaveCancelFlag after it
' closes.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

Public Class EntryDetails
    ''' <summary>
    ''' Starts False and only the Save button sets it True, so closing the window any other way
    ''' leaves whatever value it held before.
    ''' </summary>
    Dim intSaveCancelFlag As Boolean
    ''' <summary>
    ''' These four are set only through the write-only ratio properties and are passed unchanged to
    ''' the chart as its last four arguments; any that is never set stays 0.
    ''' </summary>
    Dim dblCarbs As Double
    Dim dblProtein As Double
    Dim dblFat As Double
    Dim dblAlcohol As Double

    Public Property SaveCancelFlag As Boolean
        Get
            Return (intSaveCancelFlag)
        End Get
        Set(value As Boolean)
            intSaveCancelFlag = value
        End Set
    End Property

    Public Property FoodDesc As String
        Get
            ' Blank text comes back as Nothing rather than an empty string, so callers can treat
            ' an empty box as missing.
            If Len(txtFoodDesc.Text) > 0 Then Return (txtFoodDesc.Text)
            Return Nothing

        End Get
        Set(value As String)
            txtFoodDesc.Text = value
        End Set
    End Property

    Public Property Portion As Double?
        Get
            ' The IsNumeric guard makes text such as "abc" or an empty box yield Nothing instead
            ' of a conversion error; both IsNumeric and CDbl go by the current culture.
            If IsNumeric(txtPortion.Text) Then Return CDbl(txtPortion.Text)
            Return Nothing

        End Get
        Set(value As Double?)
            ' Setting the text raises TextChanged, but that handler's recalculations do nothing
            ' until the window is loaded.
            txtPortion.Text = value
        End Set
    End Property

    Public Property UOM As String
        Get
            If Len(txtUOM.Text) > 0 Then Return (txtUOM.Text)
            Return Nothing

        End Get
        Set(value As String)
            txtUOM.Text = value
        End Set
    End Property

    Public Property Factor As Double?
        Get
            If IsNumeric(txtFactor.Text) Then Return CDbl(txtFactor.Text)
            Return Nothing

        End Get
        Set(value As Double?)
            txtFactor.Text = value
        End Set
    End Property

    Public Property Notes As String
        Get
            If Len(txtNotes.Text) > 0 Then Return (txtNotes.Text)
            Return Nothing

        End Get
        Set(value As String)
            txtNotes.Text = value
        End Set
    End Property

    Public Property Cals As Double?
        Get
            If IsNumeric(txtCals.Text) Then Return CDbl(txtCals.Text)
            Return Nothing

        End Get
        Set(value As Double?)
            txtCals.Text = value
        End Set
    End Property

    Public Property Protein As Double?
        Get
            If IsNumeric(txtProtein.Text) Then Return CDbl(txtProtein.Text)
            Return Nothing

        End Get
        Set(value As Double?)
            txtProtein.Text = value
        End Set
    End Property

    Public Property Carbs As Double?
        Get
            If IsNumeric(txtCarbs.Text) Then Return CDbl(txtCarbs.Text)
            Return Nothing

        End Get
        Set(value As Double?)
            txtCarbs.Text = value
        End Set
    End Property

    Public Property Fat As Double?
        Get
            If IsNumeric(txtFat.Text) Then Return CDbl(txtFat.Text)
            Return Nothing

        End Get
        Set(value As Double?)
            txtFat.Text = value
        End Set
    End Property

    Public Property Alcohol As Double?
        Get
            If IsNumeric(txtAlcohol.Text) Then Return CDbl(txtAlcohol.Text)
            Return Nothing

        End Get
        Set(value As Double?)
            txtAlcohol.Text = value
        End Set
    End Property

    Public Property TimeStamp As String
        Get
            ' Unlike the other text properties, this returns the text as it stands, empty or not.
            Return (txtTimeStamp.Text)
        End Get
        Set(ByVal value As String)
            txtTimeStamp.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Only stores the value; nothing is redrawn until the next UpdateGraph call, so set it before
    ''' the window loads or before a macronutrient edit.
    ''' </summary>
    Public WriteOnly Property ratioCarbs As Double
        Set(value As Double)
            dblCarbs = value
        End Set
    End Property

    Public WriteOnly Property ratioProtein As Double
        Set(value As Double)
            dblProtein = value
        End Set
    End Property

    Public WriteOnly Property ratioFat As Double
        Set(value As Double)
            dblFat = value
        End Set
    End Property

    Public WriteOnly Property ratioAlcohol As Double
        Set(value As Double)
            dblAlcohol = value
        End Set
    End Property

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        '=====================================================================================================
        ' Version 1.0.0
        ' Date: 2015_11_19
        ' Purpose: enable localization
        '=====================================================================================================
        Language = XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.Name)

        ' TextChanged calls made by the property setters before load were all skipped by the
        ' IsLoaded guards, so this is the first time the values passed in get totalled, charted
        ' and converted.
        UpdateTotals()
        UpdateGraph()
        UpdateCalcCals()

    End Sub
    Private Sub cmdSave_Click(sender As Object, e As RoutedEventArgs) Handles cmdSave.Click
        ' The caller reads this flag after Close to tell Save from Cancel.
        SaveCancelFlag = True
        Me.Close()
    End Sub
    Private Sub UpdateTotals()

        ' Any blank or non-numeric field stays 0 here. For example, cals 120, portion 2 and factor
        ' 0.5 give a total of 120.0, but a blank factor turns every total into 0.0.
        Dim curCarbs, curProtein, curFat, curAlcohol, curCals, curPortion, curFactor As Double

        If Me.IsLoaded Then

            If Not IsNothing(Me.Carbs) Then curCarbs = Me.Carbs.Value
            If Not IsNothing(Me.Protein) Then curProtein = Me.Protein.Value
            If Not IsNothing(Me.Fat) Then curFat = Me.Fat.Value
            If Not IsNothing(Me.Alcohol) Then curAlcohol = Me.Alcohol.Value
            If Not IsNothing(Me.Cals) Then curCals = Me.Cals.Value
            If Not IsNothing(Me.Portion) Then curPortion = Me.Portion.Value
            If Not IsNothing(Me.Factor) Then curFactor = Me.Factor.Value
            ' "F1" rounds each total to one decimal place.
            txtTotalCals.Text = (curCals * curPortion * curFactor).ToString("F1")
            txtTotalProtein.Text = (curProtein * curPortion * curFactor).ToString("F1")
            txtTotalCarbs.Text = (curCarbs * curPortion * curFactor).ToString("F1")
            txtTotalFat.Text = (curFat * curPortion * curFactor).ToString("F1")
            txtTotalAlcohol.Text = (curAlcohol * curPortion * curFactor).ToString("F1")


        End If

    End Sub

    Private Sub UpdateGraph()

        Dim curCarbs, curProtein, curFat, curAlcohol As Double

        '================================================================================================================================
        ' Update the graph
        '================================================================================================================================

        If Me.IsLoaded Then

            If Not IsNothing(Me.Carbs) Then curCarbs = Me.Carbs.Value
            If Not IsNothing(Me.Protein) Then curProtein = Me.Protein.Value
            If Not IsNothing(Me.Fat) Then curFat = Me.Fat.Value
            If Not IsNothing(Me.Alcohol) Then curAlcohol = Me.Alcohol.Value
            ' Sends both the grams entered and the stored ratio values, so the chart can set the
            ' entry against those ratios.
            ctlMacroNutrientRatio.UpdateGraph(curCarbs, curProtein, curFat, curAlcohol, dblCarbs, dblProtein, dblFat, dblAlcohol)

        End If

    End Sub

    Private Sub UpdateCalcCals()

        Dim curCarbs, curProtein, curFat, curAlcohol As Double
        Dim dblCals As Double

        '================================================================================================================================
        ' Calculate total calories based on macronutrient allocation using the total Alcohol, Fat, Carbs and Protein for the entire portion
        '================================================================================================================================

        If Me.IsLoaded Then

            If Not IsNothing(Me.Carbs) Then curCarbs = Me.Carbs.Value
            If Not IsNothing(Me.Protein) Then curProtein = Me.Protein.Value
            If Not IsNothing(Me.Fat) Then curFat = Me.Fat.Value
            If Not IsNothing(Me.Alcohol) Then curAlcohol = Me.Alcohol.Value
            ' Uses 4 kcal per gram for protein and carbs, 9 for fat and 7 for alcohol, applied to
            ' the entered values without portion or factor. For example, protein 10, carbs 20, fat
            ' 5 and alcohol 0 give 40 + 80 + 45 = 165.0.
            dblCals = (curProtein * 4) + (curCarbs * 4) + (curFat * 9) + (curAlcohol * 7)
            txtCalcCals.Text = dblCals.ToString("F1")

        End If

    End Sub

    ''' <summary>
    ''' Portion, factor and calories feed only the totals, so these handlers leave the chart and
    ''' calculated calories alone.
    ''' </summary>
    Private Sub txtPortion_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtPortion.TextChanged
        UpdateTotals()
    End Sub

    Private Sub txtFactor_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtFactor.TextChanged
        UpdateTotals()
    End Sub

    Private Sub txtCals_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtCals.TextChanged
        UpdateTotals()
    End Sub

    ''' <summary>
    ''' A macronutrient change affects the totals, the chart and the calculated calories, so all
    ''' three are refreshed.
    ''' </summary>
    Private Sub txtProtein_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtProtein.TextChanged
        UpdateTotals()
        UpdateGraph()
        UpdateCalcCals()
    End Sub

    Private Sub txtCarbs_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtCarbs.TextChanged
        UpdateTotals()
        UpdateGraph()
        UpdateCalcCals()
    End Sub

    Private Sub txtFat_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtFat.TextChanged
        UpdateTotals()
        UpdateGraph()
        UpdateCalcCals()
    End Sub

    Private Sub txtAlcohol_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtAlcohol.TextChanged
        UpdateTotals()
        UpdateGraph()
        UpdateCalcCals()
    End Sub
    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        ' Set explicitly so that a True left from an earlier use of the property does not survive
        ' a cancel.
        SaveCancelFlag = False
        Me.Close()
    End Sub

    Private Sub Window_ContentRendered(sender As Object, e As EventArgs)
        '==========================================================================================
        ' Derive the height of the window and then make the window a fixed size
        '==========================================================================================
        SizeToContent = SizeToContent.Manual
        ' After the first render the actual size is known; switching SizeToContent to Manual and
        ' pinning min and max to that size stops the window from resizing, whether the user drags
        ' it or the content changes.
        MinWidth = ActualWidth
        MinHeight = ActualHeight
        MaxWidth = ActualWidth
        MaxHeight = ActualHeight
    End Sub

End Class
