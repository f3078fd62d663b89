Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class Selector

    Private dv As DataView
    Private Kcals As Double

    Private strUOMDesc As String
    Private dblUOMFactor As Double
    Private boolSelectFlag As Boolean

    Public Property UOMDesc As String
        Get
            Return strUOMDesc
        End Get
        Set(value As String)
            strUOMDesc = value
        End Set
    End Property

    Public Property UOMFactor As Double
        Get
            Return dblUOMFactor
        End Get
        Set(value As Double)
            dblUOMFactor = value
        End Set
    End Property

    Public Property SelectFlag As Boolean?
        Get
            Return boolSelectFlag
        End Get
        Set(value As Boolean?)
            boolSelectFlag = value
        End Set
    End Property

    Private Sub cmdSelect_Click(sender As Object, e As RoutedEventArgs) Handles cmdSelect.Click

        'the Selection is made from either clicking the command button or pressing enter

        Call Selection_Made()

    End Sub

    Public Sub UpdateUOM(dtUOM As DataTable, dblKcals As Double, intDefault As Long)

        'this is the intial call so the Kcals will need to be read to the form level variable

        Kcals = dblKcals

        'binds the data table to the combo

        If dtUOM.Rows.Count > 0 Then

            ' The table needs Desc, DescFactor, ID and Factor columns; the view is sorted by Desc
            ' with no filter.
            dv = New DataView(dtUOM, "", "[Desc]", DataViewRowState.CurrentRows)

            ' Only rounded when units exist; an empty table keeps the raw value.
            Kcals = Math.Round(dblKcals, 1)

            cbUOM.ItemsSource = dv
            cbUOM.DisplayMemberPath = "DescFactor"
            cbUOM.SelectedValuePath = "ID"

            ' Setting the default raises SelectionChanged, which recalculates the total; an ID not
            ' in the list leaves no unit selected.
            cbUOM.SelectedValue = intDefault

            txtPortion.Text = ""
            txtNotes.Text = ""

        Else

            cbUOM.ItemsSource = Nothing

            txtPortion.Text = ""
            txtNotes.Text = ""

        End If

        'reset
        Call SetFocus()

    End Sub

    Private Sub cmdReset_Click(sender As Object, e As RoutedEventArgs) Handles cmdReset.Click

        txtPortion.Text = ""
        txtNotes.Text = ""
        Call SetFocus()

    End Sub

    Private Sub txtPortion_ValueChanged() Handles txtPortion.ValueChanged

        'the update will be made from either changing the portion or changing the combo

        Call UpdateTotalCals()

    End Sub

    Private Sub cbUOM_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbUOM.SelectionChanged

        'the update will be made from either changing the portion or changing the combo

        Call UpdateTotalCals()

    End Sub

    Private Sub UpdateTotalCals()

        Dim strPortion As String
        Dim dblFactor As Double

        ' Change events can fire while the XAML is still loading, before both controls exist, so
        ' the total is only computed once both can be found.
        If Me.FindName("txtPortion") Is Nothing Or Me.FindName("cbUOM") Is Nothing Then

            'simply exit

        Else

            strPortion = txtPortion.Text

            'risk is that the user put something that's not numeric
            If Not IsNumeric(strPortion) Then strPortion = "0"

            ' -1 means no food item is selected, so the total shows 0.0 whatever portion and unit
            ' are entered.
            If Kcals = -1 Then
                dblFactor = 0
            Else
                ' With no unit selected the factor stays 0, giving 0.0.
                If cbUOM.SelectedIndex > -1 Then dblFactor = CType(cbUOM.SelectedItem, DataRowView)("Factor")
            End If

            ' Kcals 1.5, portion 2 and factor 30 show "90.0".
            txtKcals.Text = (Kcals * CDbl(strPortion) * dblFactor).ToString("F1")

        End If

    End Sub

    Private Sub txtPortion_KeyDown(sender As Object, e As KeyEventArgs) Handles txtPortion.KeyDown

        'ENTER KEY MADE SELECTION
        'ANY OF THE KEYS MADE THE SELECTOR OPEN 

        If e.Key = Key.Enter And Not txtPortion.IsOpen Then

            Call Selection_Made()

        End If

        ' Plus or minus keys open the calculator, and Enter only confirms while it is closed.
        If (e.Key = Key.OemPlus Or e.Key = Key.OemMinus Or e.Key = Key.Add Or e.Key = Key.Subtract) And Not txtPortion.IsOpen Then

            txtPortion.IsOpen = True

        End If

    End Sub

    Private Sub Selection_Made()
        Dim wndMe As Window

        wndMe = Window.GetWindow(Me)

        If Kcals = -1 Then
            'its possible that a valid portion and UOM is entered but the item was not selected
            'don't reset the UOM combo and remind the user to pick a food item
            MsgBox("There is no item selected.", MsgBoxStyle.Exclamation, "Select Food Item")
            Exit Sub
        End If

        Dim drV As DataRowView = cbUOM.SelectedItem

        If IsNothing(drV) Then
            MsgBox("There is no unit of measure selected.", MsgBoxStyle.Exclamation, "Select Unit of Measure")
            Exit Sub
        End If

        'these are the return properties to the Daily Calendar container that are picked up in its ChildSelected_SelectFlagChanged() function

        strUOMDesc = drV("Desc")
        dblUOMFactor = drV("Factor")

        ' Set after the unit values, so the container reads them when it reacts to the flag.
        SelectFlag = True

        wndMe.Close()

    End Sub

    Public Sub SetFocus()

        Call Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.First))

    End Sub

End Class
