''' <summary>
''' Builds the folder where user database files live, under the machine-wide application data
''' folder, both as a bare path and as a SQLite "data source=" connection-string prefix.
''' </summary>
Module DB_Connect
    Const dbPath = "\belsavex\Databases\"

    Public ReadOnly Property ConnectionStringPrefix As String
        Get
            Return "data source=" + Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + dbPath
        End Get
    End Property

    Public ReadOnly Property BasePath() As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + dbPath
        End Get
    End Property

End Module
