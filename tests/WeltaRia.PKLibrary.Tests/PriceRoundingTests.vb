Imports WeltaRia
Imports Xunit

''' <summary>The pricing rules' bare Round(value, tolerance, 2), which reaches the model's AVSAPKLibrary.Round.</summary>
Public Class PriceRoundingTests

    <Fact>
    Public Sub ARuleRoundsUpWithTwoDownWithOneAndToTheNearestWithZero()
        ' As Pricing_JK_2021's rules call it (a wide blind stop's 13.53 to 0.05): 2 is Up, as 253's rounding samples pair them.
        Assert.Equal(13.55, WeltaRia.PKLibrary.Pricing_JK_2021.Round(13.53, 0.05, 2), 6)
        Assert.Equal(13.5, WeltaRia.PKLibrary.Pricing_JK_2021.Round(13.53, 0.05, 1), 6)
        Assert.Equal(13.55, WeltaRia.PKLibrary.Pricing_JK_2021.Round(13.53, 0.05, 0), 6)
    End Sub

End Class
