Imports System.Xml.Linq

Public Class ReportDefinitionTests

    ''' <summary>
    ''' These are the fields of the CurrentPlan data set, shared by both summary reports.
    ''' </summary>
    Private Const CurrentPlan As String = "PlanName PlanDesc FullName ActivityLevel FirstDate LastDate TotalDays PlannedDays MaxCals AvgCals ratioProtein ratioCarbs ratioFat ratioAlcohol"

    ''' <summary>
    ''' Each report window names an embedded definition and the data sources it hands over; the
    ''' definition must be there under that name and declare each source with its columns.
    ''' </summary>
    <Theory>
    <InlineData("belsavex.DailySummaryReport.rdlc",
                "DailySummary", "DayDate date Day_ID DayDate1 Notes CurrentWeight WeightKgLb Water Dairy Fruit Vitamin Oil minAerobic minResistance descAerobic descResistance Entry_ID fkDay_ID fkMealTime_ID fkRecipe_ID FoodDesc FoodPortion FoodKcals FoodProtein FoodCarbs FoodFat FoodAlcohol UOMDesc UOMFactor Notes1 EntryTimeStamp SumCals SumProtein SumCarbs SumFat SumAlcohol",
                "CurrentPlan", CurrentPlan)>
    <InlineData("belsavex.WeeklySummaryReport.rdlc",
                "WeeklySummary", "Weekof DayDate Notes CurrentWeight WeightKgLb SumCals SumProtein SumCarbs SumFat SumAlcohol",
                "CurrentPlan", CurrentPlan)>
    <InlineData("belsavex.RecipeReport.rdlc",
                "Recipes_Meals", "Meal_ID Desc fkCategory_ID Directions Picture TotalWeight Servings WeightUnknown UseTotalGrams Source Kcals Protein Carbs Fat Alcohol DescBrand Serving ServingSize CalsPerServing",
                "MealEntries", "MealEntry_ID fkMeal_ID FoodDesc FoodPortion FoodKcals FoodProtein FoodCarbs FoodFat FoodAlcohol UOMDesc UOMFactor Notes MealEntryTimeStamp TotalCals TotalProtein TotalCarbs TotalFat TotalAlcohol TotalGrams",
                "Recipes_Sources", "Source SourceDesc SourceVersion SourcePic",
                "Recipes_Categories", "Category_ID Category")>
    Public Sub DefinitionIsEmbeddedWithItsDataSetsAndFields(Resource As String, ParamArray NamesAndFields As String())
        Dim doc As XDocument
        ' The definitions are read from the assembly that holds DB_Connect. The resource name must
        ' match exactly, or the stream is Nothing and the test fails here.
        Using stream = GetType(DB_Connect).Assembly.GetManifestResourceStream(Resource)
            Assert.NotNull(stream)
            doc = XDocument.Load(stream)
        End Using
        Dim ns As XNamespace = doc.Root.Name.Namespace
        Assert.Equal("Report", doc.Root.Name.LocalName)
        ' Either the 2008 or the 2010 report definition schema is accepted.
        Assert.Contains(ns.NamespaceName, {"http://schemas.microsoft.com/sqlserver/reporting/2008/01/reportdefinition",
                                           "http://schemas.microsoft.com/sqlserver/reporting/2010/01/reportdefinition"})
        ' A definition without a Body element fails here.
        Assert.NotNull(doc.Root.Element(ns + "Body"))

        Dim dataSets = doc.Root.Element(ns + "DataSets").Elements(ns + "DataSet").ToList()
        ' NamesAndFields alternates a data set name with its space-separated fields. The recipe
        ' case passes 8 strings, so it expects 4 data sets.
        Assert.Equal(NamesAndFields.Length \ 2, dataSets.Count)
        For i As Integer = 0 To NamesAndFields.Length - 1 Step 2
            Dim strName As String = NamesAndFields(i)
            ' Single fails when a data set name is missing or appears twice.
            Dim ds = dataSets.Single(Function(d) d.Attribute("Name").Value = strName)
            ' Each Field's DataField text is read in document order.
            Dim fields = ds.Element(ns + "Fields").Elements(ns + "Field").Select(Function(f) f.Element(ns + "DataField").Value)
            ' Both order and count must match, so a field added, dropped or moved in the
            ' definition fails the test.
            Assert.Equal(NamesAndFields(i + 1).Split(" "c), fields.ToArray())
        Next
    End Sub

End Class
