Imports System.Collections
Imports WeltaRia
Imports Xunit

''' <summary>PK 235's pricing class, loaded through the class factory, pricing a unit in its quote's price book through the generated pricing script.</summary>
Public Class GeneratedPricingTests

    <Fact>
    Public Sub AUnitIsPricedByItsQuotesPriceBookRulesAndTheirModifiersGoToTheCommon()
        Using database As New LocalDatabase(
                "CREATE TABLE AttrPricingGroup (GroupID int, AttributesFormat int)",
                "CREATE TABLE AttrPricing (GroupID int, PriceCode text, Attr1 text, Attr2 text, Price real, EffectiveDate datetime)",
                "INSERT INTO AttrPricing VALUES (43, 'Satin Nickel', 'WOCD', '-', 24.5, NULL)")
            Dim pricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "235", "Pricing", 0), NonCS_Pricing)
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            Dim windowset As New Windowset With {.Name = "Casement", .DisplayName = "Casement"}
            windowset.Windows.Add(unit)
            asUnit.ParentWindowset = windowset
            Dim group As New WindowGroup
            group.WindowSets.Add(windowset)
            DirectCast(windowset, AWindowset).ParentWindowGroup = group
            asUnit.SeriesName = "Classic Series"
            asUnit.SubUnitName = "Unit"
            asUnit.ShortDescription = "Casement"
            asUnit.Width = 30
            asUnit.Height = 48
            asUnit.PropertyBag = New Hashtable
            asUnit.Dimensions = New DimensionList
            asUnit.Grilleapp = New clsGrilleApp
            asUnit.DataAccess = database.Open()
            unit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Hardware-Accessories"})
            unit.QuestionGroups("Hardware-Accessories").Questions.Add(New Question With {.BackendName = "Window Opening Control Device", .QuestionType = QuestionTypes.Standard_Question, .CurrentAnswer = New Answer With {.BackendName = "Satin Nickel"}})
            ' The library's query cache holds the unit's product tree node (see WindowDimensionLogicTests).
            Dim tree As New System.Data.DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Casement", 0)
            Dim library As New VSALibrary With {.DataAccess = asUnit.DataAccess, .PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}},
                                                .Quote = New TormeVex.Quotation.clsQuotation With {.PriceBook = 8}}
            asUnit.LibraryObject = library
            ' As the library hands a class it loads its data access and itself.
            DirectCast(pricing, AVSAObject).DataAccess = asUnit.DataAccess
            DirectCast(pricing, AVSAObject).LibraryObject = library
            Dim common As New VSACommon With {.LibraryObject = library, .DataAccess = asUnit.DataAccess}
            common.Windows.Add(unit)
            common.WindowSets.Add(windowset)

            ' On a machine whose culture writes a decimal comma, as TormeVex's list of a common's modifiers totals them
            ' (the stock unit comparison, the invoice) and the client discounts read them.
            Dim culture = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Try
                pricing.Pricing(common)

                ' Book 8's hardware rule prices the unit's window opening control device from its attribute price.
                Dim entry = Assert.Single(pricing.PricingHistory, Function(h) h.RuleID = 87321)
                Assert.Equal(24.5F, entry.Value)
                Assert.Single(common.PricingModifiers.Cast(Of TormeVex.NameValue.clsNameValueVisible)(), Function(m) m.Name = "Window Opening Control Device")
                Assert.Equal(24.5, New TormeVex.NameValue.clsNameValueVisibleList(common.PricingModifiers).TotalAmount, 3)
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
        End Using
    End Sub

End Class
