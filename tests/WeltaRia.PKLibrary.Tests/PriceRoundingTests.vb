Imports WeltaRia
Imports Xunit

''' <summary>The pricing rules' bare Round(value, tolerance, 2), which reaches the model's AVSAPKLibrary.Round.</summary>
Public Class PriceRoundingTests

    <Fact>
    Public Sub ARuleRoundsUpWithTwoDownWithOneAndToTheNearestWithZero()
        ' As Pricing_JK_2021's rules call it (a wide blind stop's 13.53 to 0.05): 2 is Up, as Pricing_RH_2021's rounding samples pair them.
        Assert.Equal(13.55, WeltaRia.PKLibrary.Pricing_JK_2021.Round(13.53, 0.05, 2), 6)
        Assert.Equal(13.5, WeltaRia.PKLibrary.Pricing_JK_2021.Round(13.53, 0.05, 1), 6)
        Assert.Equal(13.55, WeltaRia.PKLibrary.Pricing_JK_2021.Round(13.53, 0.05, 0), 6)
    End Sub

    <Fact>
    Public Sub ARuleRoundingByTheNamedDirectionUpRoundsUp()
        ' As TaldaNix_2021's panel insert price calls it (Round(price, 0.05, RoundDirection.Up)): the bare Round takes the name's number.
        Assert.Equal(13.55, WeltaRia.PKLibrary.TaldaNix_2021.Round(13.53, 0.05, TormeVex.GeneralMath.RoundDirection.Up), 6)
        Assert.Equal(13.5, WeltaRia.PKLibrary.TaldaNix_2021.Round(13.53, 0.05, TormeVex.GeneralMath.RoundDirection.Down), 6)
    End Sub

    <Fact>
    Public Sub ABillsRoundingAwayFromZeroRoundsAPositiveLengthUp()
        ' As BillOfMaterials' rounded cut lengths call it: an angled end's 30.3 rounds to 31 (then adds 2); a radius end's 30.1 to 30.25.
        Assert.Equal(31.0, WeltaRia.PKLibrary.BillOfMaterials.Round(30.3, 1, RoundingDirections.Away_From_Zero), 6)
        Assert.Equal(30.25, WeltaRia.PKLibrary.BillOfMaterials.Round(30.1, 0.25, RoundingDirections.Away_From_Zero), 6)
    End Sub

    <Fact>
    Public Sub RoundingHalfUpRoundsToTheNearestWithHalvesUp()
        ' As TaldaNix_2021's oversized prices call it: MathHelpers.Round(price, 1, roundHalfUp).
        Assert.Equal(12.0, SharedLibrary.MathHelpers.Round(12.2, 1, TormeVex.GeneralMath.RoundDirection.roundHalfUp), 6)
        Assert.Equal(13.0, SharedLibrary.MathHelpers.Round(12.5, 1, TormeVex.GeneralMath.RoundDirection.roundHalfUp), 6)
    End Sub

    <Fact>
    Public Sub AWideBlindStopIsItsThreeSidedBoxLengthFromTheSharedFunctionsTimesTheRateRoundedUp()
        Using database As New LocalDatabase(
                "CREATE TABLE AttrPricingGroup (GroupID int, AttributesFormat int)",
                "CREATE TABLE AttrPricing (GroupID int, PriceCode text, Attr1 text, Attr2 text, Price real, EffectiveDate datetime)",
                "INSERT INTO AttrPricing VALUES (435, 'Yes', '-', '-', 1.1, NULL)")
            Dim pricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1016", "Pricing_JK_2021", 0), WeltaRia.PKLibrary.Pricing_JK_2021)
            DirectCast(pricing, AVSAObject).DataAccess = database.Open()
            Dim unit As New Window With {.ParentWrapping = New VSAWrapping}
            Dim windowset As New Windowset
            windowset.Windows.Add(unit)
            DirectCast(unit, AWindow).ParentWindowset = windowset
            DirectCast(unit, AWindow).Width = 37
            DirectCast(unit, AWindow).Height = 60
            Dim trim As New QuestionGroup With {.BackendName = "Casing-Jambs-Trim"}
            trim.Questions.Add(New Question With {.BackendName = "Wide Blind Stop", .QuestionType = QuestionTypes.Standard_Question, .CurrentAnswer = New Answer With {.BackendName = "Yes"}})
            unit.ParentWrapping.QuestionGroups.Add(trim)

            ' (37 + 60 * 2) / 12 is 13.08 ft at 1.10, 14.39, rounded up to 0.05: 14.40.
            Assert.Equal(14.4F, pricing.CustomValue("ReturnWideBlindStopPrice", New VSACommon, unit), 4)

            ' (24 + 60 * 2) / 12 is 12 ft at 1.10, 13.20 (a single a hair above): already on the 0.05, it stays.
            DirectCast(unit, AWindow).Width = 24
            Assert.Equal(13.2F, pricing.CustomValue("ReturnWideBlindStopPrice", New VSACommon, unit), 4)
        End Using
    End Sub

    <Fact>
    Public Sub AnEnergyPerformanceAddOverFifteenSquareFeetFromTheSharedFunctionsTakesTheBRate()
        Using database As New LocalDatabase(
                "CREATE TABLE AttrPricingGroup (GroupID int, AttributesFormat int)",
                "CREATE TABLE AttrPricing (GroupID int, PriceCode text, Attr1 text, Attr2 text, Price real, EffectiveDate datetime)",
                "INSERT INTO AttrPricing VALUES (456, 'A', '-', '-', 10, NULL)",
                "INSERT INTO AttrPricing VALUES (456, 'B', '-', '-', 20, NULL)")
            Dim pricing = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1015", "TaldaNix_2021", 0), WeltaRia.PKLibrary.TaldaNix_2021)
            Dim unit As New Window With {.ParentWrapping = New VSAWrapping}
            DirectCast(unit, AVSAObject).DataAccess = database.Open()
            Dim windowset As New Windowset
            windowset.Windows.Add(unit)
            DirectCast(unit, AWindow).ParentWindowset = windowset
            DirectCast(unit, AWindow).Width = 48
            DirectCast(unit, AWindow).Height = 60

            ' 48 x 60 is 20 sq ft, over 15: the B rate.
            Assert.Equal(20.0F, pricing.CustomValue("ReturnEnergyPerformanceAdd", New VSACommon, unit))
        End Using
    End Sub

End Class
