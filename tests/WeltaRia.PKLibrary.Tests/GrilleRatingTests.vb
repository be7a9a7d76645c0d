' Exercises the window question filtering class that the class factory loads as PK library 210,
' calling its members late-bound through Object variables, so member names are matched only at run
' time. Two tests give SetCalculatedRatingValues a rating rule built from a one-row table, then
' read back the unit's calculated rating questions, which the Answered helper creates and returns
' so they can be inspected. The third test calls StackingBeforeCopyQuestions with a lower
' windowset holding an inswing door and checks how the stacked units are sized and placed over it.
Imports System.Collections
Imports WeltaRia
Imports Xunit

''' <summary>PK 210's window question filtering (the grille rating script), loaded through the class factory, rating a unit.</summary>
Public Class GrilleRatingTests

    ''' <summary>
    ''' Adds a question answered by answerName to the named group. It creates and attaches the group
    ''' only when the lookup yields Nothing, so repeated calls for "Performance" collect in one
    ''' group. The question is returned so a test can later read the values the filtering writes
    ''' into it.
    ''' </summary>
    Private Shared Function Answered(ByVal unit As AWindow, ByVal groupName As String, ByVal questionName As String, ByVal answerName As String) As Question
        Dim oGroup = unit.QuestionGroups.Item(groupName)
        If oGroup Is Nothing Then
            oGroup = New QuestionGroup With {.BackendName = groupName}
            unit.QuestionGroups.Add(oGroup)
        End If
        Dim oQuestion As New Question With {.BackendName = questionName, .QuestionType = QuestionTypes.Standard_Question, .CurrentAnswer = New Answer With {.BackendName = answerName}}
        oGroup.Questions.Add(oQuestion)
        Return oQuestion
    End Function

    <Fact>
    Public Sub AUnitTakesItsRatingRulesValuesUnlessItsGrillesAreTrueDividedLites()
        Using database As New LocalDatabase()
            ' Because this is an Object, each call reaches the loaded class by member name at run
            ' time, so a renamed member fails only when the test runs.
            Dim filtering As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "210", "WindowQuestionFiltering", 0)
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            Dim windowset As New Windowset With {.Name = "Casement", .DisplayName = "Casement"}
            windowset.Windows.Add(unit)
            asUnit.ParentWindowset = windowset
            asUnit.SeriesName = "Classic Series"
            asUnit.SubUnitName = "Unit"
            asUnit.ShortDescription = "Casement"
            asUnit.PropertyBag = New Hashtable
            asUnit.Dimensions = New DimensionList
            asUnit.Grilleapp = New clsGrilleApp With {.GAI = GrillAppIndex.GrilleInBetweenAirSpace}
            ' The library's query cache holds the unit's product tree node (see WindowDimensionLogicTests).
            Dim tree As New System.Data.DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Casement", 0)
            asUnit.LibraryObject = New VSALibrary With {.DataAccess = database.Open(), .PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            ' As the library hands a class it loads itself.
            filtering.LibraryObject = asUnit.LibraryObject
            Answered(unit, "Unit", "Unit Type", "Complete Unit")
            Answered(unit, "Performance", "Performance", "DP Rated")
            ' The calculated questions start with empty answers, so any value read afterwards must
            ' have been written by the filtering.
            Dim overall = Answered(unit, "Performance", "Current Calculated PG Rating", "")
            Dim positive = Answered(unit, "Performance", "Current Calculated Positive DP Rating", "")
            Dim negative = Answered(unit, "Performance", "Current Calculated Negative DP Rating", "")
            ' Columns added without a type hold strings, so the rule's values are stored as the
            ' text "35", "40" and "35"; the asserts show they come back converted to Single.
            Dim rows As New System.Data.DataTable
            rows.Columns.Add("OverallRating")
            rows.Columns.Add("PositiveValue")
            rows.Columns.Add("NegativeValue")
            ' Rows.Add returns the new DataRow, which the rule wraps as its single row.
            Dim rule As New RatingRule(rows.Rows.Add(35, 40, 35))

            filtering.SetCalculatedRatingValues(unit, rule, True)

            Assert.Equal(35.0F, overall.CurrentFloatValue)
            Assert.Equal(40.0F, positive.CurrentFloatValue)
            Assert.Equal(35.0F, negative.CurrentFloatValue)
            ' PK 230's description shows the unit's DP values.
            Assert.Equal("40", asUnit.PerformanceRatingValues("DP+").DisplayTextValue)

            ' True divided lites are not rated by the rule.
            asUnit.Grilleapp.GAI = GrillAppIndex.True_Divided_Lites
            ' The unit and the rule are unchanged and only the grille application differs, so the
            ' zeros come from the true divided lites case alone; the negative value is not checked
            ' here.
            filtering.SetCalculatedRatingValues(unit, rule, True)
            Assert.Equal(0.0F, overall.CurrentFloatValue)
            Assert.Equal(0.0F, positive.CurrentFloatValue)
        End Using
    End Sub

    <Fact>
    Public Sub AJobSpecificationRatingNotYetEnteredLeavesTheRulesValues()
        Using database As New LocalDatabase()
            Dim filtering As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "210", "WindowQuestionFiltering", 0)
            Dim unit As Window = BillOfMaterialsClassTests.NewUnit(database, "Casement", "Classic Series", "Unit Type", "Complete Unit")
            Dim asUnit As AWindow = unit
            asUnit.Grilleapp = New clsGrilleApp With {.GAI = GrillAppIndex.GrilleInBetweenAirSpace}
            filtering.LibraryObject = asUnit.LibraryObject
            Answered(unit, "Performance", "Performance", "DP Rated")
            ' Choosing to specify by overall while leaving the overall rating blank must not
            ' replace the rule's 35.
            Answered(unit, "Performance", "Job Specification PG Rating Entry", "Specify by Overall")
            Answered(unit, "Performance", "Job Specification Overall PG Rating", "")
            Dim overall = Answered(unit, "Performance", "Current Calculated PG Rating", "")
            Dim rows As New System.Data.DataTable
            rows.Columns.Add("OverallRating")
            rows.Columns.Add("PositiveValue")
            rows.Columns.Add("NegativeValue")

            filtering.SetCalculatedRatingValues(unit, New RatingRule(rows.Rows.Add(35, 40, 35)), True)

            Assert.Equal(35.0F, overall.CurrentFloatValue)
        End Using
    End Sub

    <Fact>
    Public Sub UnitsStackedOverAnInswingDoorShareItsWidthAndStandCentredOverIt()
        Dim filtering As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "210", "WindowQuestionFiltering", 0)
        Dim door As AWindow = New Window
        door.ProductType = ProductTypes.AluminumInswingingDoors
        door.SeriesName = "Heritage Series"
        Answered(door, "Unit", "Operation", "Inswing")
        ' The door's windowset is 72 wide. Two stacked units of 35.875 total 71.75, which leaves
        ' 0.25, or 0.125 on each side; that centres the pair and gives the StartX asserted below.
        Dim lower As AWindowset = New Windowset With {.Width = 72}
        lower.Windows.Add(door)
        Dim stacked As AWindowset = New Windowset
        For i As Integer = 0 To 1
            Dim unit As AWindow = New Window
            unit.Dimensions = New DimensionList From {New Dimension With {.BackendName = "Call Width"}}
            stacked.Windows.Add(unit)
        Next

        filtering.StackingBeforeCopyQuestions(New StackingBeforeCopyQuestionsParameters With {.LowerWindowset = lower, .NewWindowSet = stacked})

        ' Two units of 35 7/8, the pair 1/8 in from the door's edge.
        Assert.Equal(35.875F, stacked.Windows(1).Width)
        Assert.Equal(0.125F, stacked.StartX)
    End Sub

End Class
