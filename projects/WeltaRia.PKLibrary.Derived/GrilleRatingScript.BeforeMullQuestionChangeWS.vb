' Customizes mull and rating-question behaviour for the grille rating script. When a mull's option
' changes to "Steel Stiffener" and its window group holds a qualifying unit, the mull's current
' answer is preset to the steel answer. After filtering rules run, the rating-requirement
' questions are narrowed to answers that still fit at least one rating rule group, judged question
' by question in window order from the answers already chosen. The question-to-group map that
' drives this is built from looked-up rating rules and cached in the property bag, so lookup
' settings and window identity decide when it is rebuilt. The remaining overrides just defer to
' the base class.
Imports System.Collections.Generic
Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia.PKLibrary.SharedLibrary.Hardware
Imports TormeVex
Imports ZALDETIA.DataAccess

Partial Public Class GrilleRatingScript
    Inherits GeneratedScript_TransformLogic


#Region " Transform: BeforeMullQuestionChangeWS "
    ''' <summary>
    ''' Defers entirely to the base class; the same holds for the mull type, mull width and
    ''' attribute overrides below.
    ''' </summary>
    Public Overrides Sub BeforeMullQuestionChangeWS(ByVal windowset As WeltaRia.AWindowset, ByVal mull As WeltaRia.Mull, ByVal NewQuestion As WeltaRia.ExtensibleMullQuestion, ByVal OldQuestion As WeltaRia.ExtensibleMullQuestion)
        MyBase.BeforeMullQuestionChangeWS(windowset, mull, NewQuestion, OldQuestion)
    End Sub
#End Region

#Region " Transform: BeforeChangeMullOption "
    Public Overrides Sub BeforeChangeMullOption(ByVal OldMull As WeltaRia.Mull, ByVal NewMull As WeltaRia.Mull, ByVal SourceWindowGroup As WeltaRia.AWindowGroup, ByVal SourceWindowSet As WeltaRia.AWindowset)
        MyBase.BeforeChangeMullOption(OldMull, NewMull, SourceWindowGroup, SourceWindowSet)
        ' The custom-answer flag is reset on every option change, before any of the checks below
        ' decide whether a steel answer gets preselected.
        NewMull.MullCustomAnswer = WeltaRia.MullCustomAnswer.No
        If (Not OldMull Is Nothing) Then
            If (Not OldMull.SelectedMullOption Is Nothing) Then
                ' The preset applies only on a transition into "Steel Stiffener": a mull that
                ' already had that option keeps whatever answer it has.
                If (OldMull.SelectedMullOption.DisplayName <> "Steel Stiffener") Then
                    If (Not NewMull Is Nothing) Then
                        If (Not NewMull.SelectedMullOption Is Nothing) Then
                            If (NewMull.SelectedMullOption.DisplayName = "Steel Stiffener") Then
                                ' Becomes True if any window in the whole source group qualifies.
                                ' The loops keep running after a match, so the last window checked
                                ' does not undo an earlier True.
                                Dim bIsPWCombination As Boolean = False

                                For Each w As Windowset In SourceWindowGroup.WindowSets
                                    For Each win As Window In w.Windows
                                        ' VB evaluates And before Or, so this reads Not (IsVinyl
                                        ' Or (series is "VistaLuxe Collection" And not a
                                        ' complementary product)). For example, a non-vinyl window
                                        ' in another series passes, while a VistaLuxe window that
                                        ' is not complementary is excluded.
                                        If ((CC_IsVinyl(win) Or win.SeriesName = "VistaLuxe Collection" And CC_IsComplementaryProducts(win) = False) = False) Then
                                            ' A window that passed the material check qualifies
                                            ' only if it is one of these hung, slider, exterior
                                            ' door, sliding door or transom product kinds.
                                            If (CC_IsDoubleHung(win) Or _
                                                CC_IsSingleHung(win) Or _
                                                CC_IsDoubleSingleHungStudio(win) Or _
                                                CC_IsDoubleSingleHungTransom(win) Or _
                                                CC_IsDoubleSlider(win) Or _
                                                CC_IsTripleSlider(win) Or _
                                                CC_IsExteriorDoor(win) Or _
                                                CC_IsSwingingDoorTransom(win) Or _
                                                CC_IsSlidingDoor(win) Or _
                                                CC_IsSlidingDoorTransom(win)) Then
                                                bIsPWCombination = True
                                            End If
                                        End If
                                    Next
                                Next

                                If (bIsPWCombination) Then
                                    ' The first answer with this display name that is visible and
                                    ' belongs to the mull's current type becomes the current
                                    ' answer. If none matches, the current answer is left
                                    ' unchanged.
                                    For Each filter As MullAnswer In NewMull.Answers
                                        If (filter.DisplayName = "1/4"" Steel - 4-1/2"" Depth") Then
                                            If (filter.Visible And filter.mullType = NewMull.MullType) Then
                                                NewMull.CurrentAnswer = filter
                                                Exit For
                                            End If
                                        End If
                                    Next filter
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub
#End Region

#Region " Transform: BeforeChangeMullType "
    Public Overrides Sub BeforeChangeMullType(ByVal OldMull As WeltaRia.Mull, ByVal NewMull As WeltaRia.Mull, ByVal SourceWindowGroup As WeltaRia.AWindowGroup, ByVal SourceWindowSet As WeltaRia.AWindowset)
        MyBase.BeforeChangeMullType(OldMull, NewMull, SourceWindowGroup, SourceWindowSet)
    End Sub
#End Region

#Region " Transform: BeforeChangeMullWidth "
    Public Overrides Sub BeforeChangeMullWidth(ByVal OldMull As WeltaRia.Mull, ByVal NewMull As WeltaRia.Mull, ByVal SourceWindowGroup As WeltaRia.AWindowGroup, ByVal SourceWindowSet As WeltaRia.AWindowset)
        MyBase.BeforeChangeMullWidth(OldMull, NewMull, SourceWindowGroup, SourceWindowSet)
    End Sub
#End Region

#Region " GetMullQuestionAdditionalAttributes "
    Public Overrides Function GetMullQuestionAdditionalAttributes(ByVal SourceMull As WeltaRia.Mull, ByVal SourceQuestion As WeltaRia.ExtensibleMullQuestion) As WeltaRia.AdditionalAttribute()
        Return MyBase.GetMullQuestionAdditionalAttributes(SourceMull, SourceQuestion)
    End Function
#End Region

#Region " GetMullQuestionAttributeValue "
    Public Overrides Function GetMullQuestionAttributeValue(ByVal CurrentValue As String, ByVal SourceMull As WeltaRia.Mull, ByVal SourceQuestion As WeltaRia.ExtensibleMullQuestion) As String
        Return MyBase.GetMullQuestionAttributeValue(CurrentValue, SourceMull, SourceQuestion)
    End Function
#End Region

#Region " GetMullValueAdditionalAttributes "
    Public Overrides Function GetMullValueAdditionalAttributes(ByVal SourceMull As WeltaRia.Mull) As WeltaRia.AdditionalAttribute()
        Return MyBase.GetMullValueAdditionalAttributes(SourceMull)
    End Function
#End Region

#Region " GetMullValueAttributeValue "
    Public Overrides Function GetMullValueAttributeValue(ByVal CurrentValue As String, ByVal SourceMull As WeltaRia.Mull) As String
        Return MyBase.GetMullValueAttributeValue(CurrentValue, SourceMull)
    End Function
#End Region

#Region " GetMullOptionAnswers "
    ' Builds the answers of a Mull Option based on the Option/Answer mapping.
    ' For Each answer of mull.Answers:
    '   If MullType matches the answer's mull type and the option's list contains Answer.ID then it is valid.
    Private Function GetMullOptionAnswers(ByVal oMullOption As MullOption, ByVal oMull As WeltaRia.Mull) As WeltaRia.AnswerList
        ' Assigning to the function name makes it the return value, so the list is returned empty
        ' when no answer matches.
        GetMullOptionAnswers = New AnswerList

        ' An answer is kept only when it belongs to the mull's current type and its ID appears in
        ' the option's MullValueIDs. An answer of another mull type is skipped even if the option
        ' lists its ID.
        For Each oMullValue As MullAnswer In oMull.Answers
            'is this answer mapped to this option
            If oMull.MullType = oMullValue.mullType AndAlso oMullOption.MullValueIDs.Contains(oMullValue.ID) Then GetMullOptionAnswers.Add(oMullValue)
        Next
    End Function
#End Region

#Region " FilterRatingQuestions "
    Public Overrides Sub FilterRatingQuestions(ByVal SourceWindow As WeltaRia.AWindow)
    End Sub

    ''' <summary>
    ''' Every answer is hidden first, then only the answers named by rating types available for the
    ''' window's rating groups are shown again, plus "No". If the window has no rating group names,
    ''' every answer stays hidden.
    ''' </summary>
    Private Sub FilterRatingRequired(ByVal SourceWindow As WeltaRia.AWindow, ByVal oQuestion As WeltaRia.Question)
        Dim oAnswer As WeltaRia.Answer
        Dim oRatingTypes As New RatingTypeCollection
        If oQuestion IsNot Nothing Then
            ' Hiding first means an answer that was visible before but has no matching rating type
            ' ends up hidden.
            oQuestion.HideAllAnswers()
            ' get the rating group name for the window
            Dim oRatingGroupNames As List(Of String) = Nothing
            oRatingGroupNames = GetRatingGroupNames(SourceWindow)

            ' Create a list of rating type of candidate answers to allow on rating required
            If oRatingGroupNames IsNot Nothing AndAlso oRatingGroupNames.Count > 0 Then
                For Each sRatingGroup As String In oRatingGroupNames
                    ' Get the poential listing of rating types for this group
                    oRatingTypes.AddRange(RatingHelperRoutines.LookupUniqueRatingTypes(sRatingGroup, LibraryObject))
                Next

                ' Enable the answer that corresponds to the rating type
                If oRatingTypes IsNot Nothing Then
                    For Each oRatingType As RatingType In oRatingTypes

                        ' Search for a answer that matches the technical description of the rating type.  
                        ' This is not advised as a best practice, but it is sometimes a reality.  
                        ' Our RatingTypes table (which should be the backend) is currently setup to correspond with the frontend.
                        oAnswer = oQuestion.Answers(oRatingType.RatingType)
                        If oAnswer IsNot Nothing Then
                            oAnswer.Visible = True
                        End If
                    Next

                    ' Always allow a no answer.
                    oAnswer = oQuestion.Answers("No")
                    If oAnswer IsNot Nothing Then
                        oAnswer.Visible = True
                    End If
                End If
            End If
        End If
    End Sub

#Region "Filter rating questions after filtering rules"
    ''' <summary>
    ''' Runs after the filtering rules. It first filters and validates the Performance question on a
    ''' top-level unit. Then, for a unit that needs DP filtering, it hides answers of
    ''' rating-requirement questions that no rating rule group still supports. Settings come from
    ''' the top-most unit, while answer hiding applies to SourceWindow.
    ''' </summary>
    Private Sub FilterRatingQuestionsAfterFilteringRules(ByVal SourceWindow As WeltaRia.AWindow)
        If SourceWindow Is Nothing Then Return

        Dim requiresDPFiltering As Boolean = False, dpFilteringSubUnits As WindowList

        Dim requiresPerformanceFiltering As Boolean
        Dim counter As CommonLibrary.ParadigmPerformance = Nothing
        ' Sub units skip the Performance question step; only a unit with no parent runs the filter
        ' and the two validations.
        If Not SourceWindow.IsSubUnit Then
            Dim performanceGroup As QuestionGroup = CType(SourceWindow.QuestionGroups.Item("Performance"), WeltaRia.QuestionGroup)
            If performanceGroup IsNot Nothing Then

                Dim performanceQuestion As Question = CType(performanceGroup.Questions.Item("Performance"), WeltaRia.Question)

                If performanceQuestion IsNot Nothing Then
                    If (Not SourceWindow.ParentCommon Is Nothing) AndAlso (Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing) Then
                        counter = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "FilterRatingQuestionsAfterFilteringRules - filter Performance question")
                        counter.Start()
                    End If
                    ' Filtering comes before the validations, so they check the question's already
                    ' reduced answer set.
                    FilterPerformanceQuestion(SourceWindow, performanceQuestion)
                    Validate_PerformanceQuestion(SourceWindow, SourceWindow.SeriesName, performanceQuestion)
                    Validate_PerformanceGroup(SourceWindow, SourceWindow.SeriesName, performanceGroup)
                    If counter IsNot Nothing Then counter.Stop()
                End If
            End If
        End If

        'Step 1:  get the DP filtering sub units from our top-most unit
        Dim currWin As WeltaRia.AWindow = SourceWindow
        ' Walks ParentWindow links up to the root unit, which holds the Performance answers and
        ' owns the DP filtering sub unit list.
        While currWin.ParentWindow IsNot Nothing
            currWin = currWin.ParentWindow
        End While
        dpFilteringSubUnits = CType(GetDPFilteringSubUnits(currWin), WindowList)
        'Step 2: Does the source window have a DP requirement?
        If dpFilteringSubUnits.Contains(SourceWindow) Then


            Dim filterDPCounter As CommonLibrary.ParadigmPerformance = Nothing
            If (Not SourceWindow.ParentCommon Is Nothing) AndAlso (Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing) Then
                filterDPCounter = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "FilterRatingQuestionsAfterFilteringRules")
                filterDPCounter.Start()
            End If

            requiresDPFiltering = False
            ' Any back-end value other than "No" for "Specify Desired PG Rating" counts as a DP
            ' requirement and forces filtering below.
            If CSSharedFunctions.GetQuestionCurrentBackEndValue(currWin, "Performance", "Specify Desired PG Rating", False, "") <> "No" Then
                requiresDPFiltering = True
            End If

            'Step 3: Should all DP related questions be filtered?
            requiresPerformanceFiltering = False
            If Not requiresDPFiltering Then
                Dim performance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(currWin, "Performance", "Performance", True, "")
                If Len(performance) > 0 Then
                    ' Without a DP requirement, filtering is still needed when Performance has a
                    ' value outside these three named values. For example, "Commercial
                    ' Performance" leaves the answers alone, while any other non-empty value
                    ' filters them. An empty value also leaves them alone.
                    Select Case performance
                        Case "Standard Performance"
                        Case "Non-Impact"
                        Case "Commercial Performance"
                        Case Else
                            requiresPerformanceFiltering = True
                    End Select

                End If
            Else
                requiresPerformanceFiltering = True
            End If

            'Step 4: Filter all rating required questions of ratings no longer available
            If requiresPerformanceFiltering Then
                Dim questionGroups As List(Of String) = Nothing
                Dim postPGRuleCollection As RatingRuleCollection = New RatingRuleCollection()
                Dim postPGRuleLookupSettings As New RatingRuleLookupSettings

                questionGroups = GetRatingGroupNames(currWin)

                If questionGroups IsNot Nothing Then
                    ' Fill in the aspects of the settings that are common to all rating values
                    With postPGRuleLookupSettings
                        ' Dimension type and size are left unset, so the rule lookup is not
                        ' narrowed by unit width or height. It is driven by the rating type, group
                        ' and minimum ratings set here.
                        .DimensionType = WeltaRia.RatingDimensionType.Undetermined
                        .UnitWidth = 0F
                        .UnitHeight = 0F
                        .SourceWindow = currWin
                        .RatingType = GetRatingType(currWin)

                        ' The rating type's lookup and comparison types decide which
                        ' desired-rating questions are read. For example, a Negative lookup sets
                        ' only MinimumNegativeRating, Both sets the positive and negative
                        ' minimums, and Overall reads "Overall Rating".
                        Dim oRatingType As RatingType = New RatingType(.RatingType, currWin.LibraryObject)
                        .RatingLookupType = oRatingType.LookupType
                        .RatingComparisonType = oRatingType.ComparisonType

                        ' Populate the postPG rating value in the settings
                        Select Case .RatingLookupType
                            Case RatingLookupType.Positive
                                .MinimumPositiveRating = SharedLibrary.QnAHelpers.GetQuestionFloatValue(currWin, "Performance", "Desired Positive DP Rating")

                            Case RatingLookupType.Negative
                                .MinimumNegativeRating = SharedLibrary.QnAHelpers.GetQuestionFloatValue(currWin, "Performance", "Desired Negative DP Rating")

                            Case RatingLookupType.Both
                                .MinimumNegativeRating = SharedLibrary.QnAHelpers.GetQuestionFloatValue(currWin, "Performance", "Desired Negative DP Rating")
                                .MinimumPositiveRating = SharedLibrary.QnAHelpers.GetQuestionFloatValue(currWin, "Performance", "Desired Positive DP Rating")

                            Case RatingLookupType.Overall
                                .MinimumOverallRating = SharedLibrary.QnAHelpers.GetQuestionFloatValue(currWin, "Performance", "Overall Rating")

                        End Select
                    End With

                    ' The same settings object is reused for every group; only RatingGroupName
                    ' changes. Rules from all groups are appended into one collection.
                    For Each currRatingGroup As String In questionGroups
                        With postPGRuleLookupSettings
                            .RatingGroupName = currRatingGroup

                            ' A group is looked up only when both the rating type and the group
                            ' name are non-empty and the group is not named "Test".
                            If Len(.RatingType) > 0 AndAlso Len(.RatingGroupName) > 0 AndAlso .RatingGroupName <> "Test" Then
                                If (Not currWin.ParentCommon Is Nothing) AndAlso (Not currWin.ParentCommon.paradigmPerformanceList Is Nothing) Then
                                    counter = currWin.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "FilterRatingQuestionsAfterFilteringRules - Getting Values")
                                    counter.Start()
                                End If
                                ' Combining all of the questions that match to our filter points
                                postPGRuleCollection.AddRange(LookupRatingRecords_Optimized(postPGRuleLookupSettings))
                                If counter IsNot Nothing Then counter.Stop()
                            End If
                        End With
                    Next currRatingGroup

                    ' Reseting the settings on the class
                    postPGRuleLookupSettings.RatingGroupName = GetRatingGroupName(currWin)
                End If

                If postPGRuleCollection IsNot Nothing AndAlso postPGRuleCollection.Count <> 0 Then
                    'Gather requirement set

                    Dim requiredQuestionSet As CSRatingRequiredQuestionSet, allowedRequirementSets As HashSet(Of Integer)

                    ' CalculateOrder is True so the questions come back sorted in window order.
                    ' The walk below depends on that order, because each answer narrows the groups
                    ' seen by the questions after it.
                    requiredQuestionSet = BuildOrRetrieveRatingRequiredQuestionSet(postPGRuleCollection, postPGRuleLookupSettings, SourceWindow, False, True)
                    If (Not SourceWindow.ParentCommon Is Nothing) AndAlso (Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing) Then
                        counter = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "FilterRatingQuestionsAfterFilteringRules - Filtering")
                        counter.Start()
                    End If
                    ' A copy of the group IDs is made, so the IntersectWith calls below never
                    ' change the set held by the cached question set.
                    allowedRequirementSets = New HashSet(Of Integer)(requiredQuestionSet.AllRequirementGroupIDs)

                    'Go through the rating requirement questions in order
                    For i As Integer = 0 To requiredQuestionSet.Questions.Count - 1
                        Dim ratingRequirement As CSRatingRequiredQuestion = requiredQuestionSet.Questions(i)
                        ' The last question's answer cannot narrow anything that follows, so the
                        ' narrowing steps are skipped for it.
                        Dim isLast As Boolean = (i = requiredQuestionSet.Questions.Count - 1)
                        Dim currentQuestion As WeltaRia.ICommonQAndA = ratingRequirement.FindQuestion(SourceWindow)

                        ' A requirement question the window does not have counts as unanswered.
                        ' Only groups that accept any answer for it can stay in play.
                        If currentQuestion Is Nothing Then
                            If Not isLast Then
                                allowedRequirementSets.IntersectWith(ratingRequirement.GroupsAllowingAnyAnswer)
                            End If
                        Else
                            ' The "Performance" question is never hidden here, but it still
                            ' narrows the allowed groups below like any other question.
                            Select Case ratingRequirement.QuestionName
                                Case "Performance"
                                Case Else
                                    ' If some still-allowed group accepts any answer to this
                                    ' question, every answer stays as it is.
                                    If allowedRequirementSets.Overlaps(ratingRequirement.GroupsAllowingAnyAnswer) Then

                                    Else
                                        ' Despite its name, this list collects answers that no
                                        ' still-allowed group supports. These are the answers
                                        ' hidden below.
                                        Dim answerIsInvisible As New List(Of Answer)
                                        Dim hasInvisisbleAnswers As Boolean = False

                                        For Each answer As Answer In currentQuestion.Answers
                                            If answer.Visible Then
                                                Dim visibleAnswer As Boolean = True, allowedGroupsForAnswer As HashSet(Of Integer) = Nothing
                                                If ratingRequirement.GroupsAllowingAnswer.TryGetValue(answer.BackendName, allowedGroupsForAnswer) Then
                                                    ' An answer is supported when every rule group lists
                                                    ' it, or when one of its groups is still allowed.
                                                    ' For example, with groups {1,2} and earlier answers
                                                    ' leaving {1}, an answer allowed by {2} alone is
                                                    ' unsupported, while an answer allowed by {1} stays.
                                                    If allowedGroupsForAnswer.Count = requiredQuestionSet.AllRequirementGroupIDs.Count OrElse allowedRequirementSets.Overlaps(allowedGroupsForAnswer) Then
                                                        visibleAnswer = False
                                                    End If
                                                End If
                                                If visibleAnswer Then
                                                    answerIsInvisible.Add(answer)
                                                Else
                                                    hasInvisisbleAnswers = True
                                                End If
                                            End If
                                        Next answer

                                        ' Unsupported answers are hidden only when at least one
                                        ' visible answer is supported, so a question is never left
                                        ' with all of its visible answers hidden by this step.
                                        If hasInvisisbleAnswers Then
                                            For Each ans As Answer In answerIsInvisible
                                                ans.Visible = False
                                            Next
                                        End If
                                    End If
                            End Select

                            If Not isLast Then
                                ' The chosen answer narrows the allowed groups for later
                                ' questions. A set equal in size to all group IDs means every
                                ' group accepts this answer, so no intersection is needed.
                                Dim answersAllowedGroups As HashSet(Of Integer) = ratingRequirement.GetGroupsForCurrentAnswer(currentQuestion)
                                If Not answersAllowedGroups.Count = requiredQuestionSet.AllRequirementGroupIDs.Count Then
                                    allowedRequirementSets.IntersectWith(answersAllowedGroups)
                                End If
                            End If
                        End If
                    Next

                    If counter IsNot Nothing Then counter.Stop()
                End If
            End If

            If filterDPCounter IsNot Nothing Then filterDPCounter.Stop()

        End If

    End Sub
#End Region
#End Region

#Region "Helper structures for SUPPORTING_RULE_SET_REQ."

    ''' <summary>
    ''' Returns the question set for these rules from a small generic cache kept in the property bag
    ''' under "CS_RRQs", building and storing it on a miss.
    ''' </summary>
    Private Function BuildOrRetrieveRatingRequiredQuestionSet(ByVal RatingRules As RatingRuleCollection, ByVal UnitRatingSettings As RatingRuleLookupSettings, ByVal SourceWindow As AWindow, _
                                                              ByVal IncludesFlipDim As Boolean, ByVal CalculateOrder As Boolean) As CSRatingRequiredQuestionSet
        ' The key joins the DP lookup key from the settings with the flip-dimension flag. The
        ' rules themselves are not in the key, so the settings must identify them.
        Dim keySuffix As String = GetDPLookupCacheKey(UnitRatingSettings)
        keySuffix &= "::" & IncludesFlipDim.ToString

        ' An ordered set depends on the window's question and dimension layout. Because of that,
        ' the window and product identifiers are added to the key, and two windows with the same
        ' settings but different layouts get separate entries.
        If CalculateOrder Then
            keySuffix &= SourceWindow.WID.ToString & "::" & SourceWindow.SeriesID.ToString & "::" & SourceWindow.ProductTypeID.ToString & "::" & SourceWindow.ShapeID.ToString & "::" & _
            SourceWindow.BaseProductTypeID.ToString & "::" & SourceWindow.ProductConfigurationID.ToString & "::" & SourceWindow.SubUnitType.ToString
        End If

        Dim queCache As ZALDETIACacheGeneric(Of String, CSRatingRequiredQuestionSet) = CType(PropertyBag.Item("CS_RRQs"), ZALDETIACacheGeneric(Of String, CSRatingRequiredQuestionSet))

        ' The cache is created on first use and put back in the property bag, so later calls on
        ' this script reuse it.
        If (queCache Is Nothing) Then
            'The cache doesn't exist/isn't in the Property Bag yet
            queCache = New ZALDETIACacheGeneric(Of String, CSRatingRequiredQuestionSet)(5)
            PropertyBag.Item("CS_RRQs") = queCache
        End If

        Dim responseSet As CSRatingRequiredQuestionSet = queCache.GetData(keySuffix)

        If responseSet Is Nothing Then
            responseSet = BuildRatingRequiredQuestionSet(RatingRules, SourceWindow, CalculateOrder)
            queCache.AddData(responseSet, keySuffix)
        End If

        Return responseSet
    End Function

    ''' <summary>
    ''' Builds the question-to-group map in two passes over the rules, first collecting every
    ''' distinct question and answer name, then recording which requirement groups allow each
    ''' answer. When CalculateOrder is set, it then sorts the questions into window order.
    ''' </summary>
    Private Function BuildRatingRequiredQuestionSet(ByVal RatingRules As RatingRuleCollection, ByVal SourceWindow As AWindow, ByVal CalculateOrder As Boolean) As CSRatingRequiredQuestionSet
        Dim uCounter As CommonLibrary.ParadigmPerformance = Nothing
        If (Not SourceWindow.ParentCommon Is Nothing) AndAlso (Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing) Then
            uCounter = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "BuildRatingRequiredQuestionSet")
            uCounter.Start()
        End If
        Dim returnSet As New CSRatingRequiredQuestionSet()
        Dim dictionaryLookup As New Dictionary(Of String, CSRatingRequiredQuestion)

        'Adds all unique questions in all possible requirement sets
        For Each rule As RatingRule In RatingRules
            For Each requirement As RatingRuleRequirement In rule.RatingRuleRequirements
                Dim questionCollection As CSRatingRequiredQuestion = Nothing
                ' Questions are keyed by QuestionName alone, so one question name yields one entry
                ' even if several rules require it.
                If (Not dictionaryLookup.TryGetValue(requirement.QuestionName, questionCollection)) Then
                    questionCollection = New CSRatingRequiredQuestion()
                    questionCollection.QuestionGroupName = requirement.QuestionGroupName
                    questionCollection.QuestionName = requirement.QuestionName

                    questionCollection.IsDimension = (questionCollection.QuestionGroupName = "Dimensions")

                    dictionaryLookup.Add(questionCollection.QuestionName, questionCollection)
                    returnSet.Questions.Add(questionCollection)
                End If

                ' A name reused under a different question group would make the name-only key
                ' ambiguous, so it throws instead.
                If (requirement.QuestionGroupName <> questionCollection.QuestionGroupName) Then
                    Throw New CustomPKException("Cannot have two RatingRuleRequirements records with the same QuestionName and different QuestionGroupNames.")
                End If

                ' Each distinct answer name gets an empty group set now, so the indexed Add in the
                ' second pass never meets a missing key.
                If (Not questionCollection.GroupsAllowingAnswer.ContainsKey(requirement.AnswerName)) Then
                    questionCollection.GroupsAllowingAnswer.Add(requirement.AnswerName, New HashSet(Of Integer))
                End If
            Next requirement
        Next rule


        For Each rule As RatingRule In RatingRules
            'Add the current rule to the answer's set
            If (Not returnSet.AllRequirementGroupIDs.Add(rule.RatingRequirementGroupID)) Then
                'Duplicate Rule ID's are skipped
            Else
                ' Every question is checked against the rule. For example, if group 5 requires
                ' Glass="A" and says nothing about Color, 5 joins Glass's set for "A" and Color's
                ' any-answer set.
                For Each TracedQuestion As CSRatingRequiredQuestion In returnSet.Questions
                    Dim foundAnswer As Boolean = False
                    For Each requirement As RatingRuleRequirement In rule.RatingRuleRequirements
                        ' Only the first requirement naming the question counts for this rule;
                        ' later requirements for the same question are ignored.
                        If (requirement.QuestionName = TracedQuestion.QuestionName) Then
                            foundAnswer = True
                            TracedQuestion.GroupsAllowingAnswer(requirement.AnswerName).Add(rule.RatingRequirementGroupID)
                            Exit For
                        End If
                    Next requirement

                    If (Not foundAnswer) Then
                        'This rule doesn't require an answer for the current question
                        TracedQuestion.GroupsAllowingAnyAnswer.Add(rule.RatingRequirementGroupID)
                    End If
                Next TracedQuestion
            End If
        Next rule


        If (CalculateOrder) Then
            For Each currentQuestion As CSRatingRequiredQuestion In returnSet.Questions
                ' Dimension questions take their order from the window's dimension and dimension
                ' group. Other questions use the question and its group found by group and
                ' question name. If a lookup finds nothing, the order values are left as they
                ' were.
                If (currentQuestion.IsDimension) Then
                    Dim dimRequired As ParadigmPlus.Dimension = Nothing
                    SourceWindow.FindDimension(currentQuestion.QuestionName, dimRequired)
                    If (Not dimRequired Is Nothing) Then
                        currentQuestion.QuestionOrder = dimRequired.Order
                    End If

                    If Not SourceWindow.DimensionGroup Is Nothing Then
                        currentQuestion.QuestionGroupOrder = SourceWindow.DimensionGroup.GroupOrder
                    End If
                Else
                    Dim qGroup As QuestionGroup = Nothing
                    Dim qQuestion As Question = Nothing

                    SourceWindow.FindQuestion(currentQuestion.QuestionGroupName, currentQuestion.QuestionName, qGroup, qQuestion)

                    If (Not qGroup Is Nothing) Then
                        currentQuestion.QuestionGroupOrder = qGroup.GroupOrder
                    End If

                    If Not qQuestion Is Nothing Then
                        currentQuestion.QuestionOrder = qQuestion.QuestionOrder
                    End If
                End If
            Next

            ' Sorting by CSRatingRequiredQuestion.CompareOrder gives the sequence the filter
            ' walks, where earlier questions narrow later ones.
            returnSet.Questions.Sort(AddressOf CSRatingRequiredQuestion.CompareOrder)
        End If

        If uCounter IsNot Nothing Then uCounter.Stop()

        Return returnSet

    End Function

#End Region

End Class
