Imports WeltaRia
Imports Xunit

''' <summary>A window set's fill (the model's FillWindowsWrap), run by the configurator after each answer, between the dimension logic's hooks (PK library 215).</summary>
Public Class WindowsetFillTests

    <Fact>
    Public Sub FillingAWindowSetAnswersEachUnitsNominalSizeThroughTheBrandsDimensionLogic()
        Using database As New LocalDatabase()
            Dim unit = WindowDimensionLogicTests.HungUnit()
            Dim windowset As AWindowset = DirectCast(unit, AWindow).ParentWindowset
            windowset.DisplayName = "Double Hung"
            windowset.Width = 29
            windowset.Height = 58.5
            unit.LibraryObject.DataAccess = database.Open()
            windowset.LibraryObject = unit.LibraryObject

            windowset.FillWindowsWrap()

            Assert.Equal("2-6 x 5-0", unit.QuestionGroups("Unit").Questions("Nominal Size").CurrentAnswer.BackendName)
        End Using
    End Sub

End Class
