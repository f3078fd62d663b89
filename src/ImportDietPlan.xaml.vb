Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Media.Imaging

''' <summary>
''' Window that shows a shared plan file's details and imports it: its recipes first, then its
''' days, entries, favourites and options into a new personal plan whose days are shifted to the
''' chosen start date.
''' </summary>
Public Class ImportDietPlan
    'Imports a SQLite Database and load plan details / import data

    'This routine handles the loading of the form when it appears to set up the form UI, etc.
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        ' Start date defaults to today; the user can move it before importing.
        txtStartDate.Value = Date.Today
    End Sub

    'Global variables for the selected file and info
    Dim strFileName As String
    Dim strSource As String
    ''' <summary>
    ''' StartDate read from the source Options row, used as the baseline for shifting the
    ''' imported days.
    ''' </summary>
    Dim dateStartDate As Date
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

        'If user went to open a file get the connection and load in the options and show it on the window
        strFileName = OpenFileDialog.FileName
        cmdImport.IsEnabled = False
        ' Fill opens and closes this connection itself, so no explicit Open is needed.
        Dim sourceConnection = New SQLiteConnection("data source=" & strFileName)
        Dim sourceDataSet As New DataSet
        Dim sourceDA As New SQLiteDataAdapter
        Dim optionsDA As New SQLiteDataAdapter
        Try

            'Get the source info table to see what source we are importing
            sourceDA.SelectCommand = New SQLiteCommand("SELECT * FROM Sources", sourceConnection)
            sourceDA.Fill(sourceDataSet, "Sources")

            'Get the options details
            optionsDA.SelectCommand = New SQLiteCommand("SELECT * FROM Options", sourceConnection)
            optionsDA.Fill(sourceDataSet, "Options")

            'Send the data to the form
            Dim biImage As BitmapImage = New BitmapImage
            biImage.BeginInit()
            ' OnLoad decodes the picture during EndInit, so the memory stream is not needed
            ' afterwards.
            biImage.CacheOption = BitmapCacheOption.OnLoad
            ' Only the first row of Sources and of Options is read.
            Dim byImage() As Byte = CType(sourceDataSet.Tables("Sources").Rows(0).Item("SourcePic"), Byte())
            biImage.StreamSource = New IO.MemoryStream(byImage)
            biImage.EndInit()
            foodPic.ImageSource = biImage
            txtPlanName.Text = sourceDataSet.Tables("Options").Rows(0).Item("PlanName")
            txtDescription.Text = sourceDataSet.Tables("Options").Rows(0).Item("PlanDesc")
            strSource = sourceDataSet.Tables("Sources").Rows(0).Item("Source")
            dateStartDate = sourceDataSet.Tables("Options").Rows(0).Item("StartDate")

            ' Import is enabled only after every field has loaded without an exception.
            cmdImport.IsEnabled = True

        Catch ex As Exception
            MsgBox("An error occured opening the database file. Please verify the file you selected and try again!" & vbCrLf & vbCrLf & ex.Message, vbCritical, "File Open Error")
        Finally
            sourceDA.Dispose()
            sourceConnection.Dispose()
            sourceDataSet.Dispose()
        End Try

    End Sub

    'User prompted to import
    Private Sub cmdImport_Click(sender As Object, e As RoutedEventArgs) Handles cmdImport.Click

        'Import the details - first the ingredients and recipes into the plans database
        If Data_Recipes.Import(strSource, strFileName) Then

            'Reset the recipe database view on the recipe editor (if loaded)
            If Not IsNothing(Application.Current.MainWindow.FindName("FoodPlannerMain").page3) Then
                ' The recipe editor page is rebuilt so it shows the newly imported recipes.
                ' The plan copy below runs whether or not the recipe import returned True.
                Application.Current.MainWindow.FindName("FoodPlannerMain").page3 = Nothing
                Application.Current.MainWindow.FindName("FoodPlannerMain").page3 = New Page3
            End If
        End If

        'Get the timespan between start dates
        Dim strDateFormat As String = "yyyy-MM-dd 00:00:00"
        Dim dateImportStart As Date
        ' An empty picker falls back to today.
        If IsNothing(txtStartDate.Value) Then
            dateImportStart = Date.Today
        Else
            dateImportStart = txtStartDate.Value.Value.Date
        End If
        ' Whole days to move each imported day. A source start on the 1st and a chosen start
        ' on the 11th of the same month give 10. A chosen start earlier than the source start
        ' gives a negative number.
        Dim difference As Integer = DateDiff(DateInterval.Day, dateStartDate, dateImportStart)

        'Now copy the data across from the other tables - create a new database
        Dim newDatabase As String = Data_User.CreateNew()
        ' Pooling is off so that closing the connection releases the new file.
        Dim cn As SQLiteConnection = New SQLiteConnection(DB_Connect.ConnectionStringPrefix & newDatabase & ";Pooling=false")
        cn.Open()
        'Set up the command to import
        Dim objcmd As New SQLiteCommand(cn)
        'Set up the base command text
        Dim commandText As String = vbCrLf _
                                            & "ATTACH DATABASE @SourceFile AS sourcedb;" & vbCrLf _
                                            & "PRAGMA foreign_keys = 0;" & vbCrLf _
                                            & "BEGIN;" & vbCrLf _
                                            & "INSERT INTO Days SELECT * FROM sourcedb.Days;" & vbCrLf _
                                            & "COMMIT;" & vbCrLf _
                                            & "BEGIN;" & vbCrLf _
                                            & "INSERT INTO Entries SELECT * FROM sourcedb.Entries;" & vbCrLf _
                                            & "COMMIT;" & vbCrLf _
                                            & "BEGIN;" & vbCrLf _
                                            & "INSERT INTO Favorites SELECT * FROM sourcedb.Favorites;" & vbCrLf _
                                            & "COMMIT;" & vbCrLf _
                                            & "DELETE FROM OPTIONS;" & vbCrLf _
                                            & "BEGIN;" & vbCrLf _
                                            & "INSERT INTO Options SELECT * FROM sourcedb.Options;" & vbCrLf _
                                            & "COMMIT;" & vbCrLf _
                                            & "UPDATE Options SET DieterName = @DieterName;" & vbCrLf _
                                            & "UPDATE Options SET StartDate = '" & dateImportStart.ToString(strDateFormat) & "';" & vbCrLf _
                                            & "UPDATE Days SET DayDate = datetime(DayDate, '" & difference & " days');" & vbCrLf _
                                            & "DETACH sourcedb;"
        objcmd.CommandText = commandText
        ' The path and the dieter name go in as parameters, so quotes in them cannot break the
        ' SQL text.
        objcmd.Parameters.AddWithValue("@SourceFile", strFileName)
        objcmd.Parameters.AddWithValue("@DieterName", txtFullName.Text)

        'Try to run command
        Try
            objcmd.ExecuteNonQuery()

            'Add to the user database
            Dim NewRow = Data_Plans.Dataset.Tables("UserDatabases").NewRow
            NewRow("Filename") = newDatabase
            NewRow("PlanName") = txtPlanName.Text
            Data_Plans.Dataset.Tables("UserDatabases").Rows.Add(NewRow)

            'Make it active
            Data_Plans.Dataset.Tables("Config").Rows(0).Item("SelectedPlanID") = Data_Plans.Added2UserDatabases_Row("Database_ID")

            'Update the One page
            Dim pgOne As Welcome = Application.Current.MainWindow.FindName("FoodPlannerMain").page1
            Application.Current.MainWindow.FindName("FramePage").Content = pgOne
            ' The flag is raised only while the selection changes; the database is then opened
            ' explicitly.
            pgOne.boolDoNotOpenDByet = True
            pgOne.cbPlans.SelectedValue = Data_Plans.Added2UserDatabases_Row("Database_ID")
            pgOne.boolDoNotOpenDByet = False
            pgOne.Open_Database()
            pgOne.Update_Details()

            'Update the journal page
            Dim pgJournal As Journal = Application.Current.MainWindow.FindName("FoodPlannerMain").page2
            ' The journal refreshes its plan details, week, day and graph for the newly
            ' selected plan.
            pgJournal.UpdatePlanDetails()
            pgJournal.UpdateWeek()
            pgJournal.UpdateDayWeek()
            pgJournal.UpdateGraph()

            'Tell the user it worked
            MsgBox("Successfully imported diet plan!", MsgBoxStyle.Information, "Diet Plan Import")
            ' The window closes only after a successful import; on an SQLite error it stays
            ' open.
            Close()
        Catch ex As SQLiteException
            MsgBox("An error occured importing the database. Please verify the file you selected and try again!" & vbCrLf & vbCrLf & ex.Message, vbCritical, "Import Error")
        Finally
            cn.Close()
            objcmd.Dispose()
            cn.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' After the first layout, min and max size are fixed to the rendered size, so the window
    ''' keeps its content size and cannot be resized.
    ''' </summary>
    Private Sub Window_ContentRendered(sender As Object, e As EventArgs)
        'Hack to restrict the upper size without restricting content
        Me.SizeToContent = System.Windows.SizeToContent.Manual
        Me.MinWidth = Me.ActualWidth
        Me.MinHeight = Me.ActualHeight
        Me.MaxWidth = Me.ActualWidth
        Me.MaxHeight = Me.ActualHeight
    End Sub
End Class
