' Tests for the PK library's rating filter, covering how rating rules are read from data rows and
' sorted, how one rule requirement is matched against a question's current value, how requirement
' questions are found across a window and its sub-units, and how a question filter picks
' requirements from earlier answers. Each test builds its own rules, questions and windows in
' memory, so no test depends on shared state or on the order the tests run in.
Imports WeltaRia
Imports WeltaRia.PKLibrary
Imports Xunit

''' <summary>The PK library's rating filter: rating rules read from their rows, ordered, and matched to a window's answers.</summary>
Public Class RatingFilterTests

    ''' <summary>
    ''' A minimal concrete sub-unit whose overrides do nothing, so a test can attach a sub-unit to a
    ''' window and give it question groups.
    ''' </summary>
    Private Class SubUnit
        Inherits ASubUnit

        Public Overrides Sub GrilleAppChange()
        End Sub

        Public Overrides Sub GrillePatternChange()
        End Sub
    End Class

    ''' <summary>
    ''' Builds a one-row table holding only a group id of 7 and the two rating values, so the rule
    ''' reads every other column as absent.
    ''' </summary>
    Private Shared Function RuleRow(ByVal positive As Single, ByVal negative As Single) As DataRow
        Dim table As New DataTable
        table.Columns.Add("RatingGroupID")
        table.Columns.Add("PositiveValue")
        table.Columns.Add("NegativeValue")
        Return table.Rows.Add(7, positive, negative)
    End Function

    <Fact>
    Public Sub RulesReadFromTheirRowsSortByNegativeThenPositiveValue()
        Dim rules As New List(Of RatingRule) From {
            New RatingRule(RuleRow(10, 20)), New RatingRule(RuleRow(30, 40)), New RatingRule(RuleRow(50, 20))}

        ' The default order is descending on the negative value, with ties broken by the positive
        ' value: (30,40) comes first, then (50,20) before (10,20).
        rules.Sort(New SortRatingRuleByComparisonType(RatingComparisonType.NegativeFirst))
        Assert.Equal({40.0F, 20, 20}, rules.Select(Function(r) r.NegativeRatingValue))
        Assert.Equal({30.0F, 50, 10}, rules.Select(Function(r) r.PositiveRatingValue))

        ' In ascending order the negatives run 20, 20, 40, and the two rules tied at 20 are
        ' ordered by positive value, 10 before 50.
        rules.Sort(New SortRatingRuleByComparisonType(RatingComparisonType.NegativeFirst, RatingSortOrder.Ascending))
        Assert.Equal({10.0F, 50, 30}, rules.Select(Function(r) r.PositiveRatingValue))
        ' Columns a row lacks read as 0.
        Assert.Equal(0, rules(0).MaxWidth)
    End Sub

    Private Shared Function Requirement(ByVal question As String, ByVal answer As String) As RatingRuleRequirement
        Return New RatingRuleRequirement With {.QuestionGroupName = "Glass", .QuestionName = question, .AnswerName = answer}
    End Function

    <Fact>
    Public Sub ARequirementMatchesItsQuestionByTheQuestionsType()
        Dim rule As New RatingRule
        ' The float question matches by numeric value, so the answer text "0.75" and later "2.1"
        ' both match after the current value changes.
        Dim thickness As New Question With {.BackendName = "Thickness", .QuestionType = QuestionTypes.FLOAT, .CurrentFloatValue = 0.75F}
        Dim coating As New Question With {.BackendName = "Coating", .QuestionType = QuestionTypes.TEXT, .CurrentStringValue = "Low-E"}
        Dim tint As New Question With {.BackendName = "Tint", .QuestionType = QuestionTypes.LIST}

        Assert.True(RatingHelperRoutines.IsRatingRequirementApplied(Nothing, rule, Requirement("Thickness", "0.75"), thickness))
        thickness.CurrentFloatValue = 2.1F
        Assert.True(RatingHelperRoutines.IsRatingRequirementApplied(Nothing, rule, Requirement("Thickness", "2.1"), thickness))
        ' The text answer differs from "Low-E" only in letter case and still fails, so text
        ' answers must match case exactly.
        Assert.False(RatingHelperRoutines.IsRatingRequirementApplied(Nothing, rule, Requirement("Coating", "low-e"), coating))
        ' A list question with no answer chosen never matches; with one, its backend name must.
        Assert.False(RatingHelperRoutines.IsRatingRequirementApplied(Nothing, rule, Requirement("Tint", "Bronze"), tint))
        tint.CurrentAnswer = New Answer With {.BackendName = "Bronze"}
        Assert.True(RatingHelperRoutines.IsRatingRequirementApplied(Nothing, rule, Requirement("Tint", "Bronze"), tint))
    End Sub

    <Fact>
    Public Sub RequirementQuestionsAreFoundInTheWindowAndItsSubUnits()
        Dim window As New Window
        Dim panel As New SubUnit
        ' Both the window and the sub-unit get an identical Glass group holding a Tint question,
        ' which lets the assertion check that a match is found in each.
        For Each unit As AWindow In {window, panel}
            Dim glass As New QuestionGroup With {.BackendName = "Glass"}
            glass.Questions.Add(New Question With {.BackendName = "Tint"})
            unit.QuestionGroups.Add(glass)
        Next
        ' Without this link the panel's question would not be searched.
        window.SubUnits.Add(panel)

        Dim found = RatingHelperRoutines.FindRatingRequirementQuestion(window, Requirement("Tint", "Bronze"))

        ' The window's own question comes back before the sub-unit's.
        Assert.Equal({window.QuestionGroups("Glass").Questions("Tint"), panel.QuestionGroups("Glass").Questions("Tint")}, found.Cast(Of Question))
    End Sub

    <Fact>
    Public Sub AFilterKeepsTheRequirementsOfRulesThatMatchEarlierAnswers()
        Dim lowE As New RatingRule With {.RatingRuleRequirements = New RatingRuleRequirementCollection From {Requirement("Coating", "Low-E"), Requirement("Tint", "Clear")}}
        Dim clear As New RatingRule With {.RatingRuleRequirements = New RatingRuleRequirementCollection From {Requirement("Coating", "None"), Requirement("Tint", "Bronze")}}
        Dim filter As New RatingQuestionFilter With {.QuestionName = "Tint"}
        filter.RelatedRules.AddRange({lowE, clear})
        filter.RelatedRequirements.Add(Requirement("Tint", "Gray"))
        ' The Coating answer Low-E matches the first rule's Coating requirement and not the second
        ' rule's None.
        Dim coating As New Question With {.BackendName = "Coating", .QuestionType = QuestionTypes.SelectionQuestion, .CurrentAnswer = New Answer With {.BackendName = "Low-E"}}

        Dim applicable = filter.FindApplicableRequirements(New Window, New QuestionList From {coating})

        ' The result is the whole matching rule's requirement collection, Tint Clear included,
        ' which replaces the filter's own Gray requirement.
        Assert.Equal(lowE.RatingRuleRequirements, applicable)
        ' When no rule matches, the filter's own requirements stand.
        coating.CurrentAnswer = New Answer With {.BackendName = "Tinted"}
        ' Tinted matches neither rule's Coating requirement.
        Assert.Equal(filter.RelatedRequirements, filter.FindApplicableRequirements(New Window, New QuestionList From {coating}))
    End Sub

End Class
