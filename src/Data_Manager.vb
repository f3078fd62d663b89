Imports System.Data
Imports System.Data.SQLite
Public Module Data_Manager

#Region "Properties"
	Private DB_FoodConnection As SQLiteConnection
	Private DB_Foods As DataSet = New DataSet
	Public DB_FoodInitialized As Boolean = False
	Public ReadOnly Property Foods As DataSet
		Get
			Return DB_Foods
		End Get
	End Property
#End Region
#Region "Public Methods"
	Public Sub InitializeFoodData()
		' Repeated calls do nothing until CloseFoodData clears the flag, so the tables are filled
		' only once per open connection.
		If Not Data_Manager.DB_FoodInitialized Then
			Data_Foods.CreateNew()
			Data_Manager.DB_FoodConnection = New SQLiteConnection(ConnectionStringPrefix & "Foods.db;Pooling=True")
			Data_Manager.DB_FoodConnection.Open()

			Dim adapter As SQLiteDataAdapter = New SQLiteDataAdapter()
			' SQLite sets foreign_keys per connection, so each query turns it on again for the
			' connection these tables read from.
			adapter.SelectCommand = New SQLiteCommand("PRAGMA foreign_keys = 1;Select * from Food", DB_FoodConnection)
			adapter.Fill(Data_Manager.DB_Foods, "Food")
			adapter.SelectCommand = New SQLiteCommand("PRAGMA foreign_keys = 1;Select * from UOM", DB_FoodConnection)
			adapter.Fill(Data_Manager.DB_Foods, "UOM")
			adapter.SelectCommand = New SQLiteCommand("PRAGMA foreign_keys = 1;Select * from J_Food_UOM", DB_FoodConnection)
			adapter.Fill(Data_Manager.DB_Foods, "J_Food_UOM")
			' Sources is read sorted by name, so its rows arrive in alphabetical order.
			adapter.SelectCommand = New SQLiteCommand("PRAGMA foreign_keys = 1;Select * from Sources ORDER BY Source ASC", DB_FoodConnection)
			adapter.Fill(Data_Manager.DB_Foods, "Sources")
			DB_FoodInitialized = True
		End If
	End Sub

	Public Sub CloseFoodData()

		Data_Manager.DB_Foods.Dispose()
		' A new DataSet, so that the next InitializeFoodData does not fill the old tables twice.
		DB_Foods = New DataSet
		DB_FoodConnection.Dispose()
		DB_FoodInitialized = False

	End Sub

	''' <summary>
	''' Writes a unit the user defines to Foods.db's UOM with Source CUSTOM, under the next id from
	''' 65536 up (ids below are built-in units), adds it to the loaded UOM table and returns its id.
	''' Factor is in multiples of 100 g.
	''' </summary>
	Public Function AddCustomUOM(Desc As String, Factor As Double) As Long
		Dim cmd As New SQLiteCommand("INSERT INTO UOM (UOM_ID, [Desc], Factor, Source)
SELECT Max(65535, IfNull(Max(UOM_ID), 0)) + 1, @Desc, @Factor, 'CUSTOM' FROM UOM;
SELECT last_insert_rowid();", DB_FoodConnection)
		cmd.Parameters.AddWithValue("@Desc", Desc)
		cmd.Parameters.AddWithValue("@Factor", Factor)
		Dim lngID As Long = CLng(cmd.ExecuteScalar())
		cmd.Dispose()

		Dim row As DataRow = DB_Foods.Tables("UOM").NewRow
		row("UOM_ID") = lngID
		row("Desc") = Desc
		row("Factor") = Factor
		row("Source") = "CUSTOM"
		DB_Foods.Tables("UOM").Rows.Add(row)
		Return lngID
	End Function
#End Region


End Module
