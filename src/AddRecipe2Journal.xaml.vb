' Focuses the recipe selector on load, then fixes the window at its first rendered size.
Imports System.Windows

Public Class AddRecipe2Journal
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        ctlSelectorRecipes.SetFocus()
    End Sub

    Private Sub Window_ContentRendered(sender As Object, e As EventArgs)
        ' Manual sizing stops content changes from resizing the window afterwards.
        SizeToContent = SizeToContent.Manual
        Me.MinWidth = ActualWidth
        Me.MinHeight = ActualHeight
        Me.MaxWidth = ActualWidth
        Me.MaxHeight = ActualHeight
    End Sub

End Class
