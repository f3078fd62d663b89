''' <summary>
''' Creates a database file that is missing, with its schema and the rows the code assumes, before
''' its module opens it: one SQL text run on a new connection. Data_User.CreateNew uses it too.
''' </summary>
Module DB_Create

    ''' <summary>
    ''' A blank 1x1 PNG as an SQL blob: the placeholder picture of the CUSTOM source.
    ''' </summary>
    Public Const BlankPicture As String = "X'89504E470D0A1A0A0000000D49484452000000010000000108060000001F15C4890000000B49444154789C6360000200000500017A5EAB3F0000000049454E44AE426082'"

    ''' <summary>
    ''' FilePath is the whole path of the file. Its folder is made first when it is missing.
    ''' </summary>
    Public Sub CreateIfMissing(FilePath As String, Sql As String)

        If System.IO.File.Exists(FilePath) Then Exit Sub
        System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(FilePath))

        Dim SQConnection = New SQLite.SQLiteConnection("data source=" + FilePath + ";Pooling=false")
        SQConnection.Open()

        Dim command As New SQLite.SQLiteCommand(Sql, SQConnection)
        command.ExecuteNonQuery()
        command.Dispose()

        SQConnection.Close()
        SQConnection.Dispose()

    End Sub

End Module
