' Runs a five-page wizard window that collects a new diet plan's details and shows a live estimate
' of basal and total daily energy use, plus a recommended calorie limit. The wrapper properties
' turn control contents into typed values, returning Nothing or 0 when a box is empty or not
' numeric, so the caller can read the plan after the window closes. Almost every input handler
' calls Update_BMR_TDEE, which goes through Get_BMR to Get_kg and Get_cm, and also Get_loselbs,
' then writes the results into the ctlBMR panel. Next and Previous move between the tab pages and
' show the BMR panel and equation picker only on the middle pages.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media


Public Class NewPlanWizard

#Region "Declarations"
    ''' <summary>
    ''' Backing field for SaveCancelFlag; despite its prefix it holds a Boolean.
    ''' </summary>
    Private intSaveCancelFlag As Boolean
    ''' <summary>
    ''' Application dataset loaded in Window_Loaded; the two views below are built over its
    ''' Equations and MacroNutrientRatios tables.
    ''' </summary>
    Private dsApp As DataSet
    Private dvEquations As DataView
    Private dvMacroNutrientRatios As DataView
#End Region

#Region "Form Variables"
    ''' <summary>
    ''' True after Finish and False after Cancel, so the caller can tell whether to keep the entered
    ''' values once the window has closed.
    ''' </summary>
    Property SaveCancelFlag As Boolean
        Get
            Return intSaveCancelFlag
        End Get
        Set(value As Boolean)
            intSaveCancelFlag = value
        End Set
    End Property

    ''' <summary>
    ''' An empty box reads back as Nothing rather than an empty string; PlanDesc and DieterName
    ''' follow the same rule.
    ''' </summary>
    Property PlanName As String
        Get
            If Len(txtPlanName.Text) > 0 Then
                Return txtPlanName.Text
            Else
                Return Nothing
            End If
        End Get
        Set(value As String)
            txtPlanName.Text = value
        End Set
    End Property

    Property PlanDesc As String
        Get
            If Len(txtPlanDesc.Text) > 0 Then
                Return txtPlanDesc.Text
            Else
                Return Nothing
            End If
        End Get
        Set(value As String)
            txtPlanDesc.Text = value
        End Set
    End Property

    Property DieterName As String
        Get
            If Len(txtDieterName.Text) > 0 Then
                Return txtDieterName.Text
            Else
                Return Nothing
            End If
        End Get
        Set(value As String)
            txtDieterName.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Maps the radio buttons to 1 for male and 2 for female, or Nothing if neither is checked. The
    ''' setter acts only on 1 or 2 and leaves the buttons unchanged for any other value.
    ''' </summary>
    Property Gender As Long?
        Get
            If rbMale.IsChecked = True Then
                Return 1
            ElseIf rbFemale.IsChecked = True Then
                Return 2
            Else
                Return Nothing
            End If
        End Get
        Set(value As Long?)
            If value = 1 Then rbMale.IsChecked = True
            If value = 2 Then rbFemale.IsChecked = True
        End Set
    End Property

    Property Weight As Double?
        Get
            If IsNumeric(txtWeight.Text) Then
                Return CDbl(txtWeight.Text)
            Else
                Return Nothing
            End If
        End Get
        Set(value As Double?)
            txtWeight.Text = value
        End Set
    End Property

    ''' <summary>
    ''' CInt of an empty selection gives 0, so this getter returns 0 rather than Nothing when no
    ''' unit is chosen. CmInches, Equation and LoseKgLb behave the same way.
    ''' </summary>
    Property KgLb As Long?
        Get
            Return CInt(cbKgLbs.SelectedValue)
        End Get
        Set(value As Long?)
            cbKgLbs.SelectedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Drops any time part, so only the calendar date is returned.
    ''' </summary>
    Property DOB As Date?
        Get
            If IsNothing(txtDOB.Value) Then
                Return Nothing
            Else
                Return txtDOB.Value.Value.Date
            End If
        End Get
        Set(value As Date?)
            txtDOB.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the box filled in by txtDOB_ValueChanged, giving 0 when it is blank or not numeric.
    ''' </summary>
    Property Age As Integer
        Get
            Return IIf(IsNumeric(txtAge.Text), txtAge.Text, 0)
        End Get
        Set(value As Integer)
            txtAge.Text = value
        End Set
    End Property

    Property Feet As Double?
        Get
            If IsNumeric(txtFeet.Text) Then
                Return CDbl(txtFeet.Text)
            Else
                Return Nothing
            End If
        End Get
        Set(value As Double?)
            txtFeet.Text = value
        End Set
    End Property

    Property Inches As Double?
        Get
            If IsNumeric(txtInches.Text) Then
                Return CDbl(txtInches.Text)
            Else
                Return Nothing
            End If
        End Get
        Set(value As Double?)
            txtInches.Text = value
        End Set
    End Property

    Property CmInches As Long?
        Get
            Return CInt(cbCmInches.SelectedValue)
        End Get
        Set(value As Long?)
            cbCmInches.SelectedValue = value
        End Set
    End Property

    Property Equation As Long?
        Get
            Return CInt(cbEquation.SelectedValue)
        End Get
        Set(value As Long?)
            cbEquation.SelectedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Maps the five activity radio buttons to 1 through 5; these values index the factor array in
    ''' Update_BMR_TDEE.
    ''' </summary>
    Property ActivityLevel As Long?
        Get
            If rbAL1.IsChecked = True Then
                Return 1
            ElseIf rbAL2.IsChecked = True Then
                Return 2
            ElseIf rbAL3.IsChecked = True Then
                Return 3
            ElseIf rbAL4.IsChecked = True Then
                Return 4
            ElseIf rbAL5.IsChecked = True Then
                Return 5
            Else
                Return Nothing
            End If
        End Get
        Set(value As Long?)
            If value = 1 Then rbAL1.IsChecked = True
            If value = 2 Then rbAL2.IsChecked = True
            If value = 3 Then rbAL3.IsChecked = True
            If value = 4 Then rbAL4.IsChecked = True
            If value = 5 Then rbAL5.IsChecked = True
        End Set
    End Property

    Property StartDate As Date?
        Get
            If IsNothing(txtStartDate.Value) Then
                Return Nothing
            Else
                Return txtStartDate.Value.Value.Date
            End If
        End Get
        Set(value As Date?)
            txtStartDate.Value = value
        End Set
    End Property

    Property LoseWeight As Double?
        Get
            If IsNumeric(txtLoseWeight.Text) Then
                Return CDbl(txtLoseWeight.Text)
            Else
                Return Nothing
            End If
        End Get
        Set(value As Double?)
            txtLoseWeight.Text = value
        End Set
    End Property

    Property LoseKgLb As Long?
        Get
            Return CInt(cbLoseKgLbs.SelectedValue)
        End Get
        Set(value As Long?)
            cbLoseKgLbs.SelectedValue = value
        End Set
    End Property

    Property MaxCalories As Double?
        Get
            If IsNumeric(txtMaxCalories.Text) Then
                Return CDbl(txtMaxCalories.Text)
            Else
                Return Nothing
            End If
        End Get
        Set(value As Double?)
            txtMaxCalories.Text = value
        End Set
    End Property

    ''' <summary>
    ''' With no Else branch, non-numeric text makes the getter end without a Return, which yields
    ''' Nothing for a Double?. The other three ratio properties work the same way.
    ''' </summary>
    Property RatioCarbs As Double?
        Get
            If IsNumeric(txtCarbs.Text) Then
                Return CDbl(txtCarbs.Text)
            End If
        End Get
        Set(value As Double?)
            txtCarbs.Text = value
        End Set
    End Property

    Property RatioProtein As Double?
        Get
            If IsNumeric(txtProtein.Text) Then
                Return CDbl(txtProtein.Text)
            End If
        End Get
        Set(value As Double?)
            txtProtein.Text = value
        End Set
    End Property

    Property RatioFat As Double?
        Get
            If IsNumeric(txtFat.Text) Then
                Return CDbl(txtFat.Text)
            End If
        End Get
        Set(value As Double?)
            txtFat.Text = value
        End Set
    End Property

    Property RatioAlcohol As Double?
        Get
            If IsNumeric(txtAlcohol.Text) Then
                Return CDbl(txtAlcohol.Text)
            End If
        End Get
        Set(value As Double?)
            txtAlcohol.Text = value
        End Set
    End Property
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Sets the flag before closing so the caller sees True when it reads SaveCancelFlag
    ''' afterwards.
    ''' </summary>
    Private Sub cmdFinish_Click(sender As Object, e As RoutedEventArgs) Handles cmdFinish.Click
        SaveCancelFlag = True
        Close()
    End Sub

    ''' <summary>
    ''' Binds the equation list and macronutrient ratio list to sorted views of the current rows,
    ''' then collapses the tab headers and hides the BMR panel, because the wizard opens on its
    ''' first page.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        dsApp = Data_App.Dataset()
        dvEquations = New DataView(dsApp.Tables("Equations"), "", "Equation_ID ASC", DataViewRowState.CurrentRows)
        dvMacroNutrientRatios = New DataView(dsApp.Tables("MacroNutrientRatios"), "", "Macro_ID", DataViewRowState.CurrentRows)

        cbEquation.ItemsSource = dvEquations
        cbEquation.DisplayMemberPath = "EquationName"
        cbEquation.SelectedValuePath = "Equation_ID"
        ' An empty selection becomes "" under CStr, so the first equation is chosen by default;
        ' this fills in txtDetails through cbEquation_SelectionChanged.
        If CStr(cbEquation.SelectedValue) = "" Then cbEquation.SelectedValue = 1
        listMNR.ItemsSource = dvMacroNutrientRatios
        'Hide all the controls
        tab0.Visibility = Visibility.Collapsed
        tab1.Visibility = Visibility.Collapsed
        tab2.Visibility = Visibility.Collapsed
        tab3.Visibility = Visibility.Collapsed
        tab4.Visibility = Visibility.Collapsed
        ctlBMR.Visibility = Visibility.Collapsed
        lblEquation.Visibility = Visibility.Hidden
        cbEquation.Visibility = Visibility.Hidden
        txtDetails.Visibility = Visibility.Hidden
        horLine.Visibility = Visibility.Hidden
    End Sub

    Private Sub cbEquation_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbEquation.SelectionChanged
        ' The selected item is a row of the Equations view, so its Description column is shown as
        ' the explanation of the chosen formula.
        Dim drv As DataRowView = cbEquation.SelectedItem
        txtDetails.Text = drv("Description")
        Update_BMR_TDEE()
    End Sub

    ''' <summary>
    ''' Value 1 is centimetres, with the whole height typed in the inches box, and value 2 is feet
    ''' plus inches, matching how Get_cm reads the two boxes.
    ''' </summary>
    Private Sub cbCmInches_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbCmInches.SelectionChanged
        If cbCmInches.SelectedValue = 1 Then
            ' Clearing the feet box, and then the update below, recalculate with the height in
            ' centimetres even when the feet box was already empty.
            txtFeet.Text = ""
            ' The feet box is disabled and its label greyed, because Get_cm ignores feet in
            ' centimetre mode.
            txtFeet.IsEnabled = False
            lblFeet.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#808080"))
            Update_BMR_TDEE()
        ElseIf cbCmInches.SelectedValue = 2 Then
            txtFeet.IsEnabled = True
            lblFeet.Foreground = New SolidColorBrush(ColorConverter.ConvertFromString("#000000"))
            Update_BMR_TDEE()
        End If
    End Sub

    ''' <summary>
    ''' Pages are numbered 0 to 4; Next does nothing on the last page.
    ''' </summary>
    Private Sub cmdNext_Click(sender As Object, e As RoutedEventArgs) Handles cmdNext.Click
        Dim intPage As Integer

        'Increment the page #
        intPage = tabWizard.SelectedIndex
        If intPage = 4 Then
            Exit Sub
        Else
            intPage += 1
        End If
        tabWizard.SelectedIndex = intPage
        ' The BMR panel and equation picker show only on pages 1 to 3. For example, going from
        ' page 3 to page 4 hides them again.
        If intPage = 4 Then
            ctlBMR.Visibility = Visibility.Collapsed
            lblEquation.Visibility = Visibility.Hidden
            cbEquation.Visibility = Visibility.Hidden
            txtDetails.Visibility = Visibility.Hidden
            horLine.Visibility = Visibility.Hidden
        Else
            ctlBMR.Visibility = Visibility.Visible
            lblEquation.Visibility = Visibility.Visible
            cbEquation.Visibility = Visibility.Visible
            txtDetails.Visibility = Visibility.Visible
            horLine.Visibility = Visibility.Visible
        End If
        ' Only the middle pages pass their index to the BMR panel, so it gets a level of 1, 2 or
        ' 3.
        If intPage > 0 And intPage < 4 Then
            ctlBMR.Set_Level(intPage)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors cmdNext_Click: Previous does nothing on page 0, and moving back to page 0 hides the
    ''' panel again.
    ''' </summary>
    Private Sub cmdPrev_Click(sender As Object, e As RoutedEventArgs) Handles cmdPrev.Click
        Dim intPage As Integer

        'Decrement the page #
        intPage = tabWizard.SelectedIndex
        If intPage = 0 Then
            Exit Sub
        Else
            intPage -= 1
        End If
        tabWizard.SelectedIndex = intPage
        If intPage = 0 Then
            ctlBMR.Visibility = Visibility.Collapsed
            lblEquation.Visibility = Visibility.Hidden
            cbEquation.Visibility = Visibility.Hidden
            txtDetails.Visibility = Visibility.Hidden
            horLine.Visibility = Visibility.Hidden
        Else
            ctlBMR.Visibility = Visibility.Visible
            lblEquation.Visibility = Visibility.Visible
            cbEquation.Visibility = Visibility.Visible
            txtDetails.Visibility = Visibility.Visible
            horLine.Visibility = Visibility.Visible
        End If
        If intPage > 0 And intPage < 4 Then
            ctlBMR.Set_Level(intPage)
        End If
    End Sub

    ''' <summary>
    ''' Clears the flag so the caller discards the entered values.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        SaveCancelFlag = False
        Close()
    End Sub

    ''' <summary>
    ''' Fills the age box from the date of birth, which in turn sets off the BMR update through
    ''' txtAge_TextChanged. Clearing the date also clears the age.
    ''' </summary>
    Private Sub txtDOB_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object)) Handles txtDOB.ValueChanged
        Dim birthdate As Date
        Dim intAge As Integer

        If IsNothing(txtDOB.Value) = False Then
            birthdate = txtDOB.Value.Value.Date
            intAge = Date.Today.Year - birthdate.Year
            ' Subtracts a year if this year's birthday has not yet come. For example, for someone
            ' born in December, a year difference of 24 while it is still March gives 23.
            If birthdate > Date.Today.AddYears(-intAge) Then intAge -= 1
            txtAge.Text = intAge
        Else
            txtAge.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Copies the chosen preset's percentages into the four ratio boxes; their TextChanged handlers
    ''' then move the matching progress bars.
    ''' </summary>
    Private Sub listMNR_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles listMNR.SelectionChanged
        Dim drv As DataRowView
        drv = listMNR.SelectedItem
        txtProtein.Text = drv("Protein")
        txtCarbs.Text = drv("Carbs")
        txtFat.Text = drv("Fat")
        txtAlcohol.Text = drv("Alcohol")
        txtMacroDesc.Text = drv("MacroDesc")
    End Sub

    Private Sub txtProtein_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtProtein.TextChanged
        ' Non-numeric text shows as an empty bar (0) instead of raising an error. The same applies
        ' to the three handlers below.
        progProtein.Value = IIf(IsNumeric(txtProtein.Text), txtProtein.Text, 0)
    End Sub

    Private Sub txtCarbs_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtCarbs.TextChanged
        progCarbs.Value = IIf(IsNumeric(txtCarbs.Text), txtCarbs.Text, 0)
    End Sub

    Private Sub txtFat_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtFat.TextChanged
        progFat.Value = IIf(IsNumeric(txtFat.Text), txtFat.Text, 0)
    End Sub

    Private Sub txtAlcohol_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtAlcohol.TextChanged
        progAlcohol.Value = IIf(IsNumeric(txtAlcohol.Text), txtAlcohol.Text, 0)
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Returns weight in kilograms. Unit value 2 means pounds, so for example 176 lb / 2.20462
    ''' gives about 79.83 kg; any other unit passes the number through unchanged, and a blank box
    ''' gives 0.
    ''' </summary>
    Private Function Get_kg() As Double
        Dim dblWeight As Double
        Dim dblLBtoKG As Double = 1
        'Get the dieter's weight (convert to kgs if necessary)
        dblWeight = IIf(IsNumeric(txtWeight.Text), txtWeight.Text, 0)
        If KgLb = 2 Then dblLBtoKG = 2.20462
        Return dblWeight / dblLBtoKG
    End Function

    ''' <summary>
    ''' Returns height in centimetres. In feet-and-inches mode, 5 ft 11 in becomes 71 in / 0.393701,
    ''' about 180.34 cm; otherwise the inches box is taken to hold centimetres already.
    ''' </summary>
    Private Function Get_cm() As Double
        Dim intFeettoCM As Double
        Dim intFeet As Double
        Dim intInches As Double

        intFeet = IIf(IsNumeric(txtFeet.Text), txtFeet.Text, 0)
        intInches = IIf(IsNumeric(txtInches.Text), txtInches.Text, 0)
        If CmInches = 2 Then
            intFeettoCM = ((intFeet * 12) + intInches) / 0.393701
        Else
            intFeettoCM = intInches
        End If
        Return intFeettoCM
    End Function

    ''' <summary>
    ''' Returns the weekly loss target in pounds. Unit value 1 means kilograms, so 0.5 kg * 2.20462
    ''' gives about 1.10 lb; other units pass through unchanged.
    ''' </summary>
    Private Function Get_loselbs() As Double
        Dim lbloseweight As Double
        Dim dblKGtoLB As Double = 1
        'Get how much weight they want to lose per week (convert to lbs if necessary)
        lbloseweight = IIf(IsNumeric(txtLoseWeight.Text), txtLoseWeight.Text, 0)
        If LoseKgLb = 1 Then dblKGtoLB = 2.20462
        Return lbloseweight * dblKGtoLB
    End Function


    ''' <summary>
    ''' Picks a formula by the selected equation ID, 1 to 3; any other ID leaves the result at 0.
    ''' Any gender other than 1, including none, uses the female branch. CInt rounds each result.
    ''' For example, the Mifflin St. Jeor male formula with 80 kg, 180 cm and age 30 gives 799.2 +
    ''' 1125 - 147.6 + 5 = 1781.6, which becomes 1782.
    ''' </summary>
    Private Function Get_BMR() As Double
        Dim intAge As Integer
        Dim dblBMR As Double = 0

        intAge = IIf(IsNumeric(txtAge.Text), txtAge.Text, 0) 'Get the age
        Select Case Equation 'Get the equation
            Case 1
                If Gender = 1 Then  'Harris Benedict -- MALE
                    dblBMR = CInt(66.47 + (13.75 * Get_kg()) + (5.003 * Get_cm()) - (6.755 * intAge))
                Else 'Harris Benedict -- FEMALE
                    dblBMR = CInt(655.1 + (9.563 * Get_kg()) + (1.85 * Get_cm()) - (4.676 * intAge))
                End If
            Case 2
                If Gender = 1 Then  'Revised Harris Benedict -- MALE
                    dblBMR = CInt(88.362 + (13.397 * Get_kg()) + (4.799 * Get_cm()) - (5.677 * intAge))
                Else 'Revised Harris Benedict -- FEMALE
                    dblBMR = CInt(447.593 + (9.247 * Get_kg()) + (3.098 * Get_cm()) - (4.33 * intAge))
                End If
            Case 3
                If Gender = 1 Then  'Mifflin St. Jeor -- MALE
                    dblBMR = CInt((9.99 * Get_kg()) + (6.25 * Get_cm()) - (4.92 * intAge) + 5)
                Else 'Mifflin St. Jeor -- FEMALE
                    dblBMR = CInt((9.99 * Get_kg()) + (6.25 * Get_cm()) - (4.92 * intAge) - 161)
                End If
        End Select
        Return dblBMR
    End Function

    ''' <summary>
    ''' Recomputes the three figures shown in the BMR panel. Many control events can fire during
    ''' window construction, before the controls and dataset are ready, which is why the IsLoaded
    ''' check comes first.
    ''' </summary>
    Private Sub Update_BMR_TDEE()
        Dim intBMR As Integer
        Dim dblFactor(5) As Double
        Dim intCalculated As Integer
        Dim intActivityLevel As Integer

        'Don't try to update if the form isn't loaded
        If IsLoaded = False Then Exit Sub
        intBMR = Get_BMR() 'Get BMR
        ' IsNumeric(Nothing) is False, so with no activity level checked the index is 0 and the
        ' factor is 1, making total energy equal to BMR.
        intActivityLevel = IIf(IsNumeric(ActivityLevel), ActivityLevel, 0) 'Get Activity Lvl
        ' Index 0 is the no-selection case; indexes 1 to 5 match the five activity radio buttons.
        dblFactor(0) = 1 'Array of activity factors
        dblFactor(1) = 1.2
        dblFactor(2) = 1.375
        dblFactor(3) = 1.55
        dblFactor(4) = 1.725
        dblFactor(5) = 1.9
        ctlBMR.txtBMR.Text = intBMR
        ctlBMR.txtTEE.Text = CInt(intBMR * dblFactor(intActivityLevel))
        ' Takes 500 calories a day off total energy for each pound of weekly loss. For example, a
        ' BMR of 1800 at level 3 gives 1800 * 1.55 = 2790; a 1 lb goal makes it 2290, while 0.5 kg
        ' (about 1.10 lb) gives 2238.85, which rounds to 2239 when stored as an Integer.
        intCalculated = (intBMR * dblFactor(intActivityLevel)) - (Get_loselbs() * 500)
        ctlBMR.txtRecommended.Text = intCalculated
    End Sub

#End Region

#Region "UI Event Handlers"
    ''' <summary>
    ''' Each handler from here to cbLoseKgLbs_SelectionChanged feeds one input into the live
    ''' recalculation.
    ''' </summary>
    Private Sub rbMale_Checked(sender As Object, e As RoutedEventArgs) Handles rbMale.Checked
        Update_BMR_TDEE()
    End Sub

    Private Sub rbFemale_Checked(sender As Object, e As RoutedEventArgs) Handles rbFemale.Checked
        Update_BMR_TDEE()
    End Sub

    Private Sub txtWeight_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtWeight.TextChanged
        Update_BMR_TDEE()
    End Sub

    Private Sub cbKgLbs_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbKgLbs.SelectionChanged
        Update_BMR_TDEE()
    End Sub

    Private Sub txtAge_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtAge.TextChanged
        Update_BMR_TDEE()
    End Sub

    Private Sub txtFeet_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtFeet.TextChanged
        Update_BMR_TDEE()
    End Sub

    Private Sub txtInches_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtInches.TextChanged
        Update_BMR_TDEE()
    End Sub

    Private Sub rbAL1_Checked(sender As Object, e As RoutedEventArgs) Handles rbAL1.Checked
        Update_BMR_TDEE()
    End Sub

    Private Sub rbAL2_Checked(sender As Object, e As RoutedEventArgs) Handles rbAL2.Checked
        Update_BMR_TDEE()
    End Sub

    Private Sub rbAL3_Checked(sender As Object, e As RoutedEventArgs) Handles rbAL3.Checked
        Update_BMR_TDEE()
    End Sub

    Private Sub rbAL4_Checked(sender As Object, e As RoutedEventArgs) Handles rbAL4.Checked
        Update_BMR_TDEE()
    End Sub

    Private Sub rbAL5_Checked(sender As Object, e As RoutedEventArgs) Handles rbAL5.Checked
        Update_BMR_TDEE()
    End Sub

    Private Sub txtLoseWeight_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtLoseWeight.TextChanged
        Update_BMR_TDEE()
    End Sub

    Private Sub cbLoseKgLbs_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbLoseKgLbs.SelectionChanged
        Update_BMR_TDEE()
    End Sub

    Private Sub cmdUseRecommended_Click(sender As Object, e As RoutedEventArgs) Handles cmdUseRecommended.Click
        'If the recommended value is numeric, copy it to the max calories text
        If IsNumeric(ctlBMR.txtRecommended.Text) = True Then txtMaxCalories.Text = ctlBMR.txtRecommended.Text
    End Sub


    ''' <summary>
    ''' Once the first layout is drawn, the window is fixed at that size, so switching pages with
    ''' different content cannot resize it.
    ''' </summary>
    Private Sub Window_ContentRendered(sender As Object, e As EventArgs)
        SizeToContent = SizeToContent.Manual
        MinWidth = ActualWidth
        MinHeight = ActualHeight
        MaxWidth = ActualWidth
        MaxHeight = ActualHeight
    End Sub
#End Region


End Class
