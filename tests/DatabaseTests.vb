''' <summary>
''' A first start on a machine with no databases: each module creates its file with the rows the
''' program assumes, and saves its changes at once.
''' </summary>
Public Class DatabaseTests
    Inherits EmptyDataFolderTest

    ''' <summary>
    ''' Each module's Initialize is expected to create its file and seed it, since the folder starts
    ''' empty.
    ''' </summary>
    <Fact>
    Public Sub EachModuleCreatesItsDatabaseOnANewMachine()
        Data_Plans.Initialize()
        Dim config As DataTable = Data_Plans.Dataset.Tables("Config")
        Assert.Equal(1, config.Rows.Count)
        ' A new Config row has no plan selected (id 0) and no activation code.
        Assert.Equal(0L, config.Rows(0)("SelectedPlanID"))
        Assert.True(IsDBNull(config.Rows(0)("ActivationCode")))
        Assert.Equal(0, Data_Plans.Dataset.Tables("UserDatabases").Rows.Count)

        Data_Foods.Initialize()
        Dim custom As DataRow = Data_Foods.Dataset.Tables("Sources").Select("Source = 'CUSTOM'").Single()
        ' The CUSTOM source is seeded with a non-empty picture.
        Assert.NotEmpty(CType(custom("SourcePic"), Byte()))

        Data_Manager.InitializeFoodData()
        Dim gram As DataRow = Data_Manager.Foods.Tables("UOM").Select("UOM_ID = 1").Single()
        Assert.Equal("gram", gram("Desc"))
        ' The seeded gram unit has factor 0.01. For example, a portion of 150 grams counts as 1.5
        ' of the per-100 g values.
        Assert.Equal(0.01, gram("Factor"))

        Data_Recipes.Initialize()
        Assert.Equal(1, Data_Recipes.Dataset.Tables("Sources").Select("Source = 'CUSTOM'").Length)

        Data_App.Initialize()
        Dim tables As DataTableCollection = Data_App.Dataset.Tables
        ' Welcome shows tip number n from row n - 1, and the long text by Tip_ID.
        For i As Integer = 0 To tables("Tips").Rows.Count - 1
            ' Tip ids must run 1, 2, 3 … with no gaps, in row order. Tip n is then always found at
            ' row n - 1.
            Assert.Equal(CLng(i + 1), tables("Tips").Rows(i)("Tip_ID"))
        Next
        Assert.NotEmpty(tables("Tips").Rows)
        ' Exactly ids 1 to 5 must be present. The Select sorts by id, so the order in the table
        ' does not matter.
        Assert.Equal({1L, 2L, 3L, 4L, 5L}, tables("ActivityLevels").Select("", "Activity_ID").Select(Function(r) CLng(r("Activity_ID"))))
        Assert.Equal({1L, 2L, 3L}, tables("Equations").Select("", "Equation_ID").Select(Function(r) CLng(r("Equation_ID"))))
        Assert.NotEmpty(tables("MacroNutrientRatios").Rows)
        ' At least one exercise must be seeded for each of types 1 and 2.
        Assert.NotEmpty(tables("Exercises").Select("Type = 1"))
        Assert.NotEmpty(tables("Exercises").Select("Type = 2"))
        ' Conversions' starting pairs, and the 1:2 factors that pick the temperature formula.
        Dim units As DataTable = tables("Units")
        Assert.Equal("weight", units.Select("Unit_ID = 49").Single()("Type"))
        Assert.Equal("weight", units.Select("Unit_ID = 48").Single()("Type"))
        Assert.Equal("volume", units.Select("Unit_ID = 32").Single()("Type"))
        Assert.Equal("volume", units.Select("Unit_ID = 33").Single()("Type"))
        ' Only the ratio is checked: the factor of unit 1 is half that of unit 2.
        Assert.Equal(0.5, units.Select("Unit_ID = 1").Single()("Factor") / units.Select("Unit_ID = 2").Single()("Factor"))
    End Sub

    <Fact>
    Public Sub PlanAddedGetsItsIdAndTheSelectedPlanIsSaved()
        Data_Plans.Initialize()
        Dim plan As DataRow = Data_Plans.Dataset.Tables("UserDatabases").NewRow
        plan("Filename") = "User1.db"
        plan("PlanName") = "Summer"
        Data_Plans.Dataset.Tables("UserDatabases").Rows.Add(plan)
        ' Database_ID is assigned as the row is added, starting at 1 in a new Plans.db.
        Assert.Equal(1L, plan("Database_ID"))

        Data_Plans.Dataset.Tables("Config").Rows(0)("SelectedPlanID") = plan("Database_ID")
        ' Setting the field is enough for the new value to reach the file; nothing else is called.
        Assert.Equal(1L, ReadScalar("Plans.db", "SELECT SelectedPlanID FROM Config"))
        Assert.Equal("Summer", ReadScalar("Plans.db", "SELECT PlanName FROM UserDatabases WHERE Database_ID = 1"))
    End Sub

    <Fact>
    Public Sub CustomFoodIsSavedWhenAddedChangedAndDeleted()
        Data_Foods.Initialize()
        Dim food As DataRow = Data_Foods.Dataset.Tables("Food").NewRow
        food("Desc") = "Oats"
        food("Kcals") = 370
        food("Source") = "CUSTOM"
        Data_Foods.Dataset.Tables("Food").Rows.Add(food)
        ' The id assigned on adding the row is read back here and used to find the row in the
        ' file.
        Dim id As Long = food("Food_ID")
        Assert.Equal("Oats", ReadScalar("Foods.db", "SELECT [Desc] FROM Food WHERE Food_ID = " & id))

        food("Brand") = "Mill"
        ' DescBrand follows a changed Brand at once, in the form "Desc (Brand)".
        Assert.Equal("Oats (Mill)", food("DescBrand"))
        Assert.Equal("Mill", ReadScalar("Foods.db", "SELECT Brand FROM Food WHERE Food_ID = " & id))

        food.Delete()
        ' A count of 0 shows that the delete reached the file. A new Foods.db holds no other
        ' foods.
        Assert.Equal(0L, ReadScalar("Foods.db", "SELECT Count(*) FROM Food"))
    End Sub

    ''' <summary>
    ''' The unit that SelectUOM defines: a CUSTOM unit from id 65536 up, in the file and in the
    ''' loaded table, and loaded once again after the food data is closed and opened again.
    ''' </summary>
    <Fact>
    Public Sub DefinedUnitIsCustomFrom65536AndReloadsOnce()
        Data_Manager.InitializeFoodData()
        ' Custom unit ids start at 65536 and go up by one for each unit added.
        Assert.Equal(65536L, Data_Manager.AddCustomUOM("slice", 0.3))
        Assert.Equal(65537L, Data_Manager.AddCustomUOM("cup", 2.4))
        Assert.Equal("CUSTOM", ReadScalar("Foods.db", "SELECT Source FROM UOM WHERE UOM_ID = 65536 AND [Desc] = 'slice' AND Factor = 0.3"))
        ' Three rows: the seeded gram unit plus the two custom units.
        Assert.Equal(3, Data_Manager.Foods.Tables("UOM").Rows.Count)

        Data_Manager.CloseFoodData()
        Data_Manager.InitializeFoodData()
        ' Still three rows after reopening. The custom units are loaded once and not added a
        ' second time.
        Assert.Equal(3, Data_Manager.Foods.Tables("UOM").Rows.Count)
    End Sub

End Class
