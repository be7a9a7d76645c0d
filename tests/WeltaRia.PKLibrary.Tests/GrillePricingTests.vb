Imports WeltaRia
Imports Xunit

''' <summary>A grille pattern from the build, on a unit priced by the brand's pricing library, both loaded through the class factory.</summary>
Public Class GrillePricingTests

    Private Shared Function NewQuestion(ByVal name As String, ByVal answer As String) As Question
        Return New Question With {.BackendName = name, .QuestionType = QuestionTypes.Standard_Question, .CurrentAnswer = New Answer With {.BackendName = answer}}
    End Function

    ''' <summary>A complete PDL unit of the pattern (in a book 8 quote), the glass sub-unit it returns answering the pattern's lite counts.</summary>
    Private Shared Function GlassOf(ByVal data As WeltaRia.Data.LocalDataAccess, ByVal gpi As Integer, ByVal ParamArray counts As String()) As Window
        Dim unit As New Window With {.SeriesName = "Classic Series", .SubUnitName = "Unit", .DataAccess = data, .PropertyBag = New System.Collections.Hashtable}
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
        unit.LibraryObject = New VSALibrary With {.DataAccess = data, .PropertyBag = New System.Collections.Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}},
                                                  .Quote = New TormeVex.Quotation.clsQuotation With {.PriceBook = 8}}
        unit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Unit"})
        unit.QuestionGroups("Unit").Questions.Add(NewQuestion("Unit Type", "Complete Unit"))
        unit.Dimensions = New DimensionList From {New Dimension With {.BackendName = "Call Width", .CurrentAnswer = New Answer With {.BackendName = "3-0", .DisplayName = "3-0", .StringValue = "3-0"}},
                                                  New Dimension With {.BackendName = "Call Height", .CurrentAnswer = New Answer With {.BackendName = "5-0", .DisplayName = "5-0", .StringValue = "5-0"}}}
        unit.Grilleapp = New clsGrilleApp With {.GAI = 15}
        unit.Grillepattern = DirectCast(ClassFactoryTests.NewFactory().GetObject("grillepattern", gpi.ToString(), "", 0), AGrillePattern)
        ' The brand's grille pattern table gives the pattern its GPI as the data access loads it.
        unit.Grillepattern.GPI = gpi
        Dim glassUnit As New Window With {.SubUnitName = "Glass", .ParentWindow = unit}
        unit.SubUnits.Add(glassUnit)
        Dim pane As New Glass With {.GlassShape = WindowTypes.Rectangle}
        For Each count In counts
            pane.Questions.Add(New Question With {.BackendName = count.Split("="c)(0), .CurrentFloatValue = CSng(count.Split("="c)(1))})
        Next
        pane.Questions.Add(New Question With {.BackendName = "Grille Division Type", .Visible = True, .CurrentAnswer = New Answer With {.BackendName = "Custom", .DisplayName = "Custom"}})
        glassUnit.glass.Add(pane)
        Return glassUnit
    End Function

    <Fact>
    Public Sub ADiamondPatternsPDLPriceIsItsDiamondLitesAtTheDiamondAttributePrice()
        Using database As New LocalDatabase(
                "CREATE TABLE AttrPricingGroup (GroupID int, AttributesFormat int)",
                "CREATE TABLE AttrPricing (GroupID int, PriceCode text, Attr1 text, Attr2 text, Price real, EffectiveDate datetime)",
                "INSERT INTO AttrPricing VALUES (417, 'Yes', '-', '-', 6.5, NULL)",
                "INSERT INTO AttrPricing VALUES (223, 'Yes', '-', '-', 4, NULL)")
            Dim pricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1016", "Pricing_JK_2021", 0), WeltaRia.PKLibrary.Pricing_JK_2021)
            Dim data = database.Open()
            DirectCast(pricing, AVSAObject).DataAccess = data
            Dim found As Boolean

            ' Pattern 25 (Diamond) of 7 lites: PK 235's pricing first counts them into the glass's diamond lites
            ' (asking the pattern's lite counts), as it does before its price book's rules.
            Dim glass = GlassOf(data, 25, "Number of Lites=7", "Number of Rectangle Lites=0")
            Dim unit = DirectCast(glass.ParentWindow, Window)
            Assert.Equal("WeltaRia.GrillePattern.GP25", unit.Grillepattern.GetType().FullName)
            Dim bookPricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "235", "Pricing", 0), NonCS_Pricing)
            Dim library = unit.LibraryObject
            DirectCast(bookPricing, AVSAObject).DataAccess = data
            DirectCast(bookPricing, AVSAObject).LibraryObject = library
            Dim common As New VSACommon With {.LibraryObject = library, .DataAccess = data}
            common.Windows.Add(unit)
            common.WindowSets.Add(unit.ParentWindowset)
            bookPricing.Pricing(common)
            Assert.Equal(0.0F, glass.glass(0).Questions("Number of Diamond Polygon Lites").CurrentFloatValue)
            Assert.Equal(7.0F, glass.glass(0).Questions("Number of Diamond Radius Lites").CurrentFloatValue)

            ' The brand's library prices the diamond lites, and only them, at attribute 417.
            Assert.Equal(45.5F, pricing.CustomValue("ReturnPDLPrice", common, glass, found))
            Assert.True(found)

            ' A colonial (1301) of the same glass prices its rectangle (A) lites instead, and no diamond.
            glass = GlassOf(data, 1301, "Number of A Lites=6", "Number of Diamond Polygon Lites=4")
            Assert.Equal(24.0F, pricing.CustomValue("ReturnPDLPrice", New VSACommon, glass, found))
        End Using
    End Sub

    <Fact>
    Public Sub BookEightsPDLKitRulePricesAPDLKitsGlassThroughTheBrandsLibrary()
        Using database As New LocalDatabase(
                "CREATE TABLE AttrPricingGroup (GroupID int, AttributesFormat int)",
                "CREATE TABLE AttrPricing (GroupID int, PriceCode text, Attr1 text, Attr2 text, Price real, EffectiveDate datetime)",
                "INSERT INTO AttrPricing VALUES (417, 'Yes', '-', '-', 6.5, NULL)")
            Dim data = database.Open()
            ' A PDL kit of a vinyl unit (whose glass no book 8 glass price rule prices) of pattern 25 (Diamond) of 7 lites.
            Dim glass = GlassOf(data, 25, "Number of Lites=7", "Number of Rectangle Lites=0")
            Dim unit = DirectCast(glass.ParentWindow, Window)
            ' The model's glass sub-unit, of its unit's library.
            glass.SubUnitType = SubUnitTypes.Glass
            glass.LibraryObject = unit.LibraryObject
            unit.SeriesName = "Latitude Series"
            unit.QuestionGroups("Unit").Questions.Add(NewQuestion("Component Part Type", "PDL Kit"))
            Dim bookPricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "235", "Pricing", 0), NonCS_Pricing)
            DirectCast(bookPricing, AVSAObject).DataAccess = data
            DirectCast(bookPricing, AVSAObject).LibraryObject = unit.LibraryObject
            Dim common As New VSACommon With {.LibraryObject = unit.LibraryObject, .DataAccess = data}
            common.Windows.Add(unit)
            common.WindowSets.Add(unit.ParentWindowset)

            bookPricing.Pricing(common)

            ' Book 8's PDL kit rule prices the glass's diamond lites, as the pricing counted them, through the
            ' shared functions (PK 200), which ask PK 1016.
            Dim entry = Assert.Single(bookPricing.PricingHistory, Function(h) h.RuleID = 86768)
            Assert.Equal(45.5F, entry.Value)
        End Using
    End Sub

End Class
