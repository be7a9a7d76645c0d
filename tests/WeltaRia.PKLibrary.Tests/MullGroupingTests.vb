Imports WeltaRia
Imports WeltaRia.PKLibrary
Imports Xunit

''' <summary>The model's grouping of mulled units (CalcMullWindowGroups, run by the configurator after each answer), as the PK library reads a unit's wrapping.</summary>
Public Class MullGroupingTests

    <Fact>
    Public Sub AGroupedUnitReadsItsWrappingsAnswersAndARegroupedSetLeavesTheOldWrapping()
        Dim wrapping As New VSAWrapping
        wrapping.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Casing-Jambs-Trim"})
        wrapping.QuestionGroups("Casing-Jambs-Trim").Questions.Add(New Question With {.BackendName = "Display Unit", .Visible = True,
            .CurrentAnswer = New Answer With {.BackendName = "Tabletop Display", .Visible = True}})
        Dim data As New DimensionLineTests.ImperialDataAccess With {.MullWindowGroup = New AMullWindowGroup With {.CommonDLL = New VSACommon, .WrappingDLL = wrapping}}
        Dim group As New WindowGroup With {.DataAccess = data}
        Dim windowset As New Windowset With {.ParentWindowGroup = group}
        Dim unit As New Window
        DirectCast(unit, AWindow).WrapID = 1
        windowset.Windows.Add(unit)
        group.WindowSets.Add(windowset)

        group.CalcMullWindowGroups(False)

        ' The shared functions read the display unit on the unit's wrapping.
        Assert.True(CSSharedFunctions.CC_IsTabletopDisplayFromOption(unit))
        Assert.Same(data.MullWindowGroup.CommonDLL, DirectCast(unit, AWindow).ParentCommon)
        data.MullWindowGroup = New AMullWindowGroup With {.CommonDLL = New VSACommon, .WrappingDLL = New VSAWrapping}
        group.CalcMullWindowGroups(False)
        Assert.Equal({data.MullWindowGroup.WrappingDLL}, windowset.ParentWrapping)
    End Sub

End Class
