' Opens the application's reference database, App.db in the application base folder, and loads six
' reference tables into one shared DataSet. Initialize first runs CreateNew, so the schema and
' seed rows exist before the connection opens. It then builds one adapter per table and fills each
' into a DataSet table named after its source table. Initialized is set last. The adapters have no
' command builders, so this module only reads.
Imports System.Data.SQLite

Friend Module Data_App
    ''' <summary>
    ''' Stays False if any Fill throws, since it is set only after all six tables load.
    ''' </summary>
    Public Property Initialized As Boolean = False
    Public Property Connection As SQLiteConnection
    Public Property Dataset As DataSet
    Public Property Tips_Adapter As SQLiteDataAdapter

    Dim daActivityLevels As SQLiteDataAdapter
    Dim daEquations As SQLiteDataAdapter
    Dim daExercises As SQLiteDataAdapter
    Dim daMacroNutrientRatios As SQLiteDataAdapter
    Dim daUnits As SQLiteDataAdapter

    Public Sub Initialize()
        CreateNew()
        ' Pooling=false means closing this connection releases the database file instead of
        ' keeping it in a pool.
        Connection = New SQLiteConnection("data source=" & AppDomain.CurrentDomain.GetData("APPBASE").ToString & "App.db;Pooling=false")
        Connection.Open()
        Dataset = New DataSet

        ' Only the id and short text are loaded, ordered by id; LongText stays in the database.
        Dim sql As String = "SELECT Tip_ID, ShortText FROM [Tips] ORDER BY Tip_ID ASC"
        Tips_Adapter = New SQLiteDataAdapter(sql, Connection)

        sql = "SELECT * FROM [ActivityLevels]"
        daActivityLevels = New SQLiteDataAdapter(sql, Connection)

        sql = "SELECT * FROM [Equations]"
        daEquations = New SQLiteDataAdapter(sql, Connection)

        sql = "SELECT * FROM [Exercises]"
        daExercises = New SQLiteDataAdapter(sql, Connection)

        sql = "SELECT * FROM [MacroNutrientRatios]"
        daMacroNutrientRatios = New SQLiteDataAdapter(sql, Connection)

        sql = "SELECT * FROM [Units]"
        daUnits = New SQLiteDataAdapter(sql, Connection)

        ' The connection is already open, so each Fill leaves it open.
        Tips_Adapter.Fill(Dataset, "Tips")
        daActivityLevels.Fill(Dataset, "ActivityLevels")
        daEquations.Fill(Dataset, "Equations")
        daExercises.Fill(Dataset, "Exercises")
        daMacroNutrientRatios.Fill(Dataset, "MacroNutrientRatios")
        daUnits.Fill(Dataset, "Units")

        Initialized = True
    End Sub

    ''' <summary>
    ''' Creates App.db in the application folder when it is missing, with the reference rows the
    ''' screens read. Conversions starts on Units 49 to 48, 32 to 33 and 1 to 2, and tells the
    ''' temperature formula from the 1:2 ratio of the Celsius and Fahrenheit factors.
    ''' </summary>
    Public Sub CreateNew()
        ' In Units, each Factor is relative to the type's base unit with factor 1 (ml for volume,
        ' g for weight). For example, 2 tbsp = 2 × 14.78676478125 = 29.5735295625 ml, the fluid
        ' ounce factor. Every MacroNutrientRatios row sums to 100, such as 20 + 50 + 30. Exercises
        ' are inserted without ids, so on a fresh table INTEGER PRIMARY KEY numbers them 1 to 7 in
        ' listed order, grouped by Type 1 or 2.
        Dim s As String = "
CREATE TABLE Tips (
    Tip_ID    INTEGER PRIMARY KEY,
    ShortText TEXT,
    LongText  TEXT
);
CREATE TABLE ActivityLevels (
    Activity_ID  INTEGER PRIMARY KEY,
    ActivityName TEXT
);
CREATE TABLE Equations (
    Equation_ID  INTEGER PRIMARY KEY,
    EquationName TEXT,
    Description  TEXT
);
CREATE TABLE MacroNutrientRatios (
    Macro_ID  INTEGER PRIMARY KEY,
    MacroDesc TEXT,
    Protein   REAL,
    Carbs     REAL,
    Fat       REAL,
    Alcohol   REAL
);
CREATE TABLE Exercises (
    Exercise_ID  INTEGER PRIMARY KEY,
    Type         INTEGER,
    descExercise TEXT
);
CREATE TABLE Units (
    Unit_ID   INTEGER PRIMARY KEY,
    LongDesc  TEXT,
    ShortDesc TEXT,
    Type      TEXT,
    Factor    REAL
);
INSERT INTO Tips VALUES
    (1, '{\rtf1\ansi {\b Energy per gram}\par Protein and carbohydrates give 4 kcal per gram, fat 9 and alcohol 7.}',
        '{\rtf1\ansi {\b\fs36 Energy per gram}\par\par Protein and carbohydrates give about 4 kcal per gram, fat about 9 kcal and alcohol about 7 kcal. A food with 10 g protein, 20 g carbohydrates and 5 g fat holds about 165 kcal.}'),
    (2, '{\rtf1\ansi {\b A steady pace}\par 500 kcal a day below your needs loses about a pound a week.}',
        '{\rtf1\ansi {\b\fs36 A steady pace}\par\par A pound of body fat stores roughly 3,500 kcal. Eating 500 kcal a day less than your body uses loses about one pound (0.45 kg) a week.}'),
    (3, '{\rtf1\ansi {\b BMR and activity}\par Your activity level turns your BMR into your daily energy needs.}',
        '{\rtf1\ansi {\b\fs36 BMR and activity}\par\par The basal metabolic rate (BMR) is the energy your body uses at rest. Multiplied by your activity factor, from 1.2 for little exercise to 1.9 for very hard exercise, it gives the energy you use in a day.}');
INSERT INTO ActivityLevels VALUES
    (1, 'Sedentary'),
    (2, 'Lightly active'),
    (3, 'Moderately active'),
    (4, 'Very active'),
    (5, 'Extra active');
INSERT INTO Equations VALUES
    (1, 'Harris-Benedict', 'The Harris-Benedict equation (1919) estimates the BMR from weight, height, age and gender.'),
    (2, 'Revised Harris-Benedict', 'The Harris-Benedict equation as revised by Roza and Shizgal (1984).'),
    (3, 'Mifflin-St Jeor', 'The Mifflin-St Jeor equation (1990), found closer to measured BMR than Harris-Benedict in most adults.');
INSERT INTO MacroNutrientRatios VALUES
    (1, 'Balanced: 20% protein, 50% carbohydrates, 30% fat.', 20, 50, 30, 0),
    (2, 'Low fat: 20% protein, 60% carbohydrates, 20% fat.', 20, 60, 20, 0),
    (3, 'High protein: 30% protein, 40% carbohydrates, 30% fat.', 30, 40, 30, 0),
    (4, 'Low carbohydrate: 30% protein, 20% carbohydrates, 50% fat.', 30, 20, 50, 0);
INSERT INTO Exercises (Type, descExercise) VALUES
    (1, 'Walking'),
    (1, 'Running'),
    (1, 'Cycling'),
    (1, 'Swimming'),
    (2, 'Weight training'),
    (2, 'Body-weight exercises'),
    (2, 'Resistance bands');
INSERT INTO Units VALUES
    (1, 'Celsius', '°C', 'temp', 1),
    (2, 'Fahrenheit', '°F', 'temp', 2),
    (30, 'Teaspoon', 'tsp', 'volume', 4.92892159375),
    (31, 'Tablespoon', 'tbsp', 'volume', 14.78676478125),
    (32, 'Cup', 'cup', 'volume', 236.5882365),
    (33, 'Milliliter', 'ml', 'volume', 1),
    (34, 'Liter', 'l', 'volume', 1000),
    (35, 'Fluid ounce', 'fl oz', 'volume', 29.5735295625),
    (47, 'Gram', 'g', 'weight', 1),
    (48, 'Kilogram', 'kg', 'weight', 1000),
    (49, 'Pound', 'lb', 'weight', 453.59237),
    (50, 'Ounce', 'oz', 'weight', 28.349523125);"
        ' Uses the same path that Initialize opens, so the file it connects to is the one this
        ' script targets.
        CreateIfMissing(AppDomain.CurrentDomain.GetData("APPBASE").ToString & "App.db", s)
    End Sub
End Module
