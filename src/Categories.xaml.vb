Imports System.Data.SQLite
Imports System.Threading
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Dialog over the caller's category DataView; set CategoryView before showing it, since Loaded
''' binds the list to it. Adds, renames and deletes change only that view; nothing here writes the
''' categories to the database.
''' </summary>
Public Class Categories
    Private dvCat As DataView

    Private boolSaveEditFlag As Boolean

    Public Property CategoryView() As DataView
        Get
            Return dvCat
        End Get
        Set(value As DataView)
            dvCat = value
        End Set
    End Property
    ''' <summary>
    ''' Returns Nothing unless the selected Category_ID is positive; the setter ignores Nothing and
    ''' non-positive IDs.
    ''' </summary>
    Public Property Category As Long?
        Get
            If listCategories.SelectedValue > 0 Then Return listCategories.SelectedValue Else Return Nothing
        End Get
        Set(value As Long?)
            If value > 0 Then listCategories.SelectedValue = value
        End Set
    End Property
    Public Property SaveEditFlag As Boolean
        Get
            Return boolSaveEditFlag
        End Get
        Set(value As Boolean)
            boolSaveEditFlag = value
        End Set
    End Property
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        ' Without this, WPF formats bound values as en-US regardless of the user's culture.
        Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.Name)

        listCategories.ItemsSource = dvCat                          ' Bind list to databound DataView
        ' Makes SelectedValue, and so the Category property, return the Category_ID column.
        listCategories.SelectedValuePath = "Category_ID"            ' Specify things should get ID as value

        ' Only cmdSelect sets this True, so closing by Cancel or the title bar leaves it False.
        boolSaveEditFlag = False                                    ' Initialize flag to NOT change the fkCategory_ID in the Edit
    End Sub

    Private Sub listCategories_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles listCategories.SelectionChanged
        If listCategories.SelectedIndex <> -1 Then
            Dim drvCat As DataRowView = listCategories.SelectedItem                                                         ' Get ID from selected row
            ' The meals are re-read from the database on every selection; Fill opens and closes
            ' this connection itself.
            Dim cn As New SQLiteConnection(DB_Connect.ConnectionStringPrefix & "Recipes.db;Pooling=false")
            Dim ds As New DataSet                                                                                           ' define dataSet
            Dim cmdMeals As New SQLiteCommand("SELECT * FROM [Meals] WHERE fkCategory_ID = @param1", cn)                     ' Read MEALS with selected ID ONLY
            cmdMeals.Parameters.AddWithValue("@param1", drvCat("Category_ID"))                                               ' Add selected category to parameter
            Dim daMeals As New SQLiteDataAdapter(cmdMeals)                                                                    ' Construct the data adapter
            daMeals.Fill(ds, "Meals")                                                                                        ' Read the data from DB into dataset
            ' Empty filter keeps every row; meals are listed by description.
            Dim dvMeals As DataView = New DataView(ds.Tables("Meals"), "", "Desc ASC", DataViewRowState.CurrentRows)         ' Create the dataview
            listMeals.ItemsSource = dvMeals

            listCategories.ScrollIntoView(listCategories.SelectedItem)                                                      ' Scroll newly selected item into view
            ' Returns focus to the list after an add or a programmatic selection so arrow keys
            ' keep working.
            listCategories.Focus()
        End If
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        boolSaveEditFlag = False     ' do not change fkCategory_ID in Edit
        Me.Close()
    End Sub

    Private Sub cmdSelect_Click(sender As Object, e As RoutedEventArgs) Handles cmdSelect.Click
        boolSaveEditFlag = True
        Me.Close()
    End Sub

    Private Sub cmdAdd_Click(sender As Object, e As RoutedEventArgs) Handles cmdAdd.Click
        Dim pmtCategory As CategoryPrompt = New CategoryPrompt                    ' Create the prompt
        pmtCategory.Title = "Add Category"                                    ' Change the title
        pmtCategory.Owner = Me                                          ' Set owner to selection window
        pmtCategory.WindowStartupLocation = WindowStartupLocation.CenterOwner ' Force owner
        Dim lsAdj As New LayoutSize
        lsAdj.Update(pmtCategory)                                     ' Update according to user
        pmtCategory.ShowDialog()                                          ' Show the Add/Edit window

        If pmtCategory.OKCancel Then                                      ' If user clicks OK
            ' EndEdit commits the new row into the table; before that it is only a pending row of
            ' the view and cannot be selected reliably.
            Dim drvCat As DataRowView = dvCat.AddNew
            ' An empty name comes back as Nothing from the prompt and is stored as DBNull, not an
            ' empty string.
            drvCat("Category") = IIf(IsNothing(pmtCategory.CatName), DBNull.Value, pmtCategory.CatName)
            drvCat.EndEdit()
            ' Selecting the new row fires SelectionChanged, which reloads the meal list for it.
            listCategories.SelectedItem = drvCat
            listCategories.ScrollIntoView(drvCat)                  ' scroll into view
        End If

    End Sub

    Private Sub cmdEdit_Click(sender As Object, e As RoutedEventArgs) Handles cmdEdit.Click
        If listCategories.SelectedIndex = -1 Then                                                               ' If no item is selected
            MsgBox("There is no item selected.", vbOKOnly + vbExclamation, "Edit Category")                     ' Display error
        Else
            Dim pmtCategory As CategoryPrompt = New CategoryPrompt
            Dim drvCat As DataRowView = listCategories.SelectedItem                                         ' Get the selected row's data

            pmtCategory.Title = "Edit Category"                                                               ' Change the prompt title
            ' A DBNull name shows as an empty text box.
            pmtCategory.CatName = If(IsDBNull(drvCat("Category")), Nothing, CType(drvCat("Category"), String))
            pmtCategory.Owner = Me                                                                                  ' Set owner to selection window
            pmtCategory.WindowStartupLocation = WindowStartupLocation.CenterOwner                                   ' Force owner
            Dim lsAdj As New LayoutSize
            lsAdj.Update(pmtCategory)                                     ' Update according to user
            pmtCategory.ShowDialog()                                                                                ' Show the edit window

            If pmtCategory.OKCancel Then                                                                            ' Clicked OK?
                If IsNothing(pmtCategory.CatName) Then
                    drvCat("Category") = DBNull.Value
                Else
                    drvCat("Category") = pmtCategory.CatName                                                           ' Yes - update data
                End If
                ' Note - View Closure will cause grid to be refreshed
            End If
        End If
    End Sub

    Private Sub cmdDelete_Click(sender As Object, e As RoutedEventArgs) Handles cmdDelete.Click
        If listCategories.SelectedIndex = -1 Then
            MsgBox("There is no item selected.", vbOKOnly + vbExclamation, "Delete Category")
        Else
            If MsgBox("Are you sure you want to delete this Category?" & vbCrLf & "All associated Meals and Recipes will lose this category.", vbOKCancel + vbQuestion, "Delete Entries") = vbOK Then
                Dim drvCat As DataRowView = listCategories.SelectedItem                         ' Place selected data in data row view
                ' The row is only marked Deleted; it drops out of the view, which shows current
                ' rows only, and the meal list is cleared because nothing is selected any more.
                drvCat.Delete()                                                                 ' delete the item
                listMeals.ItemsSource = Nothing
            End If
            ' Note - View Closure will cause grid to be refreshed
        End If
    End Sub

    Private Sub Window_ContentRendered(sender As Object, e As EventArgs)
        ' Now that content is rendered, lock resolution to current window size
        SizeToContent = Windows.SizeToContent.Manual
        MinWidth = ActualWidth
        MinHeight = ActualHeight
        MaxWidth = ActualWidth
        MaxHeight = ActualHeight
    End Sub

End Class
