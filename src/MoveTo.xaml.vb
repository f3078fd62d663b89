' Moves the entries selected in the meal tab now shown on page2 to another meal tab. The four
' button handlers pass a target of 1 to 4 to Do_Move. Each tab's Tag gives the number that ends
' its grid name, "gridEntries".
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls

Public Class MoveTo
  Dim wMain As MainWindow = Application.Current.MainWindow

  Private Sub Move2Breakfast_Click(sender As Object, e As RoutedEventArgs) Handles Move2Breakfast.Click
    Do_Move(1)
  End Sub

  Private Sub Move2Lunch_Click(sender As Object, e As RoutedEventArgs) Handles Move2Lunch.Click
    Do_Move(2)
  End Sub

  Private Sub Move2Dinner_Click(sender As Object, e As RoutedEventArgs) Handles Move2Dinner.Click
    Do_Move(3)
  End Sub

  Private Sub Move2Anytime_Click(sender As Object, e As RoutedEventArgs) Handles Move2Anytime.Click
    Do_Move(4)
  End Sub

  Private Sub Do_Move(intTo As Integer)
    Dim strFrom As String = wMain.page2.tabMeals.SelectedItem.Tag
    Dim gridFrom As DataGrid = wMain.page2.FindName("gridEntries" & strFrom)
    If gridFrom.SelectedIndex = -1 Then Return
    Dim gridTo As DataGrid = wMain.page2.FindName("gridEntries" & intTo)
    ' Moving to the tab already shown does nothing.
    If CInt(strFrom) = intTo Then Return
    Dim dvTo As DataView = gridTo.ItemsSource
    ' The loop ends only when changing fkMealTime_ID drops each row from gridFrom's selection.
    While (gridFrom.SelectedItems.Count > 0)
      Dim drv As DataRowView = gridFrom.SelectedItem
      drv.BeginEdit()
      drv("fkMealTime_ID") = intTo
      drv.EndEdit()
      ' Find looks up the moved row by EntryTimeStamp, which needs dvTo to be sorted on that
      ' column. A result of -1 means the row was not found, so it is not selected.
      Dim pos As Integer = dvTo.Find(drv("EntryTimeStamp"))
      If pos > -1 Then gridTo.SelectedItems.Add(gridTo.Items(pos))
    End While
    ' Tab indices start at zero, so target 3 (Dinner) shows tab 2.
    wMain.page2.tabMeals.SelectedIndex = intTo - 1
  End Sub
End Class
