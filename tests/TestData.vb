Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The data modules keep their state in modules, so the tests run one at a time and each starts
''' on a data folder with no database in it.
''' </summary>
Module TestData

    ''' <summary>
    ''' Closes what the tests opened and deletes the databases under DB_Connect.BasePath. Under
    ''' Mono the backslashes are part of the file name, so the files are found by that prefix.
    ''' </summary>
    Public Sub EmptyDataFolder()
        If Data_User.Initialized Then Data_User.Dispose()
        If Data_Plans.Initialized Then Data_Plans.Dispose()
        If Data_Foods.Initialized Then Data_Foods.Dispose()
        If Data_Recipes.Initialized Then Data_Recipes.Dispose()
        If Data_Manager.DB_FoodInitialized Then Data_Manager.CloseFoodData()
        If Data_App.Initialized Then
            Data_App.Connection.Close()
            Data_App.Initialized = False
        End If
        File.Delete(AppDomain.CurrentDomain.GetData("APPBASE").ToString & "App.db")
        Dim folder As String = Path.GetDirectoryName(BasePath & "x")
        For Each f As String In Directory.GetFiles(folder)
            If f.StartsWith(BasePath) Then File.Delete(f)
        Next
    End Sub

    ''' <summary>
    ''' A value read straight from the file, on a connection of its own.
    ''' </summary>
    Public Function ReadScalar(FileName As String, Sql As String) As Object
        Using cn As New SQLite.SQLiteConnection(ConnectionStringPrefix & FileName & ";Pooling=false")
            cn.Open()
            Using cmd As New SQLite.SQLiteCommand(Sql, cn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

End Module

''' <summary>
''' Each test class that derives from this starts, and leaves, with no database in the data folder.
''' </summary>
Public MustInherit Class EmptyDataFolderTest
    Implements IDisposable

    Public Sub New()
        EmptyDataFolder()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        EmptyDataFolder()
    End Sub

End Class
