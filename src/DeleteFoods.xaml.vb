' Shows each food source in Foods.db with how many foods it holds, and deletes the one the user
' picks. Window_Initialized binds a sorted DataView to listItems. cmdDelete_Click deletes the
' source from the database and then from that view. Window_Closing releases the shared connection
' and, after any deletion, disposes Data_Foods.
Imports System
Imports System.Data
Imports System.Windows
Imports System.Data.SQLite

Public Class DeleteFoods

    Dim conFoods As SQLiteConnection
    Dim boolDeleted As Boolean = False

    Private Sub Window_Initialized(sender As Object, e As EventArgs)

        Data_Foods.CreateNew()
        ' Pooling=false makes Close release the database file rather than return the connection to
        ' a pool.
        conFoods = New SQLiteConnection(ConnectionStringPrefix & "Foods.db;Pooling=false")

        ' The LEFT OUTER JOIN keeps sources that have no foods, and Count(Food_ID) skips the null
        ' IDs, so such a source shows qty 0 rather than 1.
        Dim sqlQueryString As String = vbCrLf & "SELECT Sources.Source, Sources.SourceDesc, Sources.SourceVersion, Sources.SourcePic, Count(Food_ID) as qty FROM Sources" & vbCrLf & _
                                       "LEFT OUTER JOIN Food on Food.Source = Sources.Source" & vbCrLf & _
                                       "GROUP BY Sources.Source;"

        Dim daList As New SQLiteDataAdapter(sqlQueryString, conFoods)
        Dim DS_SourceList As New DataSet
        daList.Fill(DS_SourceList, "Sources")

        Dim DV_SourceList As New DataView(DS_SourceList.Tables("Sources"))
        DV_SourceList.Sort = "Source"
        ' CurrentRows hides rows marked deleted, so drv.Delete in the delete handler drops the
        ' entry from the list without a requery.
        DV_SourceList.RowStateFilter = DataViewRowState.CurrentRows

        listItems.ItemsSource = DV_SourceList


    End Sub

    Private Sub cmdDelete_Click(sender As Object, e As RoutedEventArgs) Handles cmdDelete.Click

        Dim drv As DataRowView = listItems.SelectedItem

        If listItems.SelectedIndex = -1 Then

            Dim sMsg As String = "There is no item selected."

            MsgBox(sMsg, MsgBoxStyle.Exclamation, "Delete Database")
            Return

        ElseIf drv("Source") = "CUSTOM" Then

            Dim sMsg As String = "You cannot delete the CUSTOM database."

            MsgBox(sMsg, MsgBoxStyle.Exclamation, "Delete Database")
            Return

        Else

            Dim sMsg As String = "Are you sure you want to delete this database?"

            If MsgBox(sMsg, MsgBoxStyle.Question + MsgBoxStyle.OkCancel, "Delete Database") = MsgBoxResult.Cancel Then

            Else
                Dim sDelete As String = drv("Source")

                ' Foreign keys are switched on only for this delete, so constraints on tables
                ' referencing Sources are enforced. VACUUM then rebuilds the file to reclaim the
                ' freed space.
                Dim sql As String = vbCrLf & "PRAGMA foreign_keys = 1;" & vbCrLf & _
                                    "DELETE FROM Sources WHERE Source = @Source;" & vbCrLf &
                                    "VACUUM;" & vbCrLf & _
                                    "PRAGMA foreign_keys = 0;"

                Dim comFoods As SQLiteCommand
                comFoods = New SQLiteCommand(sql, conFoods)
                comFoods.Parameters.AddWithValue("@Source", sDelete)

                conFoods.Open()
                comFoods.ExecuteNonQuery()
                conFoods.Close()

                drv.Delete()

                boolDeleted = True

            End If

        End If

    End Sub

    Private Sub Window_Closing(sender As Object, e As ComponentModel.CancelEventArgs)

        ' Data_Foods is disposed only if a source was removed and it reports being initialized.
        If boolDeleted = True Then
            If Data_Foods.Initialized = True Then Data_Foods.Dispose()
        End If

        conFoods.Dispose()

    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As RoutedEventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub Window_ContentRendered(sender As Object, e As EventArgs)

        ' Once laid out, the rendered size becomes the minimum and the width is fixed, so the
        ' window can only grow taller, and Row1's height cap is lifted to take that growth.
        Me.SizeToContent = SizeToContent.Manual
        Me.MinWidth = Me.ActualWidth
        Me.MinHeight = Me.ActualHeight
        Me.MaxWidth = Me.ActualWidth

        Row1.MaxHeight = Double.PositiveInfinity

    End Sub

End Class
