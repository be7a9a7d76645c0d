' Loads pricing classes of the PK library from the class factory by library ID and class name and
' reads single custom values from them, each for a unit built in memory and, where a price is
' looked up, a LocalDatabase seeded with AttrPricing rows. Answer adds an answered question to a
' named group, creating the group on first use. PricingDatabase puts the two pricing tables ahead
' of a test's own INSERT rows. Most calls pass the value's name, a VSACommon, the unit and a found
' flag by reference to CustomValue; the expected numbers are worked from the inserted prices and
' the unit's sizes.
Imports WeltaRia
Imports Xunit

''' <summary>A pricing class of the PK library, loaded through the class factory, pricing from the brand's local database.</summary>
Public Class PricingTests

    Private Shared Sub Answer(ByVal window As AWindow, ByVal groupName As String, ByVal questionName As String, ByVal answerName As String)
        ' A group name not yet on the window gives Nothing, which is the cue to create the group.
        Dim oGroup = window.QuestionGroups.Item(groupName)
        If oGroup Is Nothing Then
            oGroup = New QuestionGroup With {.BackendName = groupName}
            window.QuestionGroups.Add(oGroup)
        End If
        ' A new question is added on each call, so answering the same question twice adds a second
        ' question; tests change an answer by replacing CurrentAnswer on the existing question.
        oGroup.Questions.Add(New Question With {.BackendName = questionName, .QuestionType = QuestionTypes.Standard_Question, .CurrentAnswer = New Answer With {.BackendName = answerName}})
    End Sub

    ''' <summary>The brand's local database with its attribute pricing tables, holding these rows.</summary>
    Friend Shared Function PricingDatabase(ByVal ParamArray rows As String()) As LocalDatabase
        ' The CREATE statements come first, so the tables exist before the INSERT rows run;
        ' ToArray turns the joined sequence back into the array the constructor's ParamArray
        ' takes.
        Return New LocalDatabase({"CREATE TABLE AttrPricingGroup (GroupID int, AttributesFormat int)",
                                  "CREATE TABLE AttrPricing (GroupID int, PriceCode text, Attr1 text, Attr2 text, Price real, EffectiveDate datetime)"}.Concat(rows).ToArray())
    End Function

    <Fact>
    Public Sub TheLiftSlideEdgePullIsPricedFromTheAttributePricingTableOfItsPocketSide()
        ' One row in group 0: price code "Hardware - Lift-Slide Edge Pull 2017", Attr1 "Yes",
        ' Attr2 empty, price 145.5, no effective date.
        Using database = PricingDatabase(
                "INSERT INTO AttrPricing VALUES (0, 'Hardware - Lift-Slide Edge Pull 2017', 'Yes', '', 145.5, NULL)")
            Dim pricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1016", "Pricing_JK_2021", 0), WeltaRia.PKLibrary.Pricing_JK_2021)
            DirectCast(pricing, AVSAObject).DataAccess = database.Open()
            Dim unit As New Window
            Answer(unit, "Unit", "Pocket", "Pocket on Left - ISV")
            Answer(unit, "Hardware-Accessories", "Edge Pull", "Yes")

            ' found is passed by reference and set by CustomValue; the test reads it after the
            ' call.
            Dim found As Boolean
            ' The expected value is the row's 145.5 as a Single.
            Assert.Equal(145.5F, pricing.CustomValue("ReturnLSEdgePullPriceBase", New VSACommon, unit, found))
            Assert.True(found)

            ' Without a pocket the edge pull isn't applied and nothing is priced.
            unit.QuestionGroups.Item("Unit").Questions.Item("Pocket").CurrentAnswer = New Answer With {.BackendName = "No Pocket"}
            Assert.Equal(0F, pricing.CustomValue("ReturnLSEdgePullPriceBase", New VSACommon, unit, found))
        End Using
    End Sub

    <Fact>
    Public Sub APrimaryEdgePullOnARightPocketsPrimaryPanelIsChargedByTheBasePriceAlone()
        ' The same single edge pull row as in the previous test.
        Using database = PricingDatabase(
                "INSERT INTO AttrPricing VALUES (0, 'Hardware - Lift-Slide Edge Pull 2017', 'Yes', '', 145.5, NULL)")
            Dim pricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1016", "Pricing_JK_2021", 0), WeltaRia.PKLibrary.Pricing_JK_2021)
            DirectCast(pricing, AVSAObject).DataAccess = database.Open()
            Dim unit As New Window
            ' A complete unit with a right pocket, the right panel as primary, the primary edge
            ' pull answered Yes and the secondary No.
            Answer(unit, "Unit", "Unit Type", "Complete Unit")
            Answer(unit, "Unit", "Pocket", "Pocket on Right - ISV")
            Answer(unit, "Unit", "Primary Panel", "Right Panel - ISV")
            Answer(unit, "Hardware-Accessories", "Edge Pull - Primary Panel", "Yes")
            Answer(unit, "Hardware-Accessories", "Edge Pull - Secondary Panel", "No")

            ' As on a left pocket, the base price covers the one pull and no single pull is added on top.
            Dim found As Boolean
            ' Base yields the row's 145.5 and One yields 0, so the single pull is counted only
            ' once.
            Assert.Equal(145.5F, pricing.CustomValue("ReturnLSEdgePullPriceBase", New VSACommon, unit, found))
            Assert.Equal(0F, pricing.CustomValue("ReturnLSEdgePullPriceOne", New VSACommon, unit, found))
        End Using
    End Sub

    <Fact>
    Public Sub AMantelOnADoorOutsideAWindowsetIsSizedAsOnePanelWithoutFailing()
        ' Group 410, price code "3-0", price 85.
        Using database = PricingDatabase(
                "INSERT INTO AttrPricing VALUES (410, '3-0', '-', '-', 85, NULL)")
            Dim pricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1016", "Pricing_JK_2021", 0), WeltaRia.PKLibrary.Pricing_JK_2021)
            DirectCast(pricing, AVSAObject).DataAccess = database.Open()
            ' The unit is given no windowset, the case the test name says must not fail.
            Dim unit As New Window
            DirectCast(unit, AWindow).Width = 36
            Answer(unit, "Unit", "Operation", "Inswing")
            Answer(unit, "Hardware-Accessories", "Mantel", "Mantel on Interior and Exterior")

            ' A 36 wide single panel takes the 3-0 mantel, twice for both sides.
            Dim found As Boolean
            ' 170 is twice the row's 85.
            Assert.Equal(170.0F, pricing.CustomValue("ReturnMantelPrice", New VSACommon, unit, found))
        End Using
    End Sub

    <Fact>
    Public Sub ASaddleFinishWithNoGlassSizeIsNotPriced()
        ' No database is opened here, so the expected 0 comes without any price lookup.
        Dim pricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1016", "Pricing_JK_2021", 0), WeltaRia.PKLibrary.Pricing_JK_2021)
        Dim unit As New Window
        Answer(unit, "Species-Finish-Color", "Saddle Material", "Plastic")
        Answer(unit, "Species-Finish-Color", "Exterior Sash Finish", "Stained")

        ' Without a width by height there is no sash length to price the saddle on.
        Dim found As Boolean
        Assert.Equal(0F, pricing.CustomValue("ReturnSaddleFinishPrice", New VSACommon, unit, found))
        ' found is expected True alongside the 0.
        Assert.True(found)
    End Sub

    <Fact>
    Public Sub ExtraVentScreensArePricedOnlyOnAMultiWidesFirstUnitSoALoneCasementHasNone()
        ' Held as Object, so CustomValue is reached by reflection below with found as the array's
        ' fourth element.
        Dim pricing As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1015", "TaldaNix_2021", 0)
        Dim unit As New Window
        Dim asUnit As AWindow = unit
        Dim windowset As New Windowset With {.Name = "Casement", .DisplayName = "Casement"}
        windowset.Windows.Add(unit)
        asUnit.ParentWindowset = windowset
        asUnit.SeriesName = "Classic Series"
        asUnit.SubUnitName = "Unit"
        asUnit.ShortDescription = "Casement"
        asUnit.Width = 29
        asUnit.Height = 58.5
        ' The property bag and dimension list are set to empty instances rather than left Nothing.
        asUnit.PropertyBag = New System.Collections.Hashtable
        asUnit.Dimensions = New DimensionList
        Dim tree As New System.Data.DataTable
        tree.Columns.Add("NAME")
        tree.Columns.Add("PARENT", GetType(Integer))
        tree.Rows.Add("Casement", 0)
        ' The library's query cache holds the unit's product tree node (see WindowDimensionLogicTests).
        asUnit.LibraryObject = New VSALibrary With {.PropertyBag = New System.Collections.Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}

        ' Run by name, as the library runs its pricing's custom values.
        Dim args() As Object = {"ReturnExtraVentScreenAdd", New VSACommon, unit, False}

        ' Invoke copies the by-reference found back into args(3), which starts False.
        Assert.Equal(0F, pricing.GetType().GetMethod("CustomValue").Invoke(pricing, args))
        Assert.True(args(3))
    End Sub

    <Fact>
    Public Sub ANiteLatchIsPricedFromItsSliderKindsAttributePrice()
        ' Group 427 has two price codes: "SS" at 38.25 and "Non-SS" at 52.
        Using database = PricingDatabase(
                "INSERT INTO AttrPricing VALUES (427, 'SS', '-', '-', 38.25, NULL)",
                "INSERT INTO AttrPricing VALUES (427, 'Non-SS', '-', '-', 52, NULL)")
            Dim pricing As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1017", "Pricing_MM_2021", 0)
            DirectCast(pricing, AVSAObject).DataAccess = database.Open()
            Dim unit As New Window
            ' With the windowset named "Single Slider" the assertion expects the "SS" price.
            Dim windowset As New Windowset With {.Name = "Single Slider"}
            windowset.Windows.Add(unit)
            DirectCast(unit, AWindow).ParentWindowset = windowset
            Answer(unit, "Hardware-Accessories", "Nite Latch/Fall Protection", "Yes")

            Dim found As Boolean
            Assert.Equal(38.25F, pricing.CustomValue("ReturnNiteLatchPrice", New VSACommon, unit, found))
            Assert.True(found)

            ' Any other unit takes the price of the other kind.
            windowset.Name = "Double Hung"
            ' Only the windowset's name changes; the price is read again on this call.
            Assert.Equal(52.0F, pricing.CustomValue("ReturnNiteLatchPrice", New VSACommon, unit, found))
        End Using
    End Sub

    <Fact>
    Public Sub AMullsPriceIsAskedOfEachCustomerPricingLibraryThroughTheSharedFunctions()
        Using database As New LocalDatabase()
            ' The library starts with an empty PropertyBag and shares its data access with the
            ' common.
            Dim library As New VSALibrary With {.DataAccess = database.Open(), .PropertyBag = New System.Collections.Hashtable}
            Dim common As New VSACommon With {.LibraryObject = library, .DataAccess = library.DataAccess}

            ' As Pricing's CustomValue hands a mull's pricing point on; no 2021 library claims this name.
            Assert.Equal(0.0F, CSng(library.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomMullValue", "NoSuchMullPricing", common, New Mull)))
        End Using
    End Sub

    <Fact>
    Public Sub ACustomGlassTypesVinylAddOnIsItsQuotedCostOverTheFixedDivisorsRoundedUpToAWholeAmount()
        ' No database is opened; the expected value is worked from the quoted cost alone.
        Dim pricing As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1017", "Pricing_MM_2021", 0)
        Dim unit As New Window With {.Grilleapp = New clsGrilleApp}
        DirectCast(unit, AWindow).SeriesName = "Latitude Series"
        Answer(unit, "Unit", "Unit Type", "Complete Unit")
        ' The glass is a sub-unit linked both ways, and the price is asked of the glass, not the
        ' unit.
        Dim glass As New Window
        DirectCast(unit, AWindow).SubUnits.Add(glass)
        DirectCast(glass, AWindow).ParentWindow = unit
        Answer(glass, "Glass", "Glass Type", "Custom")
        ' The quoted cost is the string "91" in CurrentStringValue rather than an answer.
        glass.QuestionGroups("Glass").Questions.Add(New Question With {.BackendName = "Custom Glass Type Quoted Cost", .CurrentStringValue = "91"})

        ' 91 / 0.5 / 0.45 is 404.44: the rule's Round(..., 1, 2) rounds up (2 is Up, as Pricing_RH_2021's rounding samples pair them), to 405.
        Dim found As Boolean
        Assert.Equal(405.0F, pricing.CustomValue("ReturnCustomGlassTypeAddonPrice", New VSACommon, glass, found))
    End Sub

    <Fact>
    Public Sub AnImpactGlassWithATintedLaminateTakesTheTintFactor()
        ' Group 230, code "HK", at 20 a square foot, and group 578, code "Tint", at 1.5.
        Using database = PricingDatabase(
                "INSERT INTO AttrPricing VALUES (230, 'HK', '-', '-', 20, NULL)",
                "INSERT INTO AttrPricing VALUES (578, 'Tint', '-', '-', 1.5, NULL)")
            ' This pricing object gets no DataAccess of its own; the database reaches it through
            ' each call's VSACommon.
            Dim pricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1018", "Pricing_RH_2021", 0), WeltaRia.PKLibrary.Pricing_RH_2021)
            Dim unit As New Window
            Answer(unit, "Unit", "Unit Type", "Complete Unit")
            Answer(unit, "Glass", "Glass", "Dual Pane")
            Dim glass As New Window
            DirectCast(unit, AWindow).SubUnits.Add(glass)
            DirectCast(glass, AWindow).ParentWindow = unit
            ' 24 by 36 is 864 square inches, 6 square feet.
            DirectCast(glass, AWindow).Width = 24
            DirectCast(glass, AWindow).Height = 36
            Answer(glass, "Glass", "Glass Type", "Laminated")
            Answer(glass, "Glass", "Laminate Color / Glass Tint", "Gray")

            ' 6 sq ft at 20 is 120, times the tint's 1.5.
            Dim found As Boolean
            ' A new data access is opened for each call.
            Assert.Equal(180.0F, pricing.CustomValue("ReturnImpactGlassPrice", New VSACommon With {.DataAccess = database.Open()}, glass, found))

            ' 25 x 36 is 6.25 sq ft, priced as such and not as a whole 6: 125, times 1.5.
            DirectCast(glass, AWindow).Width = 25
            ' 900 square inches over 144 gives the 6.25.
            Assert.Equal(187.5F, pricing.CustomValue("ReturnImpactGlassPrice", New VSACommon With {.DataAccess = database.Open()}, glass, found))
        End Using
    End Sub

    <Fact>
    Public Sub AForgentPanesGlassBasePriceTakesItsFlatHighAltitudeCharge()
        ' Group 1679, code "High Altitude", Attr2 "Rect", price 35.
        Using database = PricingDatabase(
                "INSERT INTO AttrPricing VALUES (1679, 'High Altitude', '-', 'Rect', 35, NULL)")
            Dim pricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1017", "Pricing_MM_2021", 0), WeltaRia.PKLibrary.Pricing_MM_2021)
            Dim data = database.Open()
            ' The unit is a Rectangle with an empty dimension list and the test's data access.
            Dim unit As New Window With {.DataAccess = data, .Shape = WindowTypes.Rectangle, .Dimensions = New DimensionList}
            DirectCast(unit, AWindow).SeriesName = "Forgent Series"
            Answer(unit, "Unit", "Unit Type", "Complete Unit")
            Answer(unit, "Glass", "High Altitude", "Yes")
            ' The glass shares the unit's data access and has no size of its own.
            Dim glass As New Window With {.DataAccess = data, .ParentWindow = unit}
            DirectCast(unit, AWindow).SubUnits.Add(glass)

            ' High altitude is a flat 35 a pane, whatever its area.
            Dim found As Boolean
            Assert.Equal(35.0F, pricing.CustomValue("ReturnForgentGlassBasePrice", New VSACommon, glass, found))
            Assert.True(found)
        End Using
    End Sub

    <Fact>
    Public Sub AUnitWithoutAGrillePatternCountsNoLitesOfAnyKind()
        Dim pricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1018", "Pricing_RH_2021", 0), WeltaRia.PKLibrary.Pricing_RH_2021)
        Dim unit As New Window
        Dim glass As New Window With {.ParentWindow = unit}
        ' Eight counters passed by reference to GetNumberOfEachLite, each starting at 0.
        Dim a, b, c, d, e, f, diamond, diamondRadius As Integer
        pricing.GetNumberOfEachLite(glass, a, b, c, d, e, f, diamond, diamondRadius)
        ' Arrays are compared element by element, so every count must stay 0.
        Assert.Equal({0, 0, 0, 0, 0, 0, 0, 0}, {a, b, c, d, e, f, diamond, diamondRadius})
    End Sub

    <Fact>
    Public Sub ACenterPictureUnitOutsideAWindowsetIsPricedForCoatingWithoutFailing()
        Dim pricing As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1017", "Pricing_MM_2021", 0)
        Dim unit As New Window
        ' The configuration is set from its numeric value 1.
        DirectCast(unit, AWindow).ProductConfiguration = CType(1, ProductConfigurations)
        Answer(unit, "Unit", "Center Picture", "Yes")

        Dim found As Boolean
        ' No windowset and no database; the expected result is 0 with found True.
        Assert.Equal(0F, pricing.CustomValue("ReturnScreenCoatingPrice", New VSACommon, unit, found))
        Assert.True(found)
    End Sub

    <Fact>
    Public Sub AnOversizedGardenAireWithOneGlassPricesItsCenterPanelOnThatGlass()
        ' Group 124, code "HK" for "Classic Series", at 10 a square foot, and group 0 for the
        ' oversized three-wide base charge at 50.
        Using database = PricingDatabase(
                "INSERT INTO AttrPricing VALUES (124, 'HK', 'Classic Series', '-', 10, NULL)",
                "INSERT INTO AttrPricing VALUES (0, 'GA Oversized Base Charge-3 wide 2017', '0', '', 50, NULL)")
            Dim pricing As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1015", "TaldaNix_2021", 0)
            DirectCast(pricing, AVSAObject).DataAccess = database.Open()
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            Dim windowset As New Windowset With {.Name = "Garden Aire"}
            windowset.Windows.Add(unit)
            asUnit.ParentWindowset = windowset
            asUnit.SeriesName = "Classic Series"
            asUnit.Dimensions = New DimensionList
            ' The unit shares the pricing object's data access.
            asUnit.DataAccess = DirectCast(pricing, AVSAObject).DataAccess
            Answer(unit, "Unit", "Unit Type", "Complete Unit")
            Answer(unit, "Unit", "Nominal Size", "Oversized")
            Dim glass As New Window
            DirectCast(glass, AWindow).SubUnitName = "Glass"
            DirectCast(glass, AWindow).Width = 30
            DirectCast(glass, AWindow).Height = 80
            ' The single glass sub-unit is linked both ways.
            asUnit.SubUnits.Add(glass)
            DirectCast(glass, AWindow).ParentWindow = unit

            ' Each panel is 38.25 x 91.1875 in, 24.22 sq ft: at 10 a sq ft, 242.2 rounded up to 243. The
            ' center panel, with no second glass of its own, is priced on the same glass as the outer two.
            Dim found As Boolean
            ' CSng converts the late-bound Object result; the comparison holds to 2 decimal
            ' places.
            Assert.Equal(50 + 3 * 243.0F, CSng(pricing.CustomValue("ReturnGardenAire3WideBasePrice", New VSACommon, unit, found)), 2)
        End Using
    End Sub

    <Fact>
    Public Sub ACasementsScreenSizeChargeByFormulaIsItsWidthSubtotalWithTheScreenAmount()
        ' Group 629 for "Classic Series" "Casement": WidthCharge1 and WidthCharge2 are 0,
        ' WidthCharge3 is 2, WidthAdjustment1 is 10 and Screen is 15.
        Using database = PricingDatabase(
                "INSERT INTO AttrPricing VALUES (629, 'Classic Series', 'Casement', 'WidthCharge1', 0, NULL)",
                "INSERT INTO AttrPricing VALUES (629, 'Classic Series', 'Casement', 'WidthCharge2', 0, NULL)",
                "INSERT INTO AttrPricing VALUES (629, 'Classic Series', 'Casement', 'WidthCharge3', 2, NULL)",
                "INSERT INTO AttrPricing VALUES (629, 'Classic Series', 'Casement', 'WidthAdjustment1', 10, NULL)",
                "INSERT INTO AttrPricing VALUES (629, 'Classic Series', 'Casement', 'Screen', 15, NULL)")
            Dim pricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1015", "TaldaNix_2021", 0), WeltaRia.PKLibrary.TaldaNix_2021)
            ' The unit carries its own data access, property bag and a library with an empty bag;
            ' the pricing object here has no data access set.
            Dim unit As New Window With {.DataAccess = database.Open(), .PropertyBag = New System.Collections.Hashtable,
                .LibraryObject = New VSALibrary With {.PropertyBag = New System.Collections.Hashtable}}
            ' "Call Width" and "Call Height" dimensions are present with no values set.
            unit.Dimensions = New DimensionList From {New Dimension With {.BackendName = "Call Width"}, New Dimension With {.BackendName = "Call Height"}}
            Dim windowset As New Windowset With {.Name = "Casement"}
            windowset.Windows.Add(unit)
            DirectCast(unit, AWindow).ParentWindowset = windowset
            DirectCast(unit, AWindow).SeriesName = "Classic Series"
            DirectCast(unit, AWindow).Width = 24
            DirectCast(unit, AWindow).Height = 36

            ' (24 + 36) at 2 is 120, plus the width adjustment 10 and the screen amount 15.
            Assert.Equal(145.0F, pricing.CustomValue("ReturnNonStandardScreenSizeChargeByFormula", New VSACommon, unit), 3)
        End Using
    End Sub

    <Fact>
    Public Sub AStandAloneWoodWrapScreenIsPricedAtItsWrapPrice()
        ' Group 1784 with an empty price code, Attr1 "Alder Wrap Screen", price 42.
        Using database = PricingDatabase(
                "INSERT INTO AttrPricing VALUES (1784, '', 'Alder Wrap Screen', '', 42, NULL)")
            Dim pricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1015", "TaldaNix_2021", 0), WeltaRia.PKLibrary.TaldaNix_2021)
            DirectCast(pricing, AVSAObject).DataAccess = database.Open()
            Dim unit As New Window
            ' The answer's backend name equals the row's Attr1.
            Answer(unit, "Component Parts", "Component Product", "Alder Wrap Screen")

            ' The expected value is the row's 42, compared to 3 decimal places.
            Assert.Equal(42.0F, pricing.CustomValue("ReturnStandAloneScreenPrice", New VSACommon, unit), 3)
        End Using
    End Sub

End Class
