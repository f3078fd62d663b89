Imports System.Data.SQLite

Public Class RecipesTests
    Inherits EmptyDataFolderTest

    ''' <summary>
    ''' Adds a CUSTOM meal through the data set and returns the Meal_ID assigned on adding it.
    ''' Passing DBNull.Value as Category leaves the meal without a category.
    ''' </summary>
    Private Function AddMeal(Desc As String, TotalWeight As Double, Servings As Double, WeightUnknown As Boolean, Category As Object) As Long
        Dim meal As DataRow = Data_Recipes.Dataset.Tables("Meals").NewRow
        meal("Desc") = Desc
        meal("TotalWeight") = TotalWeight
        meal("Servings") = Servings
        meal("WeightUnknown") = WeightUnknown
        meal("UseTotalGrams") = False
        meal("fkCategory_ID") = Category
        meal("Source") = "CUSTOM"
        Data_Recipes.Dataset.Tables("Meals").Rows.Add(meal)
        Return meal("Meal_ID")
    End Function

    ''' <summary>
    ''' Runs SQL straight against a connection, bypassing the data set. It uses the module's open
    ''' connection unless another one is passed in.
    ''' </summary>
    Private Sub Execute(Sql As String, Optional cn As SQLiteConnection = Nothing)
        Using cmd As New SQLiteCommand(Sql, If(cn, Data_Recipes.Connection))
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub MealKcalsArePer100gOrPerServingWhenTheWeightIsUnknown()
        Data_Recipes.Initialize()
        Dim idWeighed As Long = AddMeal("Stew", 200, 2, False, DBNull.Value)
        Dim idUnknown As Long = AddMeal("Soup", 0, 3, True, DBNull.Value)
        ' 150 g of a food with 100 kcal per 100 g: 150 kcal in each meal.
        For Each id As Long In {idWeighed, idUnknown}
            ' Each entry is 150 x 100 kcal x 0.01 = 150 kcal. The rows go straight to the file, so
            ' the data set only sees them after it is reopened below.
            Execute("INSERT INTO MealEntries (_Meal_ID, FoodDesc, FoodPortion, FoodKcals, UOMDesc, UOMFactor) VALUES (" & id & ", 'Beans', 150, 100, 'gram', 0.01)")
        Next
        Data_Recipes.Dispose()
        Data_Recipes.Initialize()

        Dim meals As DataTable = Data_Recipes.Dataset.Tables("Meals")
        ' The weighed meal's 150 kcal over its 200 g gives 150 / 200 x 100 = 75 kcal per 100 g.
        Assert.Equal(75.0, meals.Select("Meal_ID = " & idWeighed).Single()("Kcals"), 6)
        ' The meal whose weight is unknown spreads its 150 kcal over 3 servings, giving 50 kcal
        ' each.
        Assert.Equal(50.0, meals.Select("Meal_ID = " & idUnknown).Single()("Kcals"), 6)
        Assert.Equal("per Serving", meals.Select("Meal_ID = " & idUnknown).Single()("Serving"))
    End Sub

    <Fact>
    Public Sub DeletingACategoryLeavesItsMealsWithoutOne()
        Data_Recipes.Initialize()
        Dim cat As DataRow = Data_Recipes.Dataset.Tables("Categories").NewRow
        cat("Category") = "Soups"
        Data_Recipes.Dataset.Tables("Categories").Rows.Add(cat)
        Dim id As Long = AddMeal("Soup", 500, 4, False, cat("Category_ID"))
        ' A meal's DescBrand shows its category in brackets.
        Assert.Equal("Soup (Soups)", Data_Recipes.Dataset.Tables("Meals").Select("Meal_ID = " & id).Single()("DescBrand"))

        cat.Delete()
        ' The deleted category's meals keep their rows, but their fkCategory_ID becomes null. This
        ' holds both in the loaded table and in the file.
        Assert.True(IsDBNull(Data_Recipes.Dataset.Tables("Meals").Select("Meal_ID = " & id).Single()("fkCategory_ID")))
        Assert.Equal(DBNull.Value, ReadScalar("Recipes.db", "SELECT fkCategory_ID FROM Meals WHERE Meal_ID = " & id))
        Assert.Equal(0L, ReadScalar("Recipes.db", "SELECT Count(*) FROM Categories"))
    End Sub

    ''' <summary>
    ''' A recipe file of the same format, whose categories are numbered from 65536. It is made
    ''' from the data folder's Recipes.db, which is created when missing.
    ''' </summary>
    Private Function AcmeRecipeFile() As String
        ' CreateNew makes sure the data folder has a Recipes.db to copy. Any earlier copy in the
        ' temp folder is overwritten.
        Data_Recipes.CreateNew()
        Dim strFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "belsavex-import.db")
        IO.File.Copy(BasePath & "Recipes.db", strFile, True)
        ' Pooling is off so that closing the connection releases the file. The test can then move
        ' on to import the file and later delete it.
        Using cn As New SQLiteConnection("data source=" & strFile & ";Pooling=false")
            cn.Open()
            ' The copy keeps only the ACME source, with categories 65536 and 65537 and two meals.
            ' Only Porridge (1000) has an entry.
            Execute("DELETE FROM Categories; DELETE FROM Sources;
INSERT INTO Sources VALUES ('ACME', 'Acme recipes', '1', X'00');
INSERT INTO Categories VALUES (65536, 'Breakfast'), (65537, 'Soups');
INSERT INTO Meals (Meal_ID, [Desc], fkCategory_ID, Source) VALUES (1000, 'Porridge', 65536, 'ACME'), (1001, 'Broth', 65537, 'ACME');
INSERT INTO MealEntries (_Meal_ID, FoodDesc) VALUES (1000, 'Oats');", cn)
        End Using
        Return strFile
    End Function

    <Fact>
    Public Sub ImportIntoAFolderWithoutRecipesDbKeepsTheImportedFile()
        Dim strFile As String = AcmeRecipeFile()
        ' The data folder is emptied again, so the import meets a folder with no Recipes.db.
        EmptyDataFolder()

        Assert.True(Data_Recipes.Import("ACME", strFile))

        ' Both ACME meals end up in the newly created Recipes.db.
        Assert.Equal(2L, ReadScalar("Recipes.db", "SELECT Count(*) FROM Meals WHERE Source = 'ACME'"))
        ' The imported file still has its ACME source afterwards, so the import leaves it in
        ' place.
        Using cn As New SQLiteConnection("data source=" & strFile & ";Pooling=false")
            cn.Open()
            Using cmd As New SQLiteCommand("SELECT Count(*) FROM Sources WHERE Source = 'ACME'", cn)
                Assert.Equal(1L, cmd.ExecuteScalar())
            End Using
        End Using
        ' The temporary copy is removed by hand, since it lies outside the data folder.
        IO.File.Delete(strFile)
    End Sub

    <Fact>
    Public Sub ImportMergesACategoryOfTheSameName()
        Data_Recipes.Initialize()
        Dim cat As DataRow = Data_Recipes.Dataset.Tables("Categories").NewRow
        cat("Category") = "Breakfast"
        Data_Recipes.Dataset.Tables("Categories").Rows.Add(cat)
        ' Closes Recipes.db, leaving the local Breakfast category (id 1) in the file before the
        ' import.
        Data_Recipes.Dispose()

        Dim strFile As String = AcmeRecipeFile()
        Assert.True(Data_Recipes.Import("ACME", strFile))
        IO.File.Delete(strFile)

        ' Two categories in all: the imported Breakfast merged with the local one, plus Soups.
        Assert.Equal(2L, ReadScalar("Recipes.db", "SELECT Count(*) FROM Categories"))
        ' Porridge's category 65536 is mapped to the local Breakfast id 1.
        Assert.Equal(1L, ReadScalar("Recipes.db", "SELECT fkCategory_ID FROM Meals WHERE [Desc] = 'Porridge'"))
        Assert.Equal("Soups", ReadScalar("Recipes.db", "SELECT Category FROM Meals JOIN Categories ON fkCategory_ID = Category_ID WHERE [Desc] = 'Broth'"))
        ' The sequence is at 2, so Soups received a new local id rather than keeping 65537.
        Assert.Equal(2L, ReadScalar("Recipes.db", "SELECT seq FROM sqlite_sequence WHERE name = 'Categories'"))
        ' Meal entries keep pointing at their meal's id, 1000.
        Assert.Equal(1L, ReadScalar("Recipes.db", "SELECT Count(*) FROM MealEntries WHERE _Meal_ID = 1000"))
    End Sub

End Class
