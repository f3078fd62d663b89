''' <summary>
''' Opens one SQLite user database, loads its Days, Entries, Favorites and Options tables plus a
''' per-day nutrient summary into one shared DataSet, and writes row edits back at once. Initialize
''' must run first: it opens the connection, builds the adapters and command builders, fills the
''' tables, adds computed columns, and then hooks RowChanged handlers that push each added or
''' changed row through its adapter. On inserts, the connection's Update event supplies the new
''' rowid, which is copied into the row remembered in the matching Added2… property. Dispose
''' releases everything; CreateNew makes a fresh numbered database file.
''' </summary>
Module Data_User

    ''' <summary>
    ''' Set true only at the end of Initialize and back to false by Dispose.
    ''' </summary>
    Public Property Initialized As Boolean
    Public Property Connection As SQLite.SQLiteConnection
    Public Property Dataset As DataSet

    Public Property Days_Adapter As SQLite.SQLiteDataAdapter
    Public Property Entries_Adapter As SQLite.SQLiteDataAdapter
    Public Property Favorites_Adapter As SQLite.SQLiteDataAdapter
    Public Property Options_Adapter As SQLite.SQLiteDataAdapter

    Public Property DailySum_Adapter As SQLite.SQLiteDataAdapter

    ''' <summary>
    ''' True only when Initialize was given the file name "User_Sample.db"; Dispose resets it.
    ''' </summary>
    Public Property IsSample As Boolean = False

    ''' <summary>
    ''' The command builders generate the insert, update and delete commands that the adapters'
    ''' Update calls use; Options keeps default identifier quoting, the other three use brackets.
    ''' </summary>
    Private cbDays As SQLite.SQLiteCommandBuilder
    Private cbEntries As SQLite.SQLiteCommandBuilder
    Private cbFavorites As SQLite.SQLiteCommandBuilder
    Private cbOptions As SQLite.SQLiteCommandBuilder

    ''' <summary>
    ''' Each of these holds the row most recently added through its table's handler, so
    ''' Connection_Updated can write the database-assigned ID into it while that Update call is
    ''' running.
    ''' </summary>
    Public Property Added2Days_Row As DataRow
    Public Property Added2Entries_Row As DataRow
    Public Property Added2Favorites_Row As DataRow
    ''' <summary>
    ''' Set when the trial limit rejects a new entry; nothing in this module sets it back to false.
    ''' </summary>
    Public Property Add2EntriesRejected As Boolean

    ''' <summary>
    ''' Each flag is true only while Connection_Updated writes an ID into a row, so the Change event
    ''' that the write raises does not start a second Update.
    ''' </summary>
    Private boolDaysAdding As Boolean
    Private boolEntriesAdding As Boolean
    Private boolFavoritesAdding As Boolean

    Public Sub Initialize(DatabaseFile As String)

        ' With pooling off, closing the connection in Dispose releases the database file instead
        ' of keeping it in a pool.
        Connection = New SQLite.SQLiteConnection(ConnectionStringPrefix + DatabaseFile + ";Pooling=false")

        Connection.Open()

        Dataset = New DataSet

        Days_Adapter = New SQLite.SQLiteDataAdapter("SELECT * FROM [Days]", Connection)

        cbDays = New SQLite.SQLiteCommandBuilder(Days_Adapter)
        ' Bracket quoting makes the generated SQL quote identifiers in the same style as the
        ' SELECT text.
        cbDays.QuotePrefix = "["
        cbDays.QuoteSuffix = "]"

        Entries_Adapter = New SQLite.SQLiteDataAdapter("SELECT * FROM [ENTRIES]", Connection)
        cbEntries = New SQLite.SQLiteCommandBuilder(Entries_Adapter)
        cbEntries.QuotePrefix = "["
        cbEntries.QuoteSuffix = "]"

        Favorites_Adapter = New SQLite.SQLiteDataAdapter("SELECT * FROM [Favorites]", Connection)
        cbFavorites = New SQLite.SQLiteCommandBuilder(Favorites_Adapter)
        cbFavorites.QuotePrefix = "["
        cbFavorites.QuoteSuffix = "]"

        Options_Adapter = New SQLite.SQLiteDataAdapter("SELECT * FROM [Options]", Connection)
        cbOptions = New SQLite.SQLiteCommandBuilder(Options_Adapter)

        ' The LEFT JOIN keeps days without entries; their sums come back NULL. Each sum uses the
        ' same formula as the Total columns, so an entry with 100 kcal, portion 2 and UOMFactor
        ' 0.5 adds 100 to SumCals. No command builder is made here, so this table is only read.
        DailySum_Adapter = New SQLite.SQLiteDataAdapter("
SELECT Days.Day_ID,
       Days.DayDate,
       CAST (Sum(Entries.FoodKcals * Entries.FoodPortion * Entries.UOMFactor) AS DOUBLE) AS SumCals,
       CAST (Sum(Entries.FoodProtein * Entries.FoodPortion * Entries.UOMFactor) AS DOUBLE) AS SumProtein,
       CAST (Sum(Entries.FoodCarbs * Entries.FoodPortion * Entries.UOMFactor) AS DOUBLE) AS SumCarbs,
       CAST (Sum(Entries.FoodFat * Entries.FoodPortion * Entries.UOMFactor) AS DOUBLE) AS SumFat,
       CAST (Sum(Entries.FoodAlcohol * Entries.FoodPortion * Entries.UOMFactor) AS DOUBLE) AS SumAlcohol
  FROM Days
       LEFT JOIN
       Entries ON Days.Day_ID = Entries.fkDay_ID
 GROUP BY Days.Day_ID,
          Days.DayDate
 ORDER BY days.daydate;", Connection)

        ' AddWithKey lets Fill add the Day_ID and DayDate columns, which the prepared DailySum
        ' table lacks, together with key information.
        DailySum_Adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey

        Days_Adapter.Fill(Dataset, "Days")

        ' WeightKgLb 1 means CurrentWeight is already in kilograms; any other value is converted,
        ' so 150 with flag 2 gives about 68.04.
        Dataset.Tables("Days").Columns.Add("WeightKg", System.Type.GetType("System.Double"), "IIF(WeightKgLb = 1,CurrentWeight,CurrentWeight*0.45359237)")
        ' Mirrors WeightKg: only flag 2 is taken as pounds, so a flag of 0 makes both computed
        ' columns convert, in opposite directions.
        Dataset.Tables("Days").Columns.Add("WeightLbs", System.Type.GetType("System.Double"), "IIF(WeightKgLb = 2,CurrentWeight,CurrentWeight/0.45359237)")

        Entries_Adapter.Fill(Dataset, "Entries")

        ' Per-unit nutrient times portion times unit factor; for example 20 g carbs, portion 3 and
        ' factor 1 gives 60.
        Dataset.Tables("Entries").Columns.Add("TotalCarbs", System.Type.GetType("System.Double"), "FoodCarbs*FoodPortion*UOMFactor")
        Dataset.Tables("Entries").Columns.Add("TotalProtein", System.Type.GetType("System.Double"), "FoodProtein*FoodPortion*UOMFactor")
        Dataset.Tables("Entries").Columns.Add("TotalFat", System.Type.GetType("System.Double"), "FoodFat*FoodPortion*UOMFactor")
        Dataset.Tables("Entries").Columns.Add("TotalAlcohol", System.Type.GetType("System.Double"), "FoodAlcohol*FoodPortion*UOMFactor")
        Dataset.Tables("Entries").Columns.Add("TotalCals", System.Type.GetType("System.Double"), "FoodKcals*FoodPortion*UOMFactor")

        Favorites_Adapter.Fill(Dataset, "Favorites")
        ' Joins portion and unit into one label, so 1.5 and "cup" become "1.5 cup".
        Dataset.Tables("Favorites").Columns.Add("PortionDesc", System.Type.GetType("System.String"), "[FoodPortion] + ' ' + [UOMDesc]")
        Dataset.Tables("Favorites").Columns.Add("TotalCals", System.Type.GetType("System.Double"), "FoodKcals*FoodPortion*UOMFactor")

        Options_Adapter.Fill(Dataset, "Options")

        ' The sum columns are created in advance as Double, so Fill puts the summed values into
        ' these typed columns and adds only the remaining query columns.
        Dim dt = New DataTable("DailySum")
        dt.Columns.Add("SumCals", System.Type.GetType("System.Double"))
        dt.Columns.Add("SumProtein", System.Type.GetType("System.Double"))
        dt.Columns.Add("SumCarbs", System.Type.GetType("System.Double"))
        dt.Columns.Add("SumFat", System.Type.GetType("System.Double"))
        dt.Columns.Add("SumAlcohol", System.Type.GetType("System.Double"))
        Dataset.Tables.Add(dt)

        DailySum_Adapter.Fill(Dataset, "DailySum")

        ' Handlers are attached only after every Fill, because Fill raises RowChanged for each
        ' loaded row and would otherwise start saving the rows it just read.
        AddHandler Connection.Update, AddressOf Connection_Updated
        AddHandler Dataset.Tables("Days").RowChanged, AddressOf Days_OnRowUpdated
        AddHandler Dataset.Tables("Entries").RowChanged, AddressOf Entries_OnRowUpdated
        AddHandler Dataset.Tables("Favorites").RowChanged, AddressOf Favorites_OnRowUpdated
        AddHandler Dataset.Tables("Options").RowChanged, AddressOf Options_OnRowUpdated


        Initialized = True

        If DatabaseFile = "User_Sample.db" Then
            IsSample = True
        End If

    End Sub

    ''' <summary>
    ''' SQLite raises this for each inserted row. It assumes the insert came from the Update call a
    ''' handler made just after storing the new row in the matching Added2… property.
    ''' </summary>
    Private Sub Connection_Updated(sender As Object, args As SQLite.UpdateEventArgs)

        If args.Event = SQLite.UpdateEventType.Insert Then

            If args.Table = "Days" Then
                ' Writing the ID raises a Change event on the Days table; the flag makes
                ' Days_OnRowUpdated skip its save for it.
                boolDaysAdding = True
                Added2Days_Row("Day_ID") = args.RowId
                boolDaysAdding = False
            End If
            If args.Table = "Entries" Then
                boolEntriesAdding = True
                Added2Entries_Row("Entry_ID") = args.RowId
                boolEntriesAdding = False
            End If
            If args.Table = "Favorites" Then
                boolFavoritesAdding = True
                Added2Favorites_Row("Fav_ID") = args.RowId
                boolFavoritesAdding = False
            End If
        End If

    End Sub

    Private Sub Days_OnRowUpdated(ByVal sender As Object, ByVal args As DataRowChangeEventArgs)

        ' Ordinary edits are saved at once; the ID write made during an insert is skipped.
        If args.Action = DataRowAction.Change And Not boolDaysAdding Then
            Days_Adapter.Update(Dataset, "Days")
        End If
        If args.Action = DataRowAction.Add Then
            ' The row must be stored before Update, because Connection_Updated reads it while the
            ' insert runs.
            Added2Days_Row = args.Row
            Days_Adapter.Update(Dataset, "Days")
        End If

    End Sub

    Private Sub Entries_OnRowUpdated(ByVal sender As Object, ByVal args As DataRowChangeEventArgs)

        If args.Action = DataRowAction.Change And Not boolEntriesAdding Then
            Entries_Adapter.Update(Dataset, "Entries")
        End If
        If args.Action = DataRowAction.Add Then
            ' Rows.Count already includes the new row, so with 10 existing entries the 11th makes
            ' the count 11 and is rejected. RejectChanges reverts every uncommitted change in the
            ' Entries table, not only the new row.
            If TrialVersion.IsTrial And Dataset.Tables("Entries").Rows.Count > 10 Then
                Dataset.Tables("Entries").RejectChanges()
                Add2EntriesRejected = True
                TrialVersion.TrialWarning()
            Else
                Added2Entries_Row = args.Row
                Entries_Adapter.Update(Dataset, "Entries")
            End If
        End If

    End Sub

    Private Sub Favorites_OnRowUpdated(ByVal sender As Object, ByVal args As DataRowChangeEventArgs)

        If args.Action = DataRowAction.Change And Not boolFavoritesAdding Then
            Favorites_Adapter.Update(Dataset, "Favorites")
        End If
        If args.Action = DataRowAction.Add Then
            Added2Favorites_Row = args.Row
            Favorites_Adapter.Update(Dataset, "Favorites")
        End If

    End Sub

    Private Sub Options_OnRowUpdated(ByVal sender As Object, ByVal args As DataRowChangeEventArgs)

        ' Only edits are saved; added rows are not written here, and the Options row comes from
        ' the INSERT in the schema that CreateNew uses.
        If args.Action = DataRowAction.Change Then
            Options_Adapter.Update(Dataset, "Options")
        End If

    End Sub

    ''' <summary>
    ''' Requires a prior Initialize. The builders and adapters are disposed before the connection is
    ''' closed, and the DataSet goes last.
    ''' </summary>
    Public Sub Dispose()

        cbDays.Dispose()
        cbEntries.Dispose()
        cbFavorites.Dispose()
        cbOptions.Dispose()
        Days_Adapter.Dispose()
        Entries_Adapter.Dispose()
        Favorites_Adapter.Dispose()
        Options_Adapter.Dispose()
        DailySum_Adapter.Dispose()
        Connection.Close()
        Connection.Dispose()
        Dataset.Dispose()
        Initialized = False
        IsSample = False

    End Sub

    ''' <summary>
    ''' Finds the first unused UserN.db name starting at 1: with User1.db and User2.db present it
    ''' picks User3.db. It hands the full path and the schema script to CreateIfMissing and returns
    ''' only the file name, which is the form Initialize expects.
    ''' </summary>
    Public Function CreateNew() As String

        Dim strPath As String = BasePath
        Dim strUser As String = "User"
        Dim intUser As Integer = 1

        Do While System.IO.File.Exists(strPath & strUser & CStr(intUser) & ".db")
            intUser = intUser + 1
        Loop

        strUser = strUser & CStr(intUser) & ".db"

        Dim s As String
        ' Entries cascade deletes and key updates from Days, the index on fkDay_ID serves the
        ' DailySum join, and the closing INSERT gives Options one row of default values for the
        ' change-only Options handler to edit.
        s = "
CREATE TABLE Days (
    Day_ID         INTEGER PRIMARY KEY AUTOINCREMENT,
    DayDate        DATE,
    Notes          TEXT,
    CurrentWeight  DOUBLE,
    WeightKgLb     INTEGER,
    Water          INTEGER,
    Dairy          INTEGER,
    Fruit          INTEGER,
    Vitamin        INTEGER,
    Oil            INTEGER,
    minAerobic     INTEGER,
    minResistance  INTEGER,
    descAerobic    TEXT,
    descResistance TEXT
);
CREATE TABLE Entries (
    Entry_ID       INTEGER  PRIMARY KEY AUTOINCREMENT,
    fkDay_ID       INTEGER  REFERENCES Days (Day_ID) ON DELETE CASCADE
                                                     ON UPDATE CASCADE,
    fkMealTime_ID  INTEGER,
    fkRecipe_ID    INTEGER,
    FoodDesc       TEXT,
    FoodPortion    DOUBLE,
    FoodKcals      DOUBLE,
    FoodProtein    DOUBLE,
    FoodCarbs      DOUBLE,
    FoodFat        DOUBLE,
    FoodAlcohol    DOUBLE,
    UOMDesc        TEXT,
    UOMFactor      DOUBLE,
    Notes          TEXT,
    EntryTimeStamp DATETIME
);
CREATE TABLE Favorites (
    Fav_ID      INTEGER PRIMARY KEY AUTOINCREMENT,
    fkRecipe_ID INTEGER,
    FoodDesc    TEXT,
    FoodPortion DOUBLE,
    FoodKcals   DOUBLE,
    FoodProtein DOUBLE,
    FoodCarbs   DOUBLE,
    FoodFat     DOUBLE,
    FoodAlcohol DOUBLE,
    UOMDesc     TEXT,
    UOMFactor   DOUBLE,
    Notes       TEXT
);
CREATE TABLE Options (
    OptionID      INTEGER PRIMARY KEY,
    PlanName      TEXT,
    PlanDesc      TEXT,
    DieterName    TEXT,
    Gender        INTEGER,
    DOB           DATE,
    Feet          DOUBLE,
    Inches        DOUBLE,
    CmInches      INTEGER,
    Weight        DOUBLE,
    KgLb          INTEGER,
    ActivityLevel INTEGER,
    StartDate     DATE,
    Equation      INTEGER,
    LoseWeight    DOUBLE,
    LoseKgLb      INTEGER,
    MaxCalories   DOUBLE,
    RatioCarbs    DOUBLE,
    RatioProtein  DOUBLE,
    RatioFat      DOUBLE,
    RatioAlcohol  DOUBLE
);
CREATE INDEX day_id_index ON Entries (
    fkDay_ID
);
INSERT INTO Options DEFAULT VALUES;"

        CreateIfMissing(strPath & strUser, s)

        Return strUser

    End Function

End Module
