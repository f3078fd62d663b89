''' <summary>
''' Tests how Data_User creates and fills a plan file. CreateNew names the next numbered file, and
''' Initialize opens it into Data_User.Dataset. Rows added there, or values set through a
''' DataRowView of that data, reach the file at once. Each test reads the file back through
''' ReadScalar to show this.
''' </summary>
Public Class DataUserTests
    Inherits EmptyDataFolderTest

    <Fact>
    Public Sub NewPlanFileOpensAndSavesDaysAndEntriesAtOnce()
        Dim strFile As String = Data_User.CreateNew()
        Assert.Equal("User1.db", strFile)
        Data_User.Initialize(strFile)

        Dim day As DataRow = Data_User.Dataset.Tables("Days").NewRow
        day("DayDate") = New Date(2026, 12, 1)
        Data_User.Dataset.Tables("Days").Rows.Add(day)
        ' Day_ID is filled in as soon as the row is added, starting at 1 in a new file. The entry
        ' below can then point at the day through fkDay_ID.
        Assert.Equal(1L, day("Day_ID"))

        Dim entry As DataRow = Data_User.Dataset.Tables("Entries").NewRow
        entry("fkDay_ID") = day("Day_ID")
        entry("FoodDesc") = "Oats"
        entry("FoodPortion") = 1.5
        entry("UOMFactor") = 2
        entry("FoodKcals") = 100
        entry("FoodCarbs") = 20
        Data_User.Dataset.Tables("Entries").Rows.Add(entry)
        Assert.Equal(1L, entry("Entry_ID"))

        ' The totals follow portion and factor: 20 carbs x 1.5 x 2 = 60.
        Assert.Equal(60.0, entry("TotalCarbs"))
        ' 100 kcal x 1.5 x 2 = 300.
        Assert.Equal(300.0, entry("TotalCals"))

        ' The file itself is read here. The entry being there under both ids shows that adding the
        ' rows saved them without any separate save call.
        Assert.Equal("Oats", ReadScalar(strFile, "SELECT FoodDesc FROM Entries WHERE Entry_ID = 1 AND fkDay_ID = 1"))
        Assert.Equal(1L, ReadScalar(strFile, "SELECT Count(*) FROM Days"))
        ' The next plan file takes the next number.
        Assert.Equal("User2.db", Data_User.CreateNew())
    End Sub

    ''' <summary>
    ''' The Journal page binds its day fields to the current DataRowView of the Days view; each
    ''' value set there is written to the file at once.
    ''' </summary>
    <Fact>
    Public Sub DayFieldsSetThroughTheDaysViewAreSavedAndWeightConverts()
        Dim strFile As String = Data_User.CreateNew()
        Data_User.Initialize(strFile)
        Dim day As DataRow = Data_User.Dataset.Tables("Days").NewRow
        day("DayDate") = Date.Today
        day("WeightKgLb") = 2
        Data_User.Dataset.Tables("Days").Rows.Add(day)

        Dim view As DataRowView = Data_User.Dataset.Tables("Days").DefaultView(0)
        view("CurrentWeight") = 150
        ' With WeightKgLb = 2, CurrentWeight is taken as pounds. WeightLbs stays 150, and WeightKg
        ' is 150 / 2.2046 = 68.0389.
        Assert.Equal(68.0389, CDbl(view("WeightKg")), 4)
        Assert.Equal(150.0, view("WeightLbs"))
        ' WeightKgLb = 1 makes CurrentWeight kilograms. WeightKg becomes 150, and WeightLbs
        ' becomes 150 x 2.2046 = 330.6934.
        view("WeightKgLb") = 1L
        Assert.Equal(150.0, view("WeightKg"))
        Assert.Equal(330.6934, CDbl(view("WeightLbs")), 4)
        view("minAerobic") = 30
        view("descAerobic") = "Walking"
        view("minResistance") = 15
        view("descResistance") = "Weight training"
        view("Water") = 6
        view("Dairy") = 2
        view("Fruit") = 4
        view("Vitamin") = 1
        view("Oil") = 3

        ' CurrentWeight is stored in the file as a real number, so SQLite writes it as 150.0 in
        ' the joined text.
        Assert.Equal("150.0|1|30|Walking|15|Weight training|6|2|4|1|3", ReadScalar(strFile,
            "SELECT CurrentWeight || '|' || WeightKgLb || '|' || minAerobic || '|' || descAerobic || '|' || minResistance || '|' ||
                    descResistance || '|' || Water || '|' || Dairy || '|' || Fruit || '|' || Vitamin || '|' || Oil FROM Days"))
    End Sub

End Class
