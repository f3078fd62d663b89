''' <summary>
''' Dialog in which the user picks a unit of measure for the food being edited, from the units of
''' Foods.db that the food does not have yet, or defines a new one. UOM_ID stays -1 when the window
''' closes without a pick.
''' </summary>
Public Class SelectUOM

    Private dv As DataView

    Public Property dsFoods As DataSet
    Public ReadOnly Property UOM_ID As Long = -1
    Public ReadOnly Property Desc As String
    Public ReadOnly Property Factor As Double
    Public ReadOnly Property UOMChanged As Boolean

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        Data_Manager.InitializeFoodData()
        dv = New DataView(Data_Manager.Foods.Tables("UOM"), "", "[Desc] ASC, Factor ASC", DataViewRowState.CurrentRows)
        Update_Filter()
        listUOM.ItemsSource = dv
    End Sub

    ''' <summary>
    ''' Hides the units that the food already has.
    ''' </summary>
    Private Sub Update_Filter()
        Dim strIDs As String = ""
        For Each row As DataRow In dsFoods.Tables("UOM").Select()
            strIDs = strIDs & "," & row("_UOM_ID")
        Next
        If strIDs <> "" Then dv.RowFilter = "UOM_ID NOT IN (" & strIDs.Substring(1) & ")"
    End Sub

    Private Sub cmdNewUOM_Click(sender As Object, e As RoutedEventArgs) Handles cmdNewUOM.Click
        If Len(txtNewDesc.Text) = 0 OrElse Not IsNumeric(txtNewGrams.Text) OrElse CDbl(txtNewGrams.Text) <= 0 Then
            MsgBox("Please enter the name of the unit and its weight in grams.", MsgBoxStyle.Exclamation, "Define Unit of Measure")
            Exit Sub
        End If
        ' Factor is in multiples of 100 g, so 30 grams give 0.3.
        Dim lngID As Long = Data_Manager.AddCustomUOM(txtNewDesc.Text, CDbl(txtNewGrams.Text) / 100)
        _UOMChanged = True
        txtNewDesc.Text = ""
        txtNewGrams.Text = ""
        For i As Integer = 0 To dv.Count - 1
            If dv(i)("UOM_ID") = lngID Then listUOM.SelectedIndex = i
        Next
        listUOM.ScrollIntoView(listUOM.SelectedItem)
    End Sub

    Private Sub cmdSelect_Click(sender As Object, e As RoutedEventArgs) Handles cmdSelect.Click
        If listUOM.SelectedIndex = -1 Then Exit Sub
        Dim dvr As DataRowView = listUOM.SelectedItem
        _UOM_ID = dvr("UOM_ID")
        _Desc = dvr("Desc")
        _Factor = dvr("Factor")
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub Window_Closed(sender As Object, e As EventArgs)
        Data_Manager.CloseFoodData()
    End Sub

End Class
