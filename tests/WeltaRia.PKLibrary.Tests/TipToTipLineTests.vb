Imports WeltaRia
Imports WeltaRia.PKLibrary
Imports Xunit

''' <summary>The C# drawing logic's tip to tip line (236), labelled by the type the shared library reads from a measurement's answer.</summary>
Public Class TipToTipLineTests

    <Fact>
    Public Sub ARoughOpeningTipToTipLineIsLabelledRO()
        Dim drawing As AVSAPKLibrary = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1020", "NonCS_DrawingLogic", 0), AVSAPKLibrary)
        drawing.DataAccess = New DimensionLineTests.ImperialDataAccess

        ' "Rough Opening" reads as RoughOpening, the type the line's label is chosen by.
        Assert.Equal("RO - 30 1/2", DirectCast(drawing, NonCS_DrawingLogic).GetTipToTipDimensionLineText(30.5F, SharedLibrary.GetTipToTipType("Rough Opening"), New NonCS_DrawingLogic.DimensionDrawingSettings))
    End Sub

    <Fact>
    Public Sub ABrickmouldTipToTipLineIsLabelledBM()
        Dim drawing As AVSAPKLibrary = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1020", "NonCS_DrawingLogic", 0), AVSAPKLibrary)
        drawing.DataAccess = New DimensionLineTests.ImperialDataAccess

        ' "Brickmould" reads as BrickMould.
        Assert.Equal("BM - 30 1/2", DirectCast(drawing, NonCS_DrawingLogic).GetTipToTipDimensionLineText(30.5F, SharedLibrary.GetTipToTipType("Brickmould"), New NonCS_DrawingLogic.DimensionDrawingSettings))
    End Sub

End Class
