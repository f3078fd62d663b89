' Converts a value between two units of the same kind, where radio buttons choose weight, volume
' or temperature. Both unit combo boxes share one sorted DataView over the app's Units table, so
' changing its row filter narrows both lists at once. Typing on either side recomputes the other
' side from the ratio of the two units' Factor columns. Every recomputation ends by rewriting a
' summary line. Two flags suppress change events that the code raises itself, so writing one text
' box does not trigger the opposite conversion.
Imports System.Data.SQLite
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports Microsoft

Public Class Conversions
    Dim dv As DataView
    Private Sub Window_Initialized(sender As Object, e As EventArgs)
        Language = XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.Name)
        ' The filter starts empty; the radio handlers later replace RowFilter with a unit type.
        dv = New DataView(Data_App.Dataset.Tables("Units"), "", "LongDesc ASC", DataViewRowState.CurrentRows)
        cbLeft.ItemsSource = dv
        cbLeft.SelectedValuePath = "Unit_ID"
        cbLeft.DisplayMemberPath = "LongDesc"
        cbRight.ItemsSource = dv
        cbRight.SelectedValuePath = "Unit_ID"
        cbRight.DisplayMemberPath = "LongDesc"
        ' Checking weight here runs rbWeight_Checked, which sets the filter, the default units and
        ' the first result, so dv must already be bound to both combos.
        rbWeight.IsChecked = True
    End Sub

    ''' <summary>
    ''' Each flag is set around a change the code makes itself, so the matching event handlers skip
    ''' conversion, and is cleared right after.
    ''' </summary>
    Dim boolIgnoreTextChange, boolIgnoreSelChange As Boolean

    Private Sub rbWeight_Checked(sender As Object, e As RoutedEventArgs) Handles rbWeight.Checked
        ' Selection events are muted while the filter and defaults change, since an intermediate
        ' selection would convert with mismatched units.
        boolIgnoreSelChange = True
        dv.RowFilter = "Type = 'weight'"
        cbLeft.SelectedValue = 49
        cbRight.SelectedValue = 48
        boolIgnoreSelChange = False
        ' The text change is muted, and LeftChanged is called once directly after both units are
        ' set.
        boolIgnoreTextChange = True
        txtLeft.Text = 1
        LeftChanged()
        boolIgnoreTextChange = False
    End Sub

    Private Sub rbVolume_Checked(sender As Object, e As RoutedEventArgs) Handles rbVolume.Checked
        boolIgnoreSelChange = True
        dv.RowFilter = "Type = 'volume'"
        cbLeft.SelectedValue = 32
        cbRight.SelectedValue = 33
        boolIgnoreSelChange = False
        boolIgnoreTextChange = True
        txtLeft.Text = 1
        LeftChanged()
        boolIgnoreTextChange = False
    End Sub

    Private Sub rbTemp_Checked(sender As Object, e As RoutedEventArgs) Handles rbTemp.Checked
        boolIgnoreSelChange = True
        dv.RowFilter = "Type = 'temp'"
        cbLeft.SelectedValue = 1
        cbRight.SelectedValue = 2
        boolIgnoreSelChange = False
        boolIgnoreTextChange = True
        txtLeft.Text = 0
        LeftChanged()
        boolIgnoreTextChange = False
    End Sub

    Private Sub cbLeft_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbLeft.SelectionChanged
        If boolIgnoreSelChange = False Then LeftChanged()
    End Sub

    Private Sub cbRight_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbRight.SelectionChanged
        If boolIgnoreSelChange = False Then LeftChanged()
    End Sub

    Private Sub txtLeft_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtLeft.TextChanged
        If boolIgnoreTextChange = False Then LeftChanged()
    End Sub

    Private Sub txtRight_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtRight.TextChanged
        If boolIgnoreTextChange = False Then RightChanged()
    End Sub

    Private Sub LeftChanged()
        ' Non-numeric text counts as 0. For temperature the Factor ratio picks a formula: 0.5
        ' applies x*1.8+32, 1 copies the value, and 2 applies (x-32)*5/9. Any other ratio leaves
        ' the result at 0. For other types the value is scaled by left Factor over right Factor;
        ' for example, factors 2 and 0.5 with input 3 give 3*4=12.
        Dim rowLeft As DataRowView = cbLeft.SelectedItem, rowRight As DataRowView = cbRight.SelectedItem,
            dblLeft As Double = IIf(IsNumeric(txtLeft.Text), txtLeft.Text, 0), dblRight As Double
        If rbTemp.IsChecked Then
            Select Case CDbl(rowLeft("Factor") / rowRight("Factor"))
                Case 0.5
                    dblRight = dblLeft * 1.8 + 32
                Case 1
                    dblRight = dblLeft
                Case 2
                    dblRight = (dblLeft - 32) * (5 / 9)
            End Select
        Else
            dblRight = dblLeft * (rowLeft("Factor") / rowRight("Factor"))
        End If
        ' Without the flag, writing txtRight would fire RightChanged, which would rewrite txtLeft
        ' with a rounded value while the user types.
        boolIgnoreTextChange = True
        txtRight.Text = Math.Round(dblRight, 5)
        boolIgnoreTextChange = False
        Update_EndResult()
    End Sub

    ''' <summary>
    ''' Mirrors LeftChanged with the sides swapped: the ratio is right Factor over left Factor, and
    ''' the result goes to txtLeft.
    ''' </summary>
    Private Sub RightChanged()
        Dim rowLeft As DataRowView = cbLeft.SelectedItem, rowRight As DataRowView = cbRight.SelectedItem,
            dblRight As Double = IIf(IsNumeric(txtRight.Text), txtRight.Text, 0), dblLeft As Double
        If rbTemp.IsChecked Then
            Select Case CDbl(rowRight("Factor") / rowLeft("Factor"))
                Case 0.5
                    dblLeft = dblRight * 1.8 + 32
                Case 1
                    dblLeft = dblRight
                Case 2
                    dblLeft = (dblRight - 32) * (5 / 9)
            End Select
        Else
            dblLeft = dblRight * (rowRight("Factor") / rowLeft("Factor"))
        End If
        boolIgnoreTextChange = True
        txtLeft.Text = Math.Round(dblLeft, 5)
        boolIgnoreTextChange = False
        Update_EndResult()
    End Sub

    ''' <summary>
    ''' Selecting on focus and on both mouse events keeps the whole number selected, so typing
    ''' replaces it instead of inserting at the caret.
    ''' </summary>
    Private Sub txtLeft_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtLeft.GotFocus
        txtLeft.SelectAll()
    End Sub

    Private Sub txtRight_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtRight.GotFocus
        txtRight.SelectAll()
    End Sub

    Private Sub txtLeft_PreviewMouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles txtLeft.PreviewMouseUp
        txtLeft.SelectAll()
    End Sub

    Private Sub txtRight_PreviewMouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles txtRight.PreviewMouseUp
        txtRight.SelectAll()
    End Sub

    Private Sub txtLeft_PreviewMouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles txtLeft.PreviewMouseDown
        txtLeft.SelectAll()
    End Sub

    Private Sub txtRight_PreviewMouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles txtRight.PreviewMouseDown
        txtRight.SelectAll()
    End Sub

    Private Sub Update_EndResult()
        Dim rowLeft As DataRowView = cbLeft.SelectedItem, rowRight As DataRowView = cbRight.SelectedItem
        ' Reads the already rounded text of both boxes, so the summary matches what is shown.
        txtEndResult.Text = txtLeft.Text & " " & rowLeft("ShortDesc") & " = " & txtRight.Text & " " & rowRight("ShortDesc")
    End Sub

    Private Sub Window_ContentRendered(sender As Object, e As EventArgs)
        ' Fixes the window at its first rendered size by setting both the minimum and maximum to
        ' the actual size.
        SizeToContent = SizeToContent.Manual
        MinWidth = ActualWidth
        MinHeight = ActualHeight
        MaxWidth = ActualWidth
        MaxHeight = ActualHeight
    End Sub
End Class
