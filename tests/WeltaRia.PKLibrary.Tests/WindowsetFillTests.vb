Imports WeltaRia
Imports Xunit

''' <summary>A window set's fill (the model's FillWindowsWrap), run by the configurator after each answer, between the dimension logic's hooks (PK library 215).</summary>
Public Class WindowsetFillTests

    <Fact>
    Public Sub FillingAWindowSetFiltersItsDimensionsSizesEachFrameByItsCallSizeAndAnswersItsNominalSize()
        Using database As New LocalDatabase()
            Dim unit = WindowDimensionLogicTests.HungUnit()
            Dim windowset As AWindowset = DirectCast(unit, AWindow).ParentWindowset
            windowset.DisplayName = "Double Hung"
            windowset.Width = 29
            windowset.Height = 58.5
            unit.LibraryObject.DataAccess = database.Open()
            windowset.LibraryObject = unit.LibraryObject
            ' The standard dimension filtering needs the set's measurement type; it hides the facing.
            Dim measuredBy As New Dimension With {.BackendName = "TipToTip Measurement Type", .DisplayName = "Measured By"}
            measuredBy.Answers.Add(New Answer With {.BackendName = "Frame Size", .DisplayName = "Frame Size"})
            measuredBy.CurrentAnswer = measuredBy.Answers(0)
            windowset.Dimensions.Add(measuredBy)
            windowset.Dimensions.Add(New Dimension With {.BackendName = "Facing", .DisplayName = "Facing", .Visible = True})
            ' The unit's frame follows its call width.
            Dim callWidth As Dimension = DirectCast(unit, AWindow).Dimensions("Call Width")
            callWidth.CurrentAnswer = callWidth.Answers("2-6")
            callWidth.Value = callWidth.CurrentAnswer.FloatValue
            DirectCast(unit, AWindow).Dimensions.Add(New Dimension With {.BackendName = "Frame Width", .DisplayName = "Frame Width", .Value = 29})

            windowset.FillWindowsWrap()

            Assert.False(windowset.Dimensions("Facing").Visible)
            Assert.Equal(30.0F, DirectCast(unit, AWindow).Dimensions("Frame Width").Value)
            Assert.Equal("2-6x5-0", unit.QuestionGroups("Unit").Questions("Nominal Size").CurrentAnswer.BackendName)
        End Using
    End Sub

End Class
