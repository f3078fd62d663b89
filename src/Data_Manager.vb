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
		DB_FoodConnection.Dispose()
		DB_FoodInitialized = False

	End Sub
#End Region


End Module
