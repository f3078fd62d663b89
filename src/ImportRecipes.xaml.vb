Imports System.Data.SQLite
Imports System.IO
Imports System.Windows
Imports System.Windows.Media.Imaging

''' <summary>
''' Window that shows a recipe database's source details and imports its recipes.
''' </summary>
Public Class ImportRecipes
    'Imports a SQLite Database and load plan details / import data

    'Global variables for the selected file and source name
    Dim strFileName As String
    Dim strSource As String
    'On open file button click bring up open file dialog, store the name, check database / table format, and load relevant details & enable import
    Private Sub cmdOpenFile_Click(sender As Object, e As RoutedEventArgs) Handles cmdOpenFile.Click

        'Prepare an open file dialog that is limited to SQLite database dtype
        Dim OpenFileDialog As New Microsoft.Win32.OpenFileDialog
        OpenFileDialog.Filter = "FoodPlanner Database (*.db)|*.db|All files (*.*)|*.*"

        'If user cancelled the dialog there is nothing to open
        If OpenFileDialog.ShowDialog() = False Then
            ' A cancelled dialog keeps the previous selection and the Import button state.
            Exit Sub
        End If

        'If user went to open a file get the connection and load in the details and show it on the window
        strFileName = OpenFileDialog.FileName
        cmdImport.IsEnabled = False
        Dim sourceConnection = New SQLiteConnection("data source=" & strFileName)
        Dim sourceDataSet As New DataSet
        Dim sourceDA As New SQLiteDataAdapter
        Dim sourceDt As New DataTable
        Try

            'Get the info table
            sourceDA.SelectCommand = New SQLiteCommand("SELECT * FROM Sources", sourceConnection)
            sourceDA.Fill(sourceDataSet, "Sources")
            sourceDt = sourceDataSet.Tables("Sources")

            ' Only the first Sources row is read; its Source name is passed on to the import.
            strSource = sourceDt.Rows(0).Item("Source")
            txtPath.Text = strFileName
            txtSource.Text = strSource
            txtDescription.Text = sourceDt.Rows(0).Item("SourceDesc")
            txtVersion.Text = sourceDt.Rows(0).Item("SourceVersion")
            Dim biImage As BitmapImage = New BitmapImage
            biImage.BeginInit()
            ' OnLoad decodes the picture during EndInit, so the memory stream is not needed
            ' afterwards.
            biImage.CacheOption = BitmapCacheOption.OnLoad
            Dim byImage() As Byte = CType(sourceDt.Rows(0).Item("SourcePic"), Byte())
            biImage.StreamSource = New MemoryStream(byImage)
            biImage.EndInit()
            foodPic.ImageSource = biImage
            ' Import is enabled only after every field has loaded without an exception.
            cmdImport.IsEnabled = True

        Catch ex As Exception
            MsgBox("An error occured opening the database file. Please verify the file you selected and try again!" & vbCrLf & vbCrLf & ex.Message, vbCritical, "File Open Error")
        Finally
            sourceDA.Dispose()
            sourceConnection.Dispose()
            sourceDt.Dispose()
            sourceDataSet.Dispose()
        End Try

    End Sub

    'User prompted to import
    Private Sub cmdImport_Click(sender As Object, e As RoutedEventArgs) Handles cmdImport.Click
        ' The message, page refresh and close happen only when the import reports success;
        ' otherwise the window stays open.
        If Data_Recipes.Import(strSource, strFileName) = True Then
            MsgBox("Successfully imported recipe database!", MsgBoxStyle.Information, "Database Import")
            If Not IsNothing(Application.Current.MainWindow.FindName("FoodPlannerMain").page3) Then
                Application.Current.MainWindow.FindName("FoodPlannerMain").page3 = Nothing
                Application.Current.MainWindow.FindName("FoodPlannerMain").page3 = New Page3
                ' Unlike the diet plan import, the rebuilt recipe page is also shown in the
                ' main frame.
                Application.Current.MainWindow.FindName("FramePage").Content = Application.Current.MainWindow.FindName("FoodPlannerMain").page3
            End If
            Me.Close()
        End If

    End Sub

    Private Sub Window_ContentRendered(sender As Object, e As EventArgs)
        'Hack to restrict the upper size without restricting content
        Me.SizeToContent = System.Windows.SizeToContent.Manual
        Me.MinWidth = Me.ActualWidth
        Me.MinHeight = Me.ActualHeight
        Me.MaxWidth = Me.ActualWidth
        Me.MaxHeight = Me.ActualHeight
    End Sub

End Class
