Imports System.Data.SQLite

''' <summary>
''' Reference tables from App.db in the application folder, loaded once. No update commands are
''' built, so edits to these tables are never saved.
''' </summary>
Friend Module Data_App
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
        ' With pooling off, closing the connection releases the database file.
        Connection = New SQLiteConnection("data source=" & AppDomain.CurrentDomain.GetData("APPBASE").ToString & "App.db;Pooling=false")
        Connection.Open()
        Dataset = New DataSet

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

        Tips_Adapter.Fill(Dataset, "Tips")
        daActivityLevels.Fill(Dataset, "ActivityLevels")
        daEquations.Fill(Dataset, "Equations")
        daExercises.Fill(Dataset, "Exercises")
        daMacroNutrientRatios.Fill(Dataset, "MacroNutrientRatios")
        daUnits.Fill(Dataset, "Units")

        ' Set only after every fill succeeds, so a failed load leaves it False.
        Initialized = True
    End Sub
End Module
