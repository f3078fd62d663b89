' Keeps Plans.db open with Config and UserDatabases loaded into a DataSet and saves edits at once
' through command-builder adapters. UserDatabases rows are written on add, change and delete. On
' insert, the AUTOINCREMENT id reported by the connection's Update event is copied into the added
' row, while boolUserDatabasesAdding suppresses a second save. Config is written only on row
' change, so Config rows added or deleted in the DataSet are not saved by these handlers.
Imports System.Data.SQLite

Friend Module Data_Plans
    Public Property Initialized As Boolean = False
    Public Property Connection As SQLiteConnection
    Public Property Dataset As DataSet
    Public Property Config_Adapter As SQLiteDataAdapter
    Public Property UserDatabases_Adapter As SQLiteDataAdapter


    Dim cbConfig As SQLiteCommandBuilder
    Dim cbUserDatabases As SQLiteCommandBuilder
    Public Property Added2UserDatabases_Row As DataRow
    ''' <summary>
    ''' True only while Connection_Updated writes the new id, so the RowChanged it raises does not
    ''' call Update again.
    ''' </summary>
    Dim boolUserDatabasesAdding As Boolean

    Public Sub Initialize()
        CreateNew()
        Connection = New SQLiteConnection(ConnectionStringPrefix & "Plans.db;Pooling=false")

        Connection.Open()
        Dataset = New DataSet()

        Config_Adapter = New SQLiteDataAdapter("SELECT * FROM [Config]", Connection)
        cbConfig = New SQLiteCommandBuilder(Config_Adapter)
        UserDatabases_Adapter = New SQLiteDataAdapter("SELECT * FROM [UserDatabases]", Connection)
        cbUserDatabases = New SQLiteCommandBuilder(UserDatabases_Adapter)

        Config_Adapter.Fill(Dataset,"Config")
        UserDatabases_Adapter.Fill(Dataset,"UserDatabases")

        AddHandler Connection.Update, AddressOf Connection_Updated

        AddHandler Dataset.Tables("UserDatabases").RowChanged, AddressOf UserDatabases_OnRowUpdated
        AddHandler Dataset.Tables("UserDatabases").RowDeleted, AddressOf UserDatabases_OnRowDeleted
        AddHandler Dataset.Tables("Config").RowChanged, AddressOf Config_OnRowUpdated

        Initialized = True    'We're ready
    End Sub

    Private Sub Connection_Updated(sender As Object, args As UpdateEventArgs)
        'Let's find out the next available Database_ID in case of insert
        If args.Event = UpdateEventType.Insert AndAlso args.Table = "UserDatabases" Then
            boolUserDatabasesAdding = True
            Added2UserDatabases_Row("Database_ID") = args.RowId
            boolUserDatabasesAdding = False
        End If
    End Sub
    Private Sub UserDatabases_OnRowUpdated(sender As Object, args As System.Data.DataRowChangeEventArgs)
        'Save details Plans DB when row updated
        If args.Action = DataRowAction.Change And boolUserDatabasesAdding = False Then
            UserDatabases_Adapter.Update(Dataset, "UserDatabases")
        End If
        If args.Action = DataRowAction.Add Then
            ' Stored before Update, because Update fires Connection_Updated, which writes the id
            ' into this row.
            Added2UserDatabases_Row = args.Row
            UserDatabases_Adapter.Update(Dataset, "UserDatabases")
        End If
    End Sub
    Private Sub UserDatabases_OnRowDeleted(sender As Object, args As System.Data.DataRowChangeEventArgs)
        UserDatabases_Adapter.Update(Dataset, "UserDatabases")
    End Sub
    Private Sub Config_OnRowUpdated(sender As Object, args As System.Data.DataRowChangeEventArgs)
        ' Only edits are saved; adds and deletes in Config raise no write here.
        If args.Action = DataRowAction.Change Then
            Config_Adapter.Update(Dataset,"Config")
        End If
    End Sub

    Public Sub Dispose()
        cbConfig.Dispose()
        cbUserDatabases.Dispose()
        Config_Adapter.Dispose()
        UserDatabases_Adapter.Dispose()
        Connection.Close()
        Connection.Dispose()
        Dataset.Dispose()
        Initialized = False
    End Sub

    ''' <summary>
    ''' Creates Plans.db when it is missing: Config holds exactly one row, with no plan selected
    ''' (SelectedPlanID 0) and no activation code.
    ''' </summary>
    Public Sub CreateNew()
        ' On a fresh file the single Config row gets Config_ID 1. SelectedPlanID is NOT NULL, so
        ' any later insert must supply it. AUTOINCREMENT keeps SQLite from reusing the ids of
        ' deleted UserDatabases rows.
        Dim s As String = "
CREATE TABLE Config (
    Config_ID      INTEGER PRIMARY KEY,
    SelectedPlanID INTEGER NOT NULL,
    ActivationCode TEXT
);
CREATE TABLE UserDatabases (
    Database_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Filename    TEXT,
    PlanName    TEXT
);
INSERT INTO Config (SelectedPlanID) VALUES (0);"
        CreateIfMissing(BasePath & "Plans.db", s)
    End Sub

End Module
