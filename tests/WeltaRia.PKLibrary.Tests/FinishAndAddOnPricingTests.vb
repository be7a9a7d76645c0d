' Loads pricing classes from ClassFactoryTests.NewFactory by library, ID and class name, then
' calls one member on each. One test calls the public CustomValue against a unit on a seeded
' PricingDatabase. The other calls a non-public add-on method through reflection, on a hand-built
' unit, windowset and wrapping. The answers each member reads are placed on the unit, its
' windowset or its wrapping before the call.
Imports System.Reflection
Imports WeltaRia
Imports Xunit

''' <summary>The 2021 pricing classes' finish and add-on prices, loaded through the class factory as the library loads them.</summary>
Public Class FinishAndAddOnPricingTests

    <Fact>
    Public Sub AMultiSlideDoorsPanelFinishedInteriorKeepsItsPocketAdder()
        Using database As LocalDatabase = PricingTests.PricingDatabase(
                "INSERT INTO AttrPricing VALUES (9, 'Double Coat Clear', '96', 'Int', 150, NULL)",
                "INSERT INTO AttrPricing VALUES (473, 'Double Coat Clear', '-', '-', 0, NULL)",
                "INSERT INTO AttrPricing VALUES (608, 'Double Coat Clear', '-', '-', 3.25, NULL)")
            Dim unit As AWindow = BillOfMaterialsClassTests.NewUnit(database, "Multi Slide Door", "Classic Series",
                                             "Panel Style", "Half Lite", "Pocket", "Pocket on Left", "Total Number of Tracks", "2")
            unit.BaseProductType = ProductTypes.MultiSlidingDoor
            unit.Grilleapp = New clsGrilleApp
            unit.Height = 96
            ' Both call sizes are answered Custom.
            For Each callSize In {"Call Width", "Call Height"}
                unit.Dimensions.Add(New Dimension With {.BackendName = callSize, .CurrentAnswer = New Answer With {.BackendName = "Custom", .StringValue = "Custom"}})
            Next
            unit.ParentWindowset.PropertyBag = New System.Collections.Hashtable
            ' Two panels wide doubles the seeded interior rate of 150 into the 300 of the expected
            ' total.
            unit.ParentWindowset.LayoutQuestions.Add(New Question With {.BackendName = "Number of Panels Wide", .Visible = True, .CurrentFloatValue = 2})
            unit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Species-Finish-Color"})
            unit.QuestionGroups("Species-Finish-Color").Questions.Add(BillOfMaterialsClassTests.Answered("Interior Finish", "Double Coat Clear"))
            ' Book 7 prices the interior finish by the older rule.
            DirectCast(unit.LibraryObject, VSALibrary).Quote = New TormeVex.Quotation.clsQuotation With {.PriceBook = 7}
            Dim pricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1017", "Pricing_MM_2021", 0), WeltaRia.PKLibrary.Pricing_MM_2021)

            ' No frame charge, two panels at 150, and a pocket of one rate unit over 8 ft: 3.25 x 8 = 26.
            Dim found As Boolean
            ' The found flag is passed for CustomValue to set, and the result is compared to 2
            ' decimal places.
            Assert.Equal(326.0F, pricing.CustomValue("ReturnInteriorFinishPrice", unit.ParentCommon, unit, found), 2)
        End Using
    End Sub

    <Fact>
    Public Sub ACustomInteriorAccessoryAddOnIsPricedFromItsOwnAnswerAndNotTheSillNosings()
        Dim unit As New Window
        Dim asUnit As AWindow = unit
        Dim group As New WindowGroup
        Dim windowset As New Windowset With {.Name = "Casement", .ParentWindowGroup = group}
        group.WindowSets.Add(windowset)
        windowset.Windows.Add(unit)
        asUnit.ParentWindowset = windowset
        Dim wrapping As New VSAWrapping
        wrapping.Windows.Add(unit)
        asUnit.ParentWrapping = wrapping
        wrapping.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Casing-Jambs-Trim"})
        ' Both add-ons sit in the same group with different values, 40 and 125, so the result
        ' shows which answer was read.
        wrapping.QuestionGroups("Casing-Jambs-Trim").Questions.Add(New Question With {.BackendName = "Custom Sill Nosing Add-on", .CurrentStringValue = "40"})
        wrapping.QuestionGroups("Casing-Jambs-Trim").Questions.Add(New Question With {.BackendName = "Custom Interior Casing/Accessories Add-on", .CurrentStringValue = "125"})
        Dim pricing As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1018", "Pricing_RH_2021", 0)

        ' The method is non-public, so it is found by reflection with Instance binding and invoked
        ' with a fresh VSACommon and the unit. Invoke returns an Object, which CSng converts.
        Dim price = pricing.GetType().GetMethod("CustomInteriorAccessoryAddon", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pricing, New Object() {New VSACommon, unit})

        Assert.Equal(125.0F, CSng(price))
    End Sub

End Class
