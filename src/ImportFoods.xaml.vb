' Lets the user pick a FoodPlanner database file, shows the source described by the first row of
' its Sources table, and copies that file's Sources, Food, UOM and J_Food_UOM rows into Foods.db.
' cmdOpenFile_Click has to run first: it sets strFileName and strSource, which cmdImport_Click
' binds into its SQL. It also re-enables the import button only once the file has been read. After
' a successful import, any loaded food data is disposed and the window closes.
Imports System.Data.SQLite
Imports System.Windows
Imports System.Windows.Media.Imaging

''' <summary>
''' Interaction logic for ImportFoods.xaml
''' </summary>
Partial Public Class ImportFoods
    Inherits Window
#Region "Properties"
    ''' <summary>
    ''' Path of the chosen file. The import attaches it as sourcedb.
    ''' </summary>
    Private strFileName As String
    ''' <summary>
    ''' Source key from the file's first Sources row. The import deletes the existing Sources rows
    ''' with this key before copying.
    ''' </summary>
    Private strSource As String
#End Region
#Region "Methods"
    Private Sub cmdOpenFile_Click(sender As Object, e As RoutedEventArgs) Handles cmdOpenFile.Click
        Dim openFile As New Microsoft.Win32.OpenFileDialog
        openFile.Filter = "FoodPlanner Database (*.db)|*.db|All files (*.*)|*.*"
        Dim result? As Boolean = openFile.ShowDialog
        ' A cancelled dialog returns here and leaves the previous file name and source unchanged.
        If result = False Then Return

        strFileName = openFile.FileName
        ' Disabled before reading, so any failure in the Try leaves import unavailable until a
        ' file reads correctly.
        cmdImport.IsEnabled = False
        Dim sconn = New SQLiteConnection("data source=" & strFileName)
        Dim DataSet As New DataSet
        Dim DataAdapter As New SQLiteDataAdapter
        Dim SourceDataTable As New DataTable
        Try
            DataAdapter.SelectCommand = New SQLiteCommand("SELECT * FROM Sources", sconn)
            DataAdapter.Fill(DataSet, "Sources")
            SourceDataTable = DataSet.Tables("Sources")
            ' Only the first row is used. An empty Sources table makes Rows(0) throw, which lands
            ' in the Catch.
            strSource = SourceDataTable.Rows(0)("Source")
            txtPath.Text = strFileName
            txtSource.Text = strSource
            txtDescription.Text = SourceDataTable.Rows(0)("SourceDesc")
            txtVersion.Text = SourceDataTable.Rows(0)("SourceVersion")
            Dim bitmapImage As New BitmapImage
            bitmapImage.BeginInit()
            ' OnLoad decodes the whole stream during EndInit, so the image does not need the
            ' MemoryStream afterwards.
            bitmapImage.CacheOption = BitmapCacheOption.OnLoad
            ' A null SourcePic or a value that is not a byte array fails this cast and is reported
            ' as an open error.
            Dim byImage As Byte() = SourceDataTable.Rows(0)("SourcePic")
            bitmapImage.StreamSource = New IO.MemoryStream(byImage)
            bitmapImage.EndInit()
            foodPic.ImageSource = bitmapImage
            cmdImport.IsEnabled = True
        Catch ex As Exception
            MsgBox("An error occured opening the database file. Please verify the file you selected and try again!" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "File Open Error")
            Exit Sub
        Finally
            ' The Finally also runs after the Exit Sub in the Catch, so the adapter and connection
            ' are released on both paths.
            DataAdapter.Dispose()
            sconn.Dispose()
            SourceDataTable.Dispose()
            DataSet.Dispose()
        End Try

    End Sub

    Private Sub cmdImport_Click(sender As Object, e As RoutedEventArgs) Handles cmdImport.Click
        Data_Foods.CreateNew()
        Dim conn As New SQLiteConnection(ConnectionStringPrefix & "Foods.db;Pooling=false")
        ' The delete and the inserts are one transaction, so a failed insert leaves the old source
        ' as it was. Foreign keys stay on, so the tables go in parents first.
        Dim strCommand As String = vbCrLf & "PRAGMA foreign_keys = 1;" & vbCrLf & _
            "ATTACH DATABASE @sourceFile AS sourcedb;" & vbCrLf & _
            "BEGIN;" & vbCrLf & _
            "DELETE FROM Sources WHERE Source = @source;" & vbCrLf & _
            "INSERT INTO Sources SELECT * FROM sourcedb.Sources;" & vbCrLf & _
            "INSERT INTO Food SELECT * FROM sourcedb.Food;" & vbCrLf & _
            "INSERT INTO UOM SELECT * FROM sourcedb.UOM;" & vbCrLf & _
            "INSERT INTO J_Food_UOM SELECT * FROM sourcedb.J_Food_UOM;" & vbCrLf & _
            "COMMIT;" & vbCrLf & _
            "VACUUM;" & vbCrLf & _
            "DETACH sourcedb;"

        Dim command As New SQLiteCommand(strCommand, conn)
        ' Binding the path as a parameter means quotes or spaces in it need no escaping in the
        ' ATTACH statement.
        command.Parameters.AddWithValue("@sourceFile", strFileName)
        command.Parameters.AddWithValue("@source", strSource)
        conn.Open()
        Try
            command.ExecuteNonQuery()
            MsgBox("Successfully imported foods database!", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Database Import")
            ' Loaded food data is disposed only when it was initialized.
            If Data_Foods.Initialized Then Data_Foods.Dispose()
            Me.Close()
        Catch ex As SQLiteException
            MsgBox("An error occured importing the database. Please verify the file you selected and try again!" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Import Error")
            Exit Sub
        Finally
            conn.Close()
            command.Dispose()
            conn.Dispose()
        End Try
    End Sub

    Private Sub Window_ContentRendered(sender As Object, e As EventArgs)
        '  HACK: WPF refuses to calculate a correct size for the window when it's initialized
        '	      manually via code and not - as it's supposed to be - initialized via XAML.
        '	      Therefore the window is inizialised with a random size via XAML and then resized
        '	      to its desired starting size via code.

        Me.SizeToContent = SizeToContent.Manual
        ' Setting the minimum and maximum to the same rendered size fixes the window at that size.
        Me.MinWidth = Me.ActualWidth
        Me.MinHeight = Me.ActualHeight
        Me.MaxWidth = Me.ActualWidth
        Me.MaxHeight = Me.ActualHeight
    End Sub
#End Region
End Class
