Imports WeltaRia
Imports WeltaRia.PKLibrary
Imports Xunit

''' <summary>The C# drawing logic's tip to tip line, labelled by the type the shared library reads from a measurement's answer.</summary>
Public Class TipToTipLineTests

    <Theory>
    <InlineData("Rough Opening", "RO - 30 1/2")>
    <InlineData("Brickmould", "BM - 30 1/2")>
    Public Sub ATipToTipLineIsLabelledByItsMeasurementsType(ByVal Measurement As String, ByVal Label As String)
        Dim drawing As AVSAPKLibrary = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1020", "NonCS_DrawingLogic", 0), AVSAPKLibrary)
        drawing.DataAccess = New DimensionLineTests.ImperialDataAccess

        ' "Rough Opening" reads as RoughOpening and "Brickmould" as BrickMould, the types the line's label is chosen by.
        Assert.Equal(Label, DirectCast(drawing, NonCS_DrawingLogic).GetTipToTipDimensionLineText(30.5F, SharedLibrary.GetTipToTipType(Measurement), New NonCS_DrawingLogic.DimensionDrawingSettings))
    End Sub

End Class
