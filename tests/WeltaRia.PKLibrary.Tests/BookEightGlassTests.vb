Imports System.Collections
Imports WeltaRia
Imports Xunit

''' <summary>Book 8's glass sub-unit rules, run by PK 235's pricing (loaded through the class factory) over the glass its setup registers.</summary>
Public Class BookEightGlassTests

    <Fact>
    Public Sub BookEightsGlazingBeadRuleRunsOnTheGlassSubUnitOfALooseVinylGlassWithItsBeadIncluded()
        Using database As New LocalDatabase(
                "CREATE TABLE AttrPricingGroup (GroupID int, AttributesFormat int)",
                "CREATE TABLE AttrPricing (GroupID int, PriceCode text, Attr1 text, Attr2 text, Price real, EffectiveDate datetime)")
            Dim data = database.Open()
            ' A vinyl unit ordered as glass only, in a book 8 quote.
            Dim unit As New Window With {.SeriesName = "Latitude Series", .SubUnitName = "Unit", .DataAccess = data, .PropertyBag = New Hashtable,
                                         .Dimensions = New DimensionList, .Grilleapp = New clsGrilleApp}
            Dim windowset As New Windowset With {.Name = "Casement", .DisplayName = "Casement"}
            windowset.Windows.Add(unit)
            DirectCast(unit, AWindow).ParentWindowset = windowset
            Dim group As New WindowGroup
            group.WindowSets.Add(windowset)
            DirectCast(windowset, AWindowset).ParentWindowGroup = group
            ' The library's query cache holds the unit's product tree node (see WindowDimensionLogicTests).
            Dim tree As New System.Data.DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Casement", 0)
            Dim library As New VSALibrary With {.DataAccess = data, .PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}, .Quote = New TormeVex.Quotation.clsQuotation With {.PriceBook = 8}}
            unit.LibraryObject = library
            unit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Unit"})
            unit.QuestionGroups("Unit").Questions.Add(New Question With {.BackendName = "Unit Type", .QuestionType = QuestionTypes.Standard_Question, .CurrentAnswer = New Answer With {.BackendName = "Glass Only"}})
            ' Its glass sub-unit (the model's kind), its glazing bead included.
            Dim glass As New Window With {.SubUnitName = "Glass", .ParentWindow = unit, .SubUnitType = SubUnitTypes.Glass, .LibraryObject = library, .DataAccess = data}
            glass.glass.Add(New Glass With {.GlassShape = WindowTypes.Rectangle})
            glass.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Glass"})
            glass.QuestionGroups("Glass").Questions.Add(New Question With {.BackendName = "Glazing Bead", .Visible = True, .QuestionType = QuestionTypes.Standard_Question, .CurrentAnswer = New Answer With {.BackendName = "Included"}})
            unit.SubUnits.Add(glass)
            Dim pricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "235", "Pricing", 0), NonCS_Pricing)
            DirectCast(pricing, AVSAObject).DataAccess = data
            DirectCast(pricing, AVSAObject).LibraryObject = library
            Dim common As New VSACommon With {.LibraryObject = library, .DataAccess = data}
            common.Windows.Add(unit)
            common.WindowSets.Add(windowset)

            pricing.Pricing(common)

            ' Book 8's glazing bead rule (86703) runs on the glass sub-unit the book's setup made.
            Dim entry = Assert.Single(pricing.PricingHistory, Function(h) h.RuleID = 86703)
            Assert.Equal(0, entry.SubUnitIndex)
            Assert.Equal(SubUnitTypes.Glass, entry.SubUnitType)
        End Using
    End Sub

End Class
