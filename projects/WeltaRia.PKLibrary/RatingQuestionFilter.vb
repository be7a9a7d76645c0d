' Groups, under one question backend name, the rating rules, rule requirements, question instances
' and source windows that refer to that question, and derives from them both the filter's sort
' order and the requirements that still apply. QuestionOrder is computed lazily from the first
' question found in a window's question groups, searching subunits recursively, and is marked
' stale by every add. FindApplicableRequirements keeps the requirements of related rules whose
' answers agree with the previously answered questions, falling back to every related requirement.
' RatingQuestionFilterCollection merges filters that share a key and flattens them into a list
' that the comparers below can sort by QuestionOrder; the other comparers order rating rules by
' weight or rating values.
Imports System.Collections.Generic


''' <summary>
''' Holds a sublist of rules based on the user selected rating.
''' </summary>
Public Class RatingQuestionFilter

    ''' <summary>
    ''' Serves as the dictionary Key and as the only BackendName that AddQuestion accepts.
    ''' </summary>
    Private _sQuestionName As String
    Private _alRelatedRules As RatingRuleCollection
    Private _alRelatedRequirements As RatingRuleRequirementCollection
    ''' <summary>
    ''' Cached result of CalculateQuestionOrder; _bCalculatedOrder says whether it is current, and
    ''' each add clears that flag.
    ''' </summary>
    Private _fQuestionOrder As Single
    Private _alquestions As QuestionList
    Private _alSourceWindows As WindowList 'Windows that reference this question
    Private _bCalculatedOrder As Boolean
    ''' <summary>
    ''' Collections are created lazily by their property getters, so no field needs initialising
    ''' here; this form adds no questions and no rules.
    ''' </summary>
    Sub New(ByVal SourceWindow As AWindow, ByVal RuleRequirement As RatingRuleRequirement)
      _sQuestionName = RuleRequirement.QuestionName
      RelatedRequirements.Add(RuleRequirement)
      SourceWindows.Add(SourceWindow)
    End Sub

    ''' <summary>
    ''' The name must be assigned before AddQuestions runs, because AddQuestion rejects any question
    ''' whose BackendName differs from _sQuestionName.
    ''' </summary>
    Sub New(ByVal SourceWindow As AWindow, ByVal alQuestionList As QuestionList, ByVal ParentRatingRule As RatingRule, ByVal RuleRequirement As RatingRuleRequirement)
      _sQuestionName = RuleRequirement.QuestionName
      AddQuestions(alQuestionList)
      RelatedRequirements.Add(RuleRequirement)
      SourceWindows.Add(SourceWindow)
      RelatedRules.Add(ParentRatingRule)
    End Sub

    ''' <summary>
    ''' QuestionName and Key stay Nothing until assigned, and a Dictionary rejects a Nothing key, so
    ''' AddQuestionFilter cannot store such a filter.
    ''' </summary>
    Sub New()
      'Empty Subroutine
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Changing QuestionName after the filter is stored in a RatingQuestionFilterCollection leaves
    ''' it filed under the old dictionary key.
    ''' </summary>
    Public ReadOnly Property Key() As String
      Get
        Return _sQuestionName
      End Get
    End Property

    Public Property QuestionName() As String
      Get
        Return _sQuestionName
      End Get
      Set(ByVal Value As String)
        _sQuestionName = Value
      End Set
    End Property

    Public Property RelatedRules() As RatingRuleCollection
      Get
        ' The getter never returns Nothing: a Nothing assigned through the setter is replaced by
        ' an empty collection on the next read.
        If _alRelatedRules Is Nothing Then _alRelatedRules = New RatingRuleCollection
        Return _alRelatedRules
      End Get
      Set(ByVal Value As RatingRuleCollection)
        _alRelatedRules = Value
      End Set
    End Property

    Public Property RelatedRequirements() As RatingRuleRequirementCollection
      Get
        If _alRelatedRequirements Is Nothing Then _alRelatedRequirements = New RatingRuleRequirementCollection
        Return _alRelatedRequirements
      End Get
      Set(ByVal Value As RatingRuleRequirementCollection)
        _alRelatedRequirements = Value
      End Set
    End Property

    Public Property QuestionOrder() As Single
      Get
        ' The setter does not set _bCalculatedOrder, so a read still runs CalculateQuestionOrder
        ' and replaces an assigned value whenever a source group is found.
        If Not _bCalculatedOrder Then CalculateQuestionOrder()
        Return _fQuestionOrder
      End Get
      Set(ByVal Value As Single)
        _fQuestionOrder = Value
      End Set
    End Property

    Public Property Questions() As QuestionList
      Get
        If Me._alquestions Is Nothing Then
          Me._alquestions = New QuestionList
        End If
        Return Me._alquestions
      End Get
      Set(ByVal Value As QuestionList)
        Me._alquestions = Value
      End Set
    End Property

    Public Property SourceWindows() As WindowList
      Get
        If Me._alSourceWindows Is Nothing Then Me._alSourceWindows = New WindowList
        Return Me._alSourceWindows
      End Get
      Set(ByVal Value As WindowList)
        Me._alSourceWindows = Value
      End Set
    End Property

#End Region


#Region "Functions"
    ''' <summary>
    ''' The requirement is added whether or not AddQuestion accepted the question.
    ''' </summary>
    Private Function AddQuestion(ByVal SourceWindow As AWindow, ByVal oQuestion As Question, ByVal RuleRequirement As RatingRuleRequirement) As Boolean
      AddQuestion(oQuestion)
      RelatedRequirements.Add(RuleRequirement)
      _bCalculatedOrder = False
    End Function

    ''' <summary>
    ''' The cached order is marked stale even when nothing ends up added.
    ''' </summary>
    Private Function AddQuestion(ByVal oQuestion As Question) As Boolean
      _bCalculatedOrder = False
      ' A Nothing question counts as success without being stored.
      If oQuestion Is Nothing Then Return True
      ' A question already in the list (by Contains) or one with a different BackendName is
      ' refused with False.
      If Questions.Contains(oQuestion) Or oQuestion.BackendName <> _sQuestionName Then Return False
      Questions.Add(oQuestion)
      Return True
    End Function

    ''' <summary>
    ''' The requirement is added even when no question in the list was accepted.
    ''' </summary>
    Public Function AddQuestions(ByVal SourceWindow As AWindow, ByVal alQuestionList As QuestionList, ByVal RuleRequirement As RatingRuleRequirement) As Boolean
      AddQuestions(alQuestionList)
      RelatedRequirements.Add(RuleRequirement)
      _bCalculatedOrder = False
    End Function

    ''' <summary>
    ''' Returns True for any non-Nothing list, even if every question was refused; the per-question
    ''' results are ignored.
    ''' </summary>
    Public Function AddQuestions(ByVal alQuestionList As QuestionList) As Boolean
      _bCalculatedOrder = False
      If alQuestionList IsNot Nothing Then
        For Each oquestion As Question In alQuestionList
          AddQuestion(oquestion)
        Next
        Return True
      End If
      Return False
    End Function

    ''' <summary>
    ''' Questions are tried in list order, and the first one that belongs to a group in any source
    ''' window fixes the order; for example QuestionOrder 3 in a group with GroupOrder 2 gives 3 + 2
    ''' * 100 = 203.
    ''' </summary>
    Private Sub CalculateQuestionOrder()
      Dim SourceGroup As QuestionGroup = Nothing

      For Each Question As Question In Questions
        For Each oWindow As AWindow In SourceWindows
          SourceGroup = FindSourceQuestionGroup(oWindow, Question)
          ' The first window, in SourceWindows order, that yields a group wins; later windows are
          ' not checked for this question.
          If SourceGroup IsNot Nothing Then Exit For
        Next
        ' If no question is found in any window, the flag stays False, _fQuestionOrder keeps its
        ' previous value (0 if never set) and the search runs again on every read.
        If SourceGroup IsNot Nothing Then
          _fQuestionOrder = Question.QuestionOrder + SourceGroup.GroupOrder * 100
          _bCalculatedOrder = True
          Exit Sub
        End If
      Next
    End Sub
    ''' <summary>
    ''' Depth-first search: the window's own question groups are checked before any subunit, and
    ''' subunits are searched recursively in order, so the shallowest match in the first branch is
    ''' returned.
    ''' </summary>
    Private Function FindSourceQuestionGroup(ByVal SourceWindow As AWindow, ByVal oQuestion As Question) As QuestionGroup
      Dim oQuestionGroup As QuestionGroup, oFindGroup As QuestionGroup
      ' Guards the recursion as well as the first call, so a Nothing window or question yields
      ' Nothing instead of an exception.
      If SourceWindow Is Nothing OrElse oQuestion Is Nothing Then Return Nothing
      For Each oQuestionGroup In SourceWindow.QuestionGroups
        If oQuestionGroup.Questions.Contains(oQuestion) = True Then Return oQuestionGroup
      Next
      'Not found, try subwindows.
      For Each oSubWindow As AWindow In SourceWindow.SubUnits
        oFindGroup = FindSourceQuestionGroup(oSubWindow, oQuestion)
        If oFindGroup IsNot Nothing Then Return oFindGroup

      Next
      Return Nothing
    End Function
    ''' <summary>
    ''' Returns the requirements of the related rules that match the previously answered questions.
    ''' </summary>
    Public Overloads Function FindApplicableRequirements(ByVal SourceWindow As AWindow, ByVal PreviousQuestions As QuestionList) As RatingRuleRequirementCollection
      ' Tracks whether the rule being examined still agrees with every previously answered
      ' question; it is reset to True for each rule.
      Dim new_requirement As Boolean = True
      Dim alApplicableRequirements As RatingRuleRequirementCollection = New RatingRuleRequirementCollection()

      ' PreviousQuestions contains the questions which have been answered previous to the 
      ' question in the filter. Also, for the first question in the Rule, it contains all
      ' combinations that are on the resulting table.

      If Not PreviousQuestions Is Nothing AndAlso PreviousQuestions.Count > 0 Then
        'Loop through all rules in this filter.
        For Each rr As RatingRule In RelatedRules
          'Now, a rule only is found applicable if all the questions have a match in the rule.
          new_requirement = True

          For Each q As Question In PreviousQuestions
            ' A previous question that no requirement of the rule names leaves the rule
            ' applicable, so only questions the rule mentions can exclude it.
            For Each r As RatingRuleRequirement In rr.RatingRuleRequirements
              ' Requirements on this filter's own question are skipped, so only answers to other
              ' questions decide whether the rule applies.
              If q.BackendName = r.QuestionName AndAlso r.QuestionName <> QuestionName Then

                ' Only these four question types are compared; requirements on any other type
                ' never exclude a rule.
                Select Case q.QuestionType
                  Case QuestionTypes.SelectionQuestion, QuestionTypes.ImageQuestion
                    ' By Name if SelectionQuestion
                    If r.AnswerName <> q.CurrentAnswerBackendName Then
                      new_requirement = False
                      ' This leaves only the requirement loop; the check on new_requirement after
                      ' that loop then leaves the question loop.
                      Exit For  'continue for next rule
                    End If
                  Case QuestionTypes.NumberQuestion, QuestionTypes.PickListQuestion
                    Dim valueQ As Double = q.CurrentFloatValue
                    ' CType converts the answer string to a number, which throws
                    ' InvalidCastException when AnswerName is not numeric.
                    Dim valueR As Double = CType(r.AnswerName, Double)

                    ' Exact equality of the two Doubles is required; there is no tolerance.
                    If valueQ <> valueR Then
                      new_requirement = False
                      Exit For  'continue for next rule
                    End If
                End Select
              End If
            Next

            If Not new_requirement Then Exit For

          Next

          If new_requirement Then
            ' AddRequirements drops requirements already collected, so rules that share
            ' requirements do not produce duplicates.
            alApplicableRequirements.AddRequirements(rr.RatingRuleRequirements)
          End If

        Next
      End If

      ' Reached when PreviousQuestions is Nothing or empty or no rule matched; the filter's own
      ' RelatedRequirements collection is returned, not a copy, so changes by the caller change
      ' the filter.
      If alApplicableRequirements.Count = 0 Then
        alApplicableRequirements = Me.RelatedRequirements
      End If

      Return alApplicableRequirements

    End Function
    ''' <summary>
    ''' Returns at most one answer: empty when the requirement names another question or when
    ''' indexing Answers by AnswerName yields Nothing.
    ''' </summary>
    Public Overloads Function FindRequirementanswers(ByVal SourceWindow As AWindow, ByVal RequiredQuestion As Question, ByVal Requirement As RatingRuleRequirement) As AnswerList
      Dim alAnswers As New AnswerList
      If Requirement.QuestionName = RequiredQuestion.BackendName Then
        If RequiredQuestion.Answers(Requirement.AnswerName) Is Nothing = False Then alAnswers.Add(RequiredQuestion.Answers(Requirement.AnswerName))
      End If
      Return alAnswers
    End Function

#End Region

End Class
''' <summary>
''' List of RatingQuestionFilters used in Filtering Rating Rules.
''' </summary>
Public Class RatingQuestionFilterList
  Inherits List(Of RatingQuestionFilter)

End Class
''' <summary>
''' Collection of RatingQuestionFilter used for Building of Filter Lists.
''' </summary>
Public Class RatingQuestionFilterCollection
  Inherits Dictionary(Of String, RatingQuestionFilter)

  ''' <summary>
  ''' When the key exists, the stored filter absorbs the incoming one: rules and requirements are
  ''' appended with AddRange, duplicates included, while questions go through AddQuestions and so
  ''' are deduplicated and name-checked; the incoming object itself is not stored, and True is
  ''' returned in both branches.
  ''' </summary>
  Public Function AddQuestionFilter(ByVal QuestionFilter As RatingQuestionFilter)
    If ContainsKey(QuestionFilter.Key) Then
      Item(QuestionFilter.Key).RelatedRules.AddRange(QuestionFilter.RelatedRules)
      Item(QuestionFilter.Key).AddQuestions(QuestionFilter.Questions)
      Item(QuestionFilter.Key).RelatedRequirements.AddRange(QuestionFilter.RelatedRequirements)
      Return True
    Else
      Add(QuestionFilter.Key, QuestionFilter)
      Return True
    End If
  End Function

  ''' <summary>
  ''' The list follows the dictionary's enumeration order and is not sorted;
  ''' SortQuestionFilterByOrder can order it afterwards.
  ''' </summary>
  Public Function BuildQuestionFilterList() As RatingQuestionFilterList
    Dim RatingQuestionFilterList As New RatingQuestionFilterList
    For Each QuestionFilter As RatingQuestionFilter In Me.Values
      RatingQuestionFilterList.Add(QuestionFilter)
    Next
    Return RatingQuestionFilterList
  End Function
End Class
''' <summary>
''' Collection of RatingRules.
''' </summary>
Public Class RatingRuleCollection
  Inherits List(Of RatingRule)

End Class

''' <summary>
''' Collection of RatingRuleRequirements
''' </summary>
Public Class RatingRuleRequirementCollection
  Inherits List(Of RatingRuleRequirement)

  ''' <summary>
  ''' A requirement is skipped when an existing one matches on group name, question name, answer
  ''' name and group ID; because each accepted item joins Me before the next is checked, duplicates
  ''' inside RequirementList collapse too.
  ''' </summary>
  Public Sub AddRequirements(ByVal RequirementList As RatingRuleRequirementCollection)
    For Each Requirement As RatingRuleRequirement In RequirementList
      Dim AddRequirement As Boolean = True
      For Each Requirement2 As RatingRuleRequirement In Me
        If Requirement.QuestionGroupName = Requirement2.QuestionGroupName AndAlso Requirement.QuestionName = Requirement2.QuestionName AndAlso Requirement.AnswerName = Requirement2.AnswerName AndAlso Requirement.RatingRequirementGroupID = Requirement2.RatingRequirementGroupID Then
          AddRequirement = False
          Exit For
        End If
      Next
      If AddRequirement Then Add(Requirement)
    Next
  End Sub

End Class
''' <summary>
''' Collection of RatingTypes.
''' </summary>
Public Class RatingTypeCollection
  Inherits List(Of RatingType)
End Class
''' <summary>
''' Base Filter Object System sorts by QuestionOrder.
''' </summary>
Public Class SortQuestionFilterByOrder
    Implements IComparer(Of RatingQuestionFilter)
    Private _RatingSortOrder As RatingSortOrder

    Public Sub New(ByVal SortOrder As RatingSortOrder)
    _RatingSortOrder = SortOrder
  End Sub

  ''' <summary>
  ''' Reading QuestionOrder may run CalculateQuestionOrder lazily on either filter; a sort order
  ''' other than Ascending or Descending reaches the end of the function, which returns Integer's
  ''' default 0 and treats every pair as equal.
  ''' </summary>
  Function Compare(ByVal x As RatingQuestionFilter, ByVal y As RatingQuestionFilter) As Integer Implements IComparer(Of RatingQuestionFilter).Compare
    If x.QuestionOrder = y.QuestionOrder Then Return 0
    Select Case _RatingSortOrder
      Case RatingSortOrder.Ascending
      If x.QuestionOrder < y.QuestionOrder Then Return -1 Else Return 1
      Case RatingSortOrder.Descending
      If x.QuestionOrder < y.QuestionOrder Then Return 1 Else Return -1
    End Select
  End Function
End Class
''' <summary>
''' Sorts by RequirementWeight.
''' </summary>
Public Class SortRatingRuleByWeight
    Implements IComparer(Of RatingRule)
    Private _RatingSortOrder As RatingSortOrder

    Public Sub New(ByVal SortOrder As RatingSortOrder)
    _RatingSortOrder = SortOrder
  End Sub

  ''' <summary>
  ''' Equal weights give 0; a sort order other than Ascending or Descending falls through to the
  ''' default return of 0.
  ''' </summary>
  Public Function Compare(ByVal x As RatingRule, ByVal y As RatingRule) As Integer Implements IComparer(Of RatingRule).Compare
    If x.RequirementWeight = y.RequirementWeight Then Return 0
    Select Case _RatingSortOrder
      Case RatingSortOrder.Ascending
        If x.RequirementWeight < y.RequirementWeight Then Return -1 Else Return 1
      Case RatingSortOrder.Descending
        If x.RequirementWeight < y.RequirementWeight Then Return 1 Else Return -1
    End Select
  End Function
End Class

''' <summary>
''' Sorts by ComparisonOrderType.
''' </summary>
Public Class SortRatingRuleByComparisonType
    Implements IComparer(Of RatingRule)
    ''' <summary>
    ''' The one-argument constructor leaves this at the enum's zero value; Compare below treats any
    ''' value other than Ascending as descending.
    ''' </summary>
    Private _RatingSortOrder As RatingSortOrder
    Private _ecomparisonOrder As RatingComparisonType
    Public Sub New(ByVal ComparisonOrder As RatingComparisonType)
        _ecomparisonOrder = ComparisonOrder
    End Sub
    Public Sub New(ByVal ComparisonOrder As RatingComparisonType, ByVal SortOrder As RatingSortOrder)
        _ecomparisonOrder = ComparisonOrder
        _RatingSortOrder = SortOrder
    End Sub

    ''' <summary>
    ''' Each comparison type compares one rating value first and breaks ties with the next, for
    ''' example NegativeFirst and Ascending with x (negative 2, positive 5) and y (negative 2,
    ''' positive 3): the negatives tie, 5 &gt; 3, so 1 is returned and x sorts after y; an unlisted
    ''' comparison type returns 0.
    ''' </summary>
    Public Function Compare(ByVal x As RatingRule, ByVal y As RatingRule) As Integer Implements IComparer(Of RatingRule).Compare
        Select Case _ecomparisonOrder
            Case RatingComparisonType.NegativeFirst
                If x.NegativeRatingValue = y.NegativeRatingValue Then
                    If x.PositiveRatingValue = y.PositiveRatingValue Then Return 0
                    Select Case _RatingSortOrder
                        Case RatingSortOrder.Ascending
                            If x.PositiveRatingValue < y.PositiveRatingValue Then Return -1 Else Return 1
                        Case Else
                            If x.PositiveRatingValue < y.PositiveRatingValue Then Return 1 Else Return -1
                    End Select
                ElseIf x.NegativeRatingValue > y.NegativeRatingValue Then
                    Select Case _RatingSortOrder
                        Case RatingSortOrder.Ascending : Return 1
                        Case Else : Return -1
                    End Select
                ElseIf x.NegativeRatingValue < y.NegativeRatingValue Then
                    Select Case _RatingSortOrder
                        Case RatingSortOrder.Ascending : Return -1
                        Case Else : Return 1
                    End Select
                End If
            Case RatingComparisonType.PositiveFirst
                If x.PositiveRatingValue = y.PositiveRatingValue Then
                    If x.NegativeRatingValue = y.NegativeRatingValue Then Return 0
                    Select Case _RatingSortOrder
                        Case RatingSortOrder.Ascending
                            If x.NegativeRatingValue < y.NegativeRatingValue Then Return -1 Else Return 1
                        Case Else
                            If x.NegativeRatingValue < y.NegativeRatingValue Then Return 1 Else Return -1
                    End Select
                ElseIf x.PositiveRatingValue > y.PositiveRatingValue Then
                    Select Case _RatingSortOrder
                        Case RatingSortOrder.Ascending : Return 1
                        Case Else : Return -1
                    End Select
                ElseIf x.PositiveRatingValue < y.PositiveRatingValue Then
                    Select Case _RatingSortOrder
                        Case RatingSortOrder.Ascending : Return -1
                        Case Else : Return 1
                    End Select
                End If
            ' Overall value first, then negative, then positive, each ascending or descending as
            ' the sort order says.
            Case RatingComparisonType.OverallRatingValue
                If x.OverallRatingValue = y.OverallRatingValue Then
                    If x.NegativeRatingValue = y.NegativeRatingValue Then
                        If x.PositiveRatingValue = y.PositiveRatingValue Then Return 0
                        Select Case _RatingSortOrder
                            Case RatingSortOrder.Ascending
                                If x.PositiveRatingValue < y.PositiveRatingValue Then Return -1 Else Return 1
                            Case Else
                                If x.PositiveRatingValue < y.PositiveRatingValue Then Return 1 Else Return -1
                        End Select
                    ElseIf x.NegativeRatingValue > y.NegativeRatingValue Then
                        Select Case _RatingSortOrder
                            Case RatingSortOrder.Ascending : Return 1
                            Case Else : Return -1
                        End Select
                    ElseIf x.NegativeRatingValue < y.NegativeRatingValue Then
                        Select Case _RatingSortOrder
                            Case RatingSortOrder.Ascending : Return -1
                            Case Else : Return 1
                        End Select
                    End If
                ElseIf x.OverallRatingValue > y.OverallRatingValue Then
                    Select Case _RatingSortOrder
                        Case RatingSortOrder.Ascending : Return 1
                        Case Else : Return -1
                    End Select
                ElseIf x.OverallRatingValue < y.OverallRatingValue Then
                    Select Case _RatingSortOrder
                        Case RatingSortOrder.Ascending : Return -1
                        Case Else : Return 1
                    End Select
                End If
            ' Like the previous case, but positive is compared before negative once the overall
            ' values tie.
            Case RatingComparisonType.OverallRatingValue_PositiveFirst
                If x.OverallRatingValue = y.OverallRatingValue Then
                    If x.PositiveRatingValue = y.PositiveRatingValue Then
                        If x.NegativeRatingValue = y.NegativeRatingValue Then Return 0
                        Select Case _RatingSortOrder
                            Case RatingSortOrder.Ascending
                                If x.NegativeRatingValue < y.NegativeRatingValue Then Return -1 Else Return 1
                            Case Else
                                If x.NegativeRatingValue < y.NegativeRatingValue Then Return 1 Else Return -1
                        End Select
                    ElseIf x.PositiveRatingValue > y.PositiveRatingValue Then
                        Select Case _RatingSortOrder
                            Case RatingSortOrder.Ascending : Return 1
                            Case Else : Return -1
                        End Select
                    ElseIf x.PositiveRatingValue < y.PositiveRatingValue Then
                        Select Case _RatingSortOrder
                            Case RatingSortOrder.Ascending : Return -1
                            Case Else : Return 1
                        End Select
                    End If
                ElseIf x.OverallRatingValue > y.OverallRatingValue Then
                    Select Case _RatingSortOrder
                        Case RatingSortOrder.Ascending : Return 1
                        Case Else : Return -1
                    End Select
                ElseIf x.OverallRatingValue < y.OverallRatingValue Then
                    Select Case _RatingSortOrder
                        Case RatingSortOrder.Ascending : Return -1
                        Case Else : Return 1
                    End Select
                End If
        End Select


    End Function
End Class
