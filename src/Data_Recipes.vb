' Keeps Recipes.db open on one shared SQLite connection and loads it into a DataSet with Meals,
' Categories and Sources tables. Every edit to a Meals or Categories row is written straight back
' to the database. Initialize must run first: it makes sure the file exists, fills the tables,
' wires their relation and calculated columns, and hooks the row events. Dispose releases all of
' it and clears Initialized. Import merges a recipe file into the same database over its own
' connection, then disposes the shared state so the next Initialize reloads it.
Imports System.Data.SQLite

Module Data_Recipes
    ''' <summary>
    ''' Set True only at the end of Initialize and back to False by Dispose; Import reads it to
    ''' decide whether the shared state must be dropped.
    ''' </summary>
    Property Initialized As Boolean = False
    Property Connection As SQLite.SQLiteConnection
    Property Dataset As Data.DataSet
    Property Meals_Adapter As SQLiteDataAdapter
    Property Categories_Adapter As SQLiteDataAdapter
    Property Sources_Adapter As SQLiteDataAdapter
    Dim cbCategories As SQLiteCommandBuilder
    ''' <summary>
    ''' Meals_OnRowUpdated stores the row being inserted here just before calling Update, so that
    ''' Connection_Updated can write the new Meal_ID into it.
    ''' </summary>
    Property Added2Meals_Row As Data.DataRow
    Property Added2Categories_Row As Data.DataRow
    ''' <summary>
    ''' True only while Connection_Updated writes a new ID into a row, so the RowChanged that this
    ''' raises does not start a second Update; boolCategoriesAdding does the same for Categories.
    ''' </summary>
    Dim boolMealsAdding As Boolean
    Dim boolCategoriesAdding As Boolean

    ''' <summary>
    ''' Creates the shared connection, adapters and DataSet, in an order that matters: both tables
    ''' must be filled before the relation and constraint that join them are added, and the handlers
    ''' are attached last so filling does not trigger saves.
    ''' </summary>
    Public Sub Initialize(Optional ByVal ForInsertOnly As Boolean = False)
        Dim strWhere As String = ""
        Dim cmdUpdate As SQLiteCommand

        'Establish database connection and create dataset
        CreateNew()
        ' With pooling off, the Close in Dispose releases the database file instead of keeping the
        ' handle in a pool.
        Connection = New SQLiteConnection(ConnectionStringPrefix & "Recipes.db;Pooling=false")
        Connection.Open()
        Dataset = New Data.DataSet
        'Enforce Foreign Key constraint
        cmdUpdate = New SQLiteCommand("PRAGMA foreign_keys = ON", Connection)
        ' SQLite enforces foreign keys per connection and leaves them off by default; without this
        ' the ON DELETE and ON UPDATE clauses of the schema would not run.
        cmdUpdate.ExecuteNonQuery()
        cmdUpdate.Dispose()

        ' ForInsertOnly adds a WHERE that no stored meal can meet, because Meal_ID is an INTEGER
        ' PRIMARY KEY, so Meals gets its columns but no rows. The query yields one row per meal.
        ' MealEntries is left-joined, so a meal without entries still appears. Each nutrient is
        ' the sum of value × UOMFactor × FoodPortion, taken per serving when WeightUnknown is 1
        ' and per 100 g otherwise. For example, entries summing to 800 kcal give 800 / 4 = 200 for
        ' 4 servings of unknown weight, or 800 / (400 / 100) = 200 for a known 400 g total.
        If ForInsertOnly Then strWhere = " WHERE Meal_ID IS NULL"

        'Set and fill the dataset's meals datatable
        Meals_Adapter = New SQLiteDataAdapter("SELECT Meal_ID,
           [Desc],
           fkCategory_ID,
           Directions,
           Picture,
           TotalWeight,
           Servings,
           WeightUnknown,
           UseTotalGrams,
           Source,
           (Sum( (FoodKcals * UOMFactor * FoodPortion) ) / (CASE WHEN WeightUnknown = 1 THEN Servings ELSE 1 END) ) / (CASE WHEN WeightUnknown = 1 THEN 1 ELSE (TotalWeight / 100) END) AS Kcals,
           (Sum( (FoodProtein * UOMFactor * FoodPortion) ) / (CASE WHEN WeightUnknown = 1 THEN Servings ELSE 1 END) ) / (CASE WHEN WeightUnknown = 1 THEN 1 ELSE (TotalWeight / 100) END) AS Protein,
           (Sum( (FoodCarbs * UOMFactor * FoodPortion) ) / (CASE WHEN WeightUnknown = 1 THEN Servings ELSE 1 END) ) / (CASE WHEN WeightUnknown = 1 THEN 1 ELSE (TotalWeight / 100) END) AS Carbs,
           (Sum( (FoodFat * UOMFactor * FoodPortion) ) / (CASE WHEN WeightUnknown = 1 THEN Servings ELSE 1 END) ) / (CASE WHEN WeightUnknown = 1 THEN 1 ELSE (TotalWeight / 100) END) AS Fat,
           (Sum( (FoodAlcohol * UOMFactor * FoodPortion) ) / (CASE WHEN WeightUnknown = 1 THEN Servings ELSE 1 END) ) / (CASE WHEN WeightUnknown = 1 THEN 1 ELSE (TotalWeight / 100) END) AS Alcohol
         FROM (
                Meals
                LEFT JOIN
                MealEntries ON Meals.Meal_ID = MealEntries._Meal_ID
              )
         LEFT JOIN
         Categories ON Meals.fkCategory_ID = Category_ID" & strWhere & " GROUP BY Meal_ID", Connection)

        ' Only the stored columns are written; Kcals through Alcohol are computed by the SELECT
        ' and are never saved.
        cmdUpdate = New SQLiteCommand("UPDATE Meals
            SET [Desc] = @Desc,
            fkCategory_ID = @Category,
            Directions = @Directions,
            Picture = @Picture,
            TotalWeight = @TotalWeight,
            Servings = @Servings,
            WeightUnknown = @WeightUnknown,
            UseTotalGrams = @UseTotalGrams,
            Source = @Source
         WHERE Meal_ID = @Meal_ID", Connection)

        ' When the adapter saves a row, each parameter takes its value from the DataRow column
        ' named as its source column.
        cmdUpdate.Parameters.Add("@Desc", DbType.String, 0, "Desc")
        cmdUpdate.Parameters.Add("@Category", DbType.Int64, 0, "fkCategory_ID")
        cmdUpdate.Parameters.Add("@Directions", DbType.String, 0, "Directions")
        cmdUpdate.Parameters.Add("@Picture", DbType.Object, 0, "Picture")
        cmdUpdate.Parameters.Add("@TotalWeight", DbType.Double, 0, "TotalWeight")
        cmdUpdate.Parameters.Add("@Servings", DbType.Double, 0, "Servings")
        cmdUpdate.Parameters.Add("@WeightUnknown", DbType.Boolean, 0, "WeightUnknown")
        cmdUpdate.Parameters.Add("@UseTotalGrams", DbType.Boolean, 0, "UseTotalGrams")
        cmdUpdate.Parameters.Add("@Meal_ID", DbType.Int64, 0, "Meal_ID")
        cmdUpdate.Parameters.Add("@Source", DbType.String, 0, "Source")
        Meals_Adapter.UpdateCommand = cmdUpdate

        ' The adapter runs this for rows marked deleted, which Meals_OnRowDeleted sends right
        ' after the deletion.
        cmdUpdate = New SQLiteCommand("DELETE FROM Meals WHERE Meal_ID = @Meal_ID", Connection)
        cmdUpdate.Parameters.Add("@Meal_ID", DbType.Int64, 0, "Meal_ID")
        Meals_Adapter.DeleteCommand = cmdUpdate

        ' Meal_ID is left out so AUTOINCREMENT assigns it; the new value reaches the DataRow only
        ' through Connection_Updated.
        cmdUpdate = New SQLiteCommand("INSERT INTO Meals (
                [Desc],
                fkCategory_ID,
                Directions,
                Picture,
                TotalWeight,
                Servings,
                WeightUnknown,
                UseTotalGrams,
                Source
            )
            VALUES (
                @Desc,
                @Category,
                @Directions,
                @Picture,
                @TotalWeight,
                @Servings,
                @WeightUnknown,
                @UseTotalGrams,
                @Source
            )", Connection)
        cmdUpdate.Parameters.Add("@Desc", DbType.String, 0, "Desc")
        cmdUpdate.Parameters.Add("@Category", DbType.Int64, 0, "fkCategory_ID")
        cmdUpdate.Parameters.Add("@Directions", DbType.String, 0, "Directions")
        cmdUpdate.Parameters.Add("@Picture", DbType.Object, 0, "Picture")
        cmdUpdate.Parameters.Add("@TotalWeight", DbType.Double, 0, "TotalWeight")
        cmdUpdate.Parameters.Add("@Servings", DbType.Double, 0, "Servings")
        cmdUpdate.Parameters.Add("@WeightUnknown", DbType.Boolean, 0, "WeightUnknown")
        cmdUpdate.Parameters.Add("@UseTotalGrams", DbType.Boolean, 0, "UseTotalGrams")
        cmdUpdate.Parameters.Add("@Source", DbType.String, 0, "Source")
        Meals_Adapter.InsertCommand = cmdUpdate

        'Set the Sources
        Sources_Adapter = New SQLiteDataAdapter("SELECT * FROM [Sources]", Connection)

        'Set and fill the dataset's categories datatable
        Categories_Adapter = New SQLiteDataAdapter("SELECT * FROm [Categories]", Connection)
        ' The builder produces Categories' insert, update and delete commands from its SELECT *,
        ' which the Categories handlers depend on. Sources gets no builder and no handlers, so
        ' here it is only read.
        cbCategories = New SQLiteCommandBuilder(Categories_Adapter)

        'Fill the datasets
        Meals_Adapter.Fill(Dataset, "Meals")
        Categories_Adapter.Fill(Dataset, "Categories")
        Sources_Adapter.Fill(Dataset, "Sources")

        'Add relationship between two tables
        Dim CatMealRelation As Data.DataRelation = New Data.DataRelation("Meals2Categories", Dataset.Tables("Categories").Columns("Category_ID"), Dataset.Tables("Meals").Columns("fkCategory_ID"), False)
        Dataset.Relations.Add(CatMealRelation)
        Dim Meals2CatConstraint As Data.ForeignKeyConstraint = New Data.ForeignKeyConstraint("Meals2CatConstraint", Dataset.Tables("Categories").Columns("Category_ID"), Dataset.Tables("Meals").Columns("fkCategory_ID"))
        ' Matches the schema's ON DELETE SET NULL and ON UPDATE CASCADE, so deleting a category in
        ' memory clears fkCategory_ID on its meals, as the database does.
        Meals2CatConstraint.DeleteRule = Data.Rule.SetNull
        Meals2CatConstraint.UpdateRule = Data.Rule.Cascade
        Dataset.Tables("Meals").Constraints.Add(Meals2CatConstraint)

        'Add extra calculated columns
        Dataset.Tables("Meals").Columns.Add("DescBrand", Type.GetType("System.String"), "IsNull(Desc,'') + IIf(IsNull(parent.Category,'')='','', ' (' + parent.Category + ')')")
        ' DescBrand, above, appends the category in brackets: a meal Chili in category Soups gives
        ' "Chili (Soups)", and one without a category gives just "Chili". Serving labels the basis
        ' that the nutrient columns use.
        Dataset.Tables("Meals").Columns.Add("Serving", Type.GetType("System.String"), "IIf(WeightUnknown = 1,'per Serving','per 100g')")
        ' Empty when the weight is unknown; otherwise, for example, 400 g over 4 servings gives
        ' 100. A non-positive weight counts as 0, and a non-positive serving count as 1.
        Dataset.Tables("Meals").Columns.Add("ServingSize", Type.GetType("System.Double"), "IIf(WeightUnknown = 1, NULL, IIf(TotalWeight > 0, TotalWeight, 0) / IIf(Servings > 0, Servings, 1))")
        ' Turns per-100 g Kcals back into per-serving: 200 kcal per 100 g at 400 g and 4 servings
        ' gives 200 × 400 / 100 / 4 = 200. Unknown-weight meals already hold per-serving Kcals.
        Dataset.Tables("Meals").Columns.Add("CalsPerServing", Type.GetType("System.Double"), "IIf(WeightUnknown = 1, Kcals, (Kcals * (IIf(TotalWeight > 0, TotalWeight, 0)) / 100) / IIf(Servings > 0, Servings, 1))")

        ' Raised by SQLite for each row it inserts, updates or deletes on this connection, while
        ' the command is running.
        AddHandler Connection.Update, AddressOf Connection_Updated

        ' These handlers save each change as soon as it happens, so callers never call the
        ' adapters' Update themselves.
        AddHandler Dataset.Tables("Meals").RowChanged, AddressOf Meals_OnRowUpdated
        AddHandler Dataset.Tables("Meals").RowDeleted, AddressOf Meals_OnRowDeleted
        AddHandler Dataset.Tables("Categories").RowChanged, AddressOf Categories_OnRowUpdated
        AddHandler Dataset.Tables("Categories").RowDeleted, AddressOf Categories_OnRowDeleted

        Initialized = True
    End Sub


    ''' <summary>
    ''' Only inserts into Meals and Categories are handled. The rowid SQLite reports is the new
    ''' AUTOINCREMENT key, and it is copied into the row remembered by the RowChanged handler.
    ''' </summary>
    Private Sub Connection_Updated(ByVal sender As Object, ByVal args As SQLite.UpdateEventArgs)
        If args.Event = UpdateEventType.Insert Then
            If args.Table = "Meals" Then
                boolMealsAdding = True
                ' Writing the ID raises RowChanged with Change; the flag set just before makes
                ' Meals_OnRowUpdated skip that event.
                Added2Meals_Row("Meal_ID") = args.RowId
                boolMealsAdding = False
            ElseIf args.Table = "Categories" Then
                boolCategoriesAdding = True
                Added2Categories_Row("Category_ID") = args.RowId
                boolCategoriesAdding = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' Other actions, such as the Commit raised when the adapter accepts a saved row, match neither
    ''' branch, so no further Update follows.
    ''' </summary>
    Private Sub Meals_OnRowUpdated(ByVal sender As Object, ByVal args As Data.DataRowChangeEventArgs)
        If args.Action = Data.DataRowAction.Change And boolMealsAdding = False Then
            Meals_Adapter.Update(Dataset, "Meals")
        End If
        ' The row is remembered before Update, because Connection_Updated fires during the INSERT
        ' that this Update executes.
        If args.Action = Data.DataRowAction.Add Then
            Added2Meals_Row = args.Row
            Meals_Adapter.Update(Dataset, "Meals")
        End If
    End Sub


    ''' <summary>
    ''' The row is already marked deleted, so Update sends the DELETE command for it.
    ''' </summary>
    Private Sub Meals_OnRowDeleted(ByVal sender As Object, ByVal args As Data.DataRowChangeEventArgs)
        Meals_Adapter.Update(Dataset, "Meals")
    End Sub


    ''' <summary>
    ''' Works like Meals_OnRowUpdated but uses the builder-made commands of the Categories adapter.
    ''' </summary>
    Private Sub Categories_OnRowUpdated(ByVal sender As Object, ByVal args As Data.DataRowChangeEventArgs)
        If args.Action = Data.DataRowAction.Change And boolCategoriesAdding = False Then
            Categories_Adapter.Update(Dataset, "Categories")
        End If
        If args.Action = Data.DataRowAction.Add Then
            Added2Categories_Row = args.Row
            Categories_Adapter.Update(Dataset, "Categories")
        End If
    End Sub

    Private Sub Categories_OnRowDeleted(ByVal sender As Object, ByVal args As Data.DataRowChangeEventArgs)
        Categories_Adapter.Update(Dataset, "Categories")
    End Sub

    ''' <summary>
    ''' Releases the commands and adapters before closing the connection they use, then drops the
    ''' DataSet and clears Initialized so that Initialize can build everything again.
    ''' </summary>
    Public Sub Dispose()
        cbCategories.Dispose()
        Meals_Adapter.SelectCommand.Dispose()
        Meals_Adapter.InsertCommand.Dispose()
        Meals_Adapter.UpdateCommand.Dispose()
        Meals_Adapter.DeleteCommand.Dispose()
        Meals_Adapter.Dispose()
        Categories_Adapter.Dispose()
        Sources_Adapter.Dispose()

        Connection.Close()
        Connection.Dispose()
        Dataset.Dispose()
        Initialized = False
    End Sub


    ''' <summary>
    ''' Creates Recipes.db when it is missing, with the CUSTOM source of the user's own meals.
    ''' Import copies a recipe file's tables with INSERT ... SELECT *, so the column order is part
    ''' of that file format.
    ''' </summary>
    Public Sub CreateNew()
        ' BlankPicture is put into the script as the CUSTOM row's SourcePic, which the schema
        ' makes NOT NULL.
        Dim s As String = "
CREATE TABLE Sources (
    Source        TEXT PRIMARY KEY,
    SourceDesc    TEXT,
    SourceVersion TEXT,
    SourcePic     BLOB NOT NULL
);
CREATE TABLE Categories (
    Category_ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Category    TEXT
);
CREATE TABLE Meals (
    Meal_ID       INTEGER PRIMARY KEY AUTOINCREMENT,
    [Desc]        TEXT,
    fkCategory_ID INTEGER REFERENCES Categories (Category_ID) ON DELETE SET NULL
                                                              ON UPDATE CASCADE,
    Directions    TEXT,
    Picture       BLOB,
    TotalWeight   REAL,
    Servings      REAL,
    WeightUnknown BOOLEAN,
    UseTotalGrams BOOLEAN,
    Source        TEXT REFERENCES Sources (Source) ON DELETE CASCADE
);
CREATE TABLE MealEntries (
    MealEntry_ID       INTEGER PRIMARY KEY AUTOINCREMENT,
    _Meal_ID           INTEGER REFERENCES Meals (Meal_ID) ON DELETE CASCADE,
    fkRecipe_ID        INTEGER,
    FoodDesc           TEXT,
    FoodPortion        REAL,
    FoodKcals          REAL,
    FoodProtein        REAL,
    FoodCarbs          REAL,
    FoodFat            REAL,
    FoodAlcohol        REAL,
    UOMDesc            TEXT,
    UOMFactor          REAL,
    Notes              TEXT,
    MealEntryTimeStamp DATETIME
);
INSERT INTO Sources VALUES ('CUSTOM', 'Custom meals and recipes', '1', " & BlankPicture & ");"
        ' Given the full path of the file and the whole script to run on it.
        CreateIfMissing(BasePath & "Recipes.db", s)
    End Sub

    ''' <summary>
    ''' strSource names the source whose rows are replaced; strFileName is the recipe database to
    ''' attach.
    ''' </summary>
    Public Function Import(ByVal strSource As String, ByVal strFileName As String) As Boolean
        CreateNew()
        Dim cnImp As SQLiteConnection = New SQLiteConnection(ConnectionStringPrefix & "Recipes.db;Pooling=false")
        ' Opens its own connection to the same Recipes.db, so the module's shared connection is
        ' not used. Returns False only for SQLiteException; any other exception reaches the
        ' caller. The delete and the inserts are one transaction, so a failed insert leaves the
        ' old source as it was. Foreign keys stay on, so the tables go in parents first.
        Dim strSQL = "
PRAGMA foreign_keys = 1;
ATTACH DATABASE @FileName AS sourcedb;
BEGIN;
DELETE FROM Sources WHERE Source = @Source;
INSERT INTO Sources SELECT * FROM sourcedb.Sources;
INSERT INTO Categories SELECT * FROM sourcedb.Categories;
INSERT INTO Meals SELECT * FROM sourcedb.Meals;
INSERT INTO MealEntries SELECT * FROM sourcedb.MealEntries;
COMMIT;
VACUUM;
DETACH sourcedb;"
        ' Both parameters are bound by name across the whole script. With foreign keys on,
        ' deleting the Source row also removes its Meals, and through them their MealEntries,
        ' before the file's rows are copied.
        Dim cmdImp As SQLiteCommand = New SQLiteCommand(strSQL, cnImp)
        cmdImp.Parameters.AddWithValue("@FileName", strFileName)
        cmdImp.Parameters.AddWithValue("@Source", strSource)

        cnImp.Open()

        Try
            cmdImp.ExecuteNonQuery()
            ' Cleared so that the merge statements below can add their own parameters to the same
            ' command.
            cmdImp.Parameters.Clear()

            'Merge imported Categories (IDs > 65535) whose name already exists among the Categories with IDs <= 65535
            '   The meals of a merged category are pointed to the existing record and the imported one is deleted
            Dim dsCategories As New DataSet
            ' Loaded once as a snapshot; the SQL deletes in the loop do not change it, so dvNewer
            ' keeps every imported category while the loop runs.
            Dim daCategories As SQLiteDataAdapter = New SQLiteDataAdapter("SELECT * FROM Categories", cnImp)
            Dim cbCategories As SQLiteCommandBuilder = New SQLiteCommandBuilder(daCategories)
            daCategories.Fill(dsCategories, "Categories")
            Dim dvOlder As DataView = New DataView(dsCategories.Tables("Categories"), "Category_ID < 65536", "", DataViewRowState.CurrentRows)
            Dim dvNewer As DataView = New DataView(dsCategories.Tables("Categories"), "Category_ID > 65535", "", DataViewRowState.CurrentRows)
            Dim Row As Integer
            For Row = 0 To dvNewer.Count - 1
                ' Quotes are doubled for the filter expression, so a category named O'Brien
                ' becomes 'O''Brien'.
                dvOlder.RowFilter = "(Category_ID < 65536) AND Category = '" & dvNewer(Row)("Category").ToString().Replace("'", "''") & "'"
                If dvOlder.Count > 0 Then
                    strSQL = "UPDATE Meals SET fkCategory_ID = @NewID WHERE fkCategory_ID = @OldID"
                    cmdImp.CommandText = strSQL
                    ' If several existing categories share the name, the first one in the view
                    ' receives the meals.
                    cmdImp.Parameters.AddWithValue("@NewID", dvOlder(0)("Category_ID"))
                    cmdImp.Parameters.AddWithValue("@OldID", dvNewer(Row)("Category_ID"))
                    cmdImp.ExecuteNonQuery()
                    ' Reuses @OldID from the previous statement; the category is removed only
                    ' after none of its meals point to it.
                    strSQL = "DELETE FROM Categories WHERE Category_ID = @OldID"
                    cmdImp.CommandText = strSQL
                    cmdImp.ExecuteNonQuery()
                    cmdImp.Parameters.Clear()
                End If
            Next

            'Renumber the Category_IDs in order, starting at 1
            strSQL = "
PRAGMA foreign_keys = 1;
CREATE TEMPORARY TABLE new_ids(i INTEGER PRIMARY KEY, old_id INTEGER);
INSERT INTO new_ids VALUES(0, NULL);
INSERT INTO new_ids SELECT NULL, Category_ID FROM Categories;
DELETE FROM new_ids WHERE i = 0;
UPDATE Categories
  SET Category_ID = (SELECT i FROM new_ids WHERE old_id = Category_ID)
  WHERE Category_ID IN (SELECT old_id FROM new_ids);
DROP TABLE new_ids;"
            ' Numbers the categories 1, 2, 3 and so on through the temporary table's INTEGER
            ' PRIMARY KEY. For example, IDs 1, 2, 65537 and 65540 become 1 to 4. With foreign keys
            ' on, ON UPDATE CASCADE carries each new ID into Meals.fkCategory_ID.
            cmdImp.CommandText = strSQL
            cmdImp.ExecuteNonQuery()

            'Get the last Category_ID from Categories and set the sqlite_sequence for the Categories table to it
            strSQL = "SELECT Count(*) FROM Categories"
            cmdImp.CommandText = strSQL
            ' After renumbering, the IDs run from 1 without gaps, so the row count equals the
            ' highest ID.
            Dim Seq As Integer = CInt(cmdImp.ExecuteScalar)
            strSQL = "UPDATE sqlite_sequence SET seq = " & Seq & " WHERE name = 'Categories'"
            cmdImp.CommandText = strSQL
            ' Four categories give seq 4, so the next AUTOINCREMENT category gets 5 instead of a
            ' number above 65535. If Categories has no sqlite_sequence row, this changes nothing.
            cmdImp.ExecuteNonQuery()

            cbCategories.Dispose()
            daCategories.Dispose()
            dsCategories.Dispose()

            'Dispose so that the next initialization syncs with the imported database
            If Initialized Then Dispose()
        Catch excError As SQLiteException
            MsgBox("An error occured importing the database. Please verify the file you selected and try again!" &
                vbCrLf & vbCrLf &
                excError.Message,
                MsgBoxStyle.Critical,
                "Import Error")
            ' The message has already been shown, so the caller only learns that the import
            ' failed.
            Return False
        Finally
            ' Runs on success and on failure alike, so the import connection and command are
            ' always released.
            cnImp.Close()
            cmdImp.Dispose()
            cnImp.Dispose()
        End Try
        Return True
    End Function

End Module
