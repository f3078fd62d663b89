' Keeps Foods.db open with Food and Sources loaded into a DataSet and writes every Food table
' change back at once. The table's RowChanged and RowDeleted handlers call Food_Adapter.Update,
' whose commands come from the command builder. On insert, the connection's Update event reports
' the new rowid, which is copied into the row saved in Added2Food_Row. boolFoodAdding keeps that
' copy from starting another save. Dispose releases the objects and clears Initialized.
Imports System.Data.SQLite

Friend Module Data_Foods
    Public Property Initialized As Boolean = False
    Public Property Connection As SQLiteConnection
    Public Property Dataset As DataSet
    Public Property Food_Adapter As SQLiteDataAdapter
    Public Property Sources_Adapter As SQLiteDataAdapter

    Dim cbFood As SQLiteCommandBuilder
    ''' <summary>
    ''' Set just before an insert is saved, so Connection_Updated knows which DataRow gets the
    ''' generated id.
    ''' </summary>
    Public Property Added2Food_Row As DataRow
    Dim boolFoodAdding As Boolean

    Public Sub Initialize()
        CreateNew()
        Connection = New SQLiteConnection(ConnectionStringPrefix & "Foods.db;Pooling=false")
        Connection.Open()
        Dataset = New DataSet()

        Dim command As SQLiteCommand
        ' SQLite enables foreign keys per connection; without this, the ON DELETE CASCADE clauses
        ' in the schema do nothing.
        command = New SQLiteCommand("PRAGMA foreign_keys = ON", Connection)
        command.ExecuteNonQuery()

        Food_Adapter = New SQLiteDataAdapter("SELECT * FROM [Food]", Connection)
        ' Generates the INSERT, UPDATE and DELETE commands for Food_Adapter from its SELECT, keyed
        ' on Food_ID.
        cbFood = New SQLiteCommandBuilder(Food_Adapter)
        Sources_Adapter = New SQLiteDataAdapter("SELECT * FROM [Sources]", Connection)

        Food_Adapter.Fill(Dataset,"Food")
        ' Computed column: Desc 'Oats' with Brand 'Mill' gives 'Oats (Mill)'. A NULL or empty
        ' Brand gives just 'Oats', and a NULL Desc becomes ''.
        Dataset.Tables("Food").Columns.Add("DescBrand",
                                           Type.GetType("System.String"),
                                           "IsNull(Desc,'') + IIf(IsNull(Brand,'')='','', ' (' + Brand + ')')")

        ' Sources has no command builder and no handlers here, so it is read-only in this module.
        Sources_Adapter.Fill(Dataset,"Sources")

        AddHandler Connection.Update, AddressOf Connection_Updated

        AddHandler Dataset.Tables("Food").RowChanged, AddressOf Foods_OnRowUpdated
        AddHandler Dataset.Tables("Food").RowDeleted, AddressOf Foods_OnRowDeleted

        Initialized = True    'We're ready
    End Sub

    Private Sub Connection_Updated(sender As Object, args As UpdateEventArgs)
        'Let's find out the next available Food_ID in case of insert
        If args.Event = UpdateEventType.Insert AndAlso args.Table = "Food" Then
            ' The assignment raises RowChanged with action Change; with the flag set, that handler
            ' skips Update instead of nesting a save inside the running one.
            boolFoodAdding = True
            Added2Food_Row("Food_ID") = args.RowId
            boolFoodAdding = False
        End If
    End Sub
    Private Sub Foods_OnRowUpdated(sender As Object, args As System.Data.DataRowChangeEventArgs)
        'Save details Foods DB when row updated
        If args.Action = DataRowAction.Change And boolFoodAdding = False Then
            Food_Adapter.Update(Dataset,"Food")
        End If
        ' Records the row first, because the Update below fires Connection_Updated, which writes
        ' into Added2Food_Row.
        If args.Action = DataRowAction.Add Then
            Added2Food_Row = args.Row
            Food_Adapter.Update(Dataset,"Food")
        End If
    End Sub
    Private Sub Foods_OnRowDeleted(sender As Object, args As System.Data.DataRowChangeEventArgs)
        ' With foreign_keys on, deleting a food also removes its J_Food_UOM rows in the database.
        Food_Adapter.Update(Dataset,"Food")
    End Sub

    Public Sub Dispose()
        ' The builder and adapters are disposed before the connection they use is closed.
        cbFood.Dispose()
        Food_Adapter.Dispose()
        Sources_Adapter.Dispose()
        Connection.Close()
        Connection.Dispose()
        Dataset.Dispose()
        Initialized = False
    End Sub

    ''' <summary>
    ''' Creates Foods.db when it is missing, with the CUSTOM source of the user's own foods and the
    ''' built-in unit gram. ImportFoods copies a food file's tables with INSERT ... SELECT *, so the
    ''' column order is part of that file format.
    ''' </summary>
    Public Sub CreateNew()
        ' Deleting a Sources row cascades to its Food and UOM rows, and through them to
        ' J_Food_UOM.
        Dim s As String = "
CREATE TABLE Sources (
    Source        TEXT PRIMARY KEY,
    SourceDesc    TEXT,
    SourceVersion TEXT,
    SourcePic     BLOB NOT NULL
);
CREATE TABLE Food (
    Food_ID INTEGER PRIMARY KEY,
    [Desc]  TEXT,
    Brand   TEXT,
    Portion REAL,
    Kcals   REAL,
    Protein REAL,
    Carbs   REAL,
    Fat     REAL,
    Alcohol REAL,
    Picture BLOB,
    Source  TEXT REFERENCES Sources (Source) ON DELETE CASCADE
);
CREATE TABLE UOM (
    UOM_ID INTEGER PRIMARY KEY,
    [Desc] TEXT NOT NULL,
    Factor REAL NOT NULL,
    Source TEXT REFERENCES Sources (Source) ON DELETE CASCADE
);
CREATE TABLE J_Food_UOM (
    J_Food_UOM_ID INTEGER PRIMARY KEY,
    _Food_ID      INTEGER REFERENCES Food (Food_ID) ON DELETE CASCADE,
    _UOM_ID       INTEGER REFERENCES UOM (UOM_ID) ON DELETE CASCADE
);
INSERT INTO Sources VALUES ('CUSTOM', 'Custom foods', '1', " & BlankPicture & ");
INSERT INTO UOM VALUES (1, 'gram', 0.01, 'CUSTOM');"
        CreateIfMissing(BasePath & "Foods.db", s)
    End Sub
End Module
