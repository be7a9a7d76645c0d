Imports TormeVex
Imports ZALDETIA.Interface
Imports ZALDETIA.Interface.General
Imports ZALDETIA.Interface.General.Windows
Imports ZALDETIA.Interface.Windows.QuestionsNew
Imports ZALDETIA.Windows
Imports ZALDETIA.SharedLibrary
Imports SharedLibrary.DPPopulationUtilities
Imports SharedLibrary.QnAHelpers
Imports ZALDETIA.DataAccess

Partial Public Class GrilleRatingScript
    Inherits GeneratedScript_TransformLogic

#Region "Filter Performance"

    ''' <summary>
    ''' Update the filtering of this question.
    ''' </summary>
    ''' <param name="sourceWindow">The AWindow that contains the Question that needs to be filtered</param>
    ''' <param name="PrevQuestion">The Question that needs to be filtered</param>
    ''' <returns>True if this question was actually filtered, False if not</returns>
    ''' <remarks></remarks>
    Private Function FilterPerformanceQuestion(sourceWindow As AWindow, PrevQuestion As Question) As Boolean
        Dim Filtered As Boolean = False
        Dim DPCatalogRating As Boolean = False
        ' Any answer other than exactly "No", including an empty one, counts as a desired
        ' rating being specified.
        Dim strDPRating = GetQuestionCurrentBackEndValue(sourceWindow, "Performance", "Specify Desired PG Rating")
        If strDPRating <> "No" Then DPCatalogRating = True

        If Not sourceWindow Is Nothing AndAlso Not PrevQuestion Is Nothing Then
            Dim objDataAccess As PKDataAccess = New PKDataAccess(sourceWindow.LibraryObject)
            Dim sSQL As New System.Text.StringBuilder()
            Dim answersAvailable As AnswerList = New AnswerList()
            ' -1 means the value was not asked for. The query still tests these columns with
            ' ">= -1", so a value left at -1 excludes no rule rated -1 or higher. Below, only
            ' the values for the rating type's lookup type are read.
            Dim positiveRating As Single = -1
            Dim NegativeRating As Single = -1
            Dim PGRating As Single = -1
            Dim PropertyBagKey As String = String.Empty
            Dim ExistingProperty As Boolean = False
            Dim Seperator As String = "::"
            Dim ratingGroupNames As System.Collections.Generic.List(Of String) = Nothing
            Dim strRatingGroups As String = ""

            ratingGroupNames = GetRatingGroupNames(sourceWindow)
            If Not ratingGroupNames Is Nothing AndAlso ratingGroupNames.Count > 0 Then
                For Each RatingGroupName In ratingGroupNames
                    If Len(strRatingGroups) > 0 Then strRatingGroups += ","
                    ' Single quotes are doubled so each name is a valid SQL literal, e.g.
                    ' names A'B and C become 'A''B','C'.
                    strRatingGroups += "'" & Replace(RatingGroupName, "'", "''") & "'"

                    'if there is a rule for not rated (DP Rule ID = NR) don't filter the answers. This will allow the user to pick not-rated when a customer rating (catalog rating) is selected

                    Dim qRule As Question = sourceWindow.QuestionGroups.FindQuestion("DP Rule ID")
                    ' A group name equal to the "DP Rule ID" default answer stops the method
                    ' before any query runs. All answers stay as they are and the method
                    ' returns False.
                    If Not qRule Is Nothing AndAlso RatingGroupName = qRule.DefaultAnswer Then
                        Return False
                    End If
                Next

                sSQL.Append("SELECT DISTINCT(AnswerBackendName) FROM ratingRuleRequirements ")
                sSQL.Append("WHERE ratingRequirementGroupID IN(")
                sSQL.Append("SELECT DISTINCT(ratingRequirementGroupID) FROM ratingRules WHERE RatingGroupID IN (SELECT RatingGroupID FROM RatingGroups WHERE RatingGroupName IN (" & strRatingGroups & "))")

                Dim RatingObj As RatingType = New RatingType

                If DPCatalogRating Then

                    'this is a DP Catalog Rating. Filter the answers on the DP Value
                    'both the NR and the actual rating should not show up, just the = to or the < to rating

                    'get the DP rating values

                    Dim RatingType As String = GetRatingType(sourceWindow)
                    Dim RatingTypeObj As RatingType = New RatingType(RatingType, sourceWindow.LibraryObject)
                    Select Case RatingTypeObj.LookupType
                        Case RatingLookupType.PositiveValue
                            ' Positive value. Get positive value only
                            positiveRating = GetQuestionFloatValue(sourceWindow, "Performance", "Desired Positive DP Rating")

                        Case RatingLookupType.NegativeValue
                            ' Negative value. Get negative value only
                            NegativeRating = GetQuestionFloatValue(sourceWindow, "Performance", "Desired Negative DP Rating")

                        Case RatingLookupType.PositiveNegativeValue
                            ' Positive and negative value. Get both values
                            NegativeRating = GetQuestionFloatValue(sourceWindow, "Performance", "Desired Negative DP Rating")
                            positiveRating = GetQuestionFloatValue(sourceWindow, "Performance", "Desired Positive DP Rating")
                        Case RatingLookupType.OverallValue
                            ' Overall value. Get overall value only
                            PGRating = GetQuestionFloatValue(sourceWindow, "Performance", "Overall Rating")
                    End Select

                End If

                ' These conditions are appended inside the ratingRules subquery, whose IN list
                ' closes after them. They limit which rules count, not which answers.
                sSQL.Append(" AND (")
                sSQL.Append("PositiveValue >=" & positiveRating)

                sSQL.Append(" AND ")
                sSQL.Append("NegativeValue >=" & NegativeRating)


                sSQL.Append(" AND ")
                sSQL.Append("OverallRating >=" & PGRating)
                sSQL.Append(" ) ")

                'close the sub query
                sSQL.Append(") ")

                ' This condition applies to the outer ratingRuleRequirements query.
                sSQL.Append("AND QuestionBackendName = 'Performance'")
                ' Cache key for the answer list. For example, overall -1, negative -1,
                ' positive 30 and groups 'A','B' give a key starting "-1::-1::30::'A','B'::",
                ' followed by the lookup type and the window width and height. Width and
                ' height are not part of the query, but a different size still gets its own
                ' entry.
                PropertyBagKey = PGRating.ToString + Seperator + NegativeRating.ToString + Seperator + positiveRating.ToString + Seperator + strRatingGroups + Seperator + RatingObj.LookupType.ToString + Seperator + sourceWindow.Width.ToString + Seperator + sourceWindow.Height.ToString

                ' A list found under the key skips the database read below.
                answersAvailable = FindProperty(PropertyBag, PropertyBagKey)
                If Not answersAvailable Is Nothing Then ExistingProperty = True

                If Not ExistingProperty Then
                    answersAvailable = New AnswerList()
                    If Not objDataAccess Is Nothing Then

                        Dim _readerIndex As IDataReader = objDataAccess.ExecuteReader(sSQL.ToString)

                        If Not _readerIndex Is Nothing Then
                            ' The schema table has one row per result column; with no columns,
                            ' no row is read.
                            If Not _readerIndex.GetSchemaTable() Is Nothing AndAlso _readerIndex.GetSchemaTable().Rows.Count > 0 Then
                                Do While _readerIndex.Read()

                                    Dim AnswerName As String = _readerIndex.Item(0)

                                    If Len(AnswerName) > 0 Then
                                        ' Back-end names from the database that the question
                                        ' does not have are dropped.
                                        If Not PrevQuestion.Answers.Item(AnswerName) Is Nothing Then

                                            'Eliminate the Not Rated answers from the list when a DP rating is specified
                                            If DPCatalogRating And (InStr(AnswerName, "Not Rated") > 0 Or InStr(AnswerName, "Not DP Rated") > 0) Then
                                                Continue Do

                                            End If

                                            answersAvailable.Add(PrevQuestion.Answers.Item(AnswerName))
                                        End If
                                    End If
                                Loop
                                _readerIndex.Close()
                            End If
                        End If
                    End If
                End If
                If Not answersAvailable Is Nothing Then

                    ' Without a desired rating these three answers are always added to
                    ' whatever the query found. With one, they are added only when nothing
                    ' matched.
                    If (Not DPCatalogRating Or answersAvailable.Count = 0) Then

                        'if the answersAvailable list is empty there are NO answers available.
                        'add back in the Standard Performance answer since all windows can select this if the rating by DP is not specified
                        Dim myAnswer As Answer = Nothing
                        myAnswer = PrevQuestion.Answers("Standard Performance")
                        If Not myAnswer Is Nothing Then
                            answersAvailable.Add(myAnswer)
                        End If
                        myAnswer = PrevQuestion.Answers("Non-Impact")
                        If Not myAnswer Is Nothing Then
                            answersAvailable.Add(myAnswer)
                        End If
                        myAnswer = PrevQuestion.Answers("Commercial Performance")
                        If Not myAnswer Is Nothing Then
                            answersAvailable.Add(myAnswer)
                        End If

                    End If
                    ' The list is stored under the key whether it came from the cache or from
                    ' the query.
                    AddToPropertyBag(PropertyBag, PropertyBagKey, answersAvailable)

                End If
            End If

            ' An empty list never reaches FilterQuestion, so the question is never left with
            ' every answer hidden; the method then returns False.
            If Not answersAvailable Is Nothing AndAlso answersAvailable.Count > 0 Then
                FilterQuestion(sourceWindow, PrevQuestion, answersAvailable)
                Filtered = True
            End If

        End If
        Return Filtered
    End Function

    ''' <summary>
    ''' Update the filtering of a list of questions. Those that are not on the available answers
    ''' are set to not visible. Those that are on the available answers list are set to visible.
    ''' </summary>
    ''' <param name="SourceWindow">The Window that contains the CurrentQuestion</param>
    ''' <param name="CurrentQuestion">The Question for which to filter the answers</param>
    ''' <param name="AvailableAnswers">The list of answers to filter - those in this list
    ''' will be visible, all others not so.</param>
    ''' <remarks></remarks>
    Private Sub FilterQuestion(ByVal SourceWindow As AWindow, ByVal CurrentQuestion As Question, ByVal AvailableAnswers As AnswerList)
        If Not CurrentQuestion Is Nothing AndAlso Not AvailableAnswers Is Nothing Then

            ' First, make all answers in the question invisible
            CurrentQuestion.HideAllAnswers()

            ' Now, mark the available answers as visible
            For Each ans As Answer In AvailableAnswers
                ' Matching is by back-end name. List entries with no counterpart on this
                ' question are skipped, and every answer not listed stays hidden.
                Dim _answerEquivalent As Answer = CurrentQuestion.Answers.Item(ans.BackendName)
                If Not _answerEquivalent Is Nothing Then
                    _answerEquivalent.Visible = True
                End If
            Next
        End If
    End Sub

#End Region

    ''' <summary>
    ''' This class always uses the rating type "Yes", both for the answer filter and for the
    ''' rule lookup.
    ''' </summary>
    Public Overrides Function GetRatingType(SourceWindow As AWindow) As String
        Return "Yes"
    End Function

    ''' <summary>
    ''' Splits the group name on "::" into separate names, e.g. "A::B" gives A and B, and "A::"
    ''' gives A and an empty name. A value without "::", even an empty one, becomes a one-entry
    ''' list, so the result is never empty.
    ''' </summary>
    Private Function GetRatingGroupNames(sourceWindow As AWindow) As System.Collections.Generic.List(Of String)
        Dim RatingGroup As String = GetRatingGroupName(sourceWindow)

        Dim ratingGroupNames As System.Collections.Generic.List(Of String) = New List(Of String)
        Dim ratingGroupNamesArray As String() = Nothing

        If Len(RatingGroup) > 0 AndAlso InStr(RatingGroup, "::", CompareMethod.Text) <> 0 Then
            ratingGroupNamesArray = Split(RatingGroup, "::")
            If Not ratingGroupNamesArray Is Nothing AndAlso ratingGroupNamesArray.Length > 0 Then
                For i As Integer = 0 To ratingGroupNamesArray.Length - 1
                    ratingGroupNames.Add(ratingGroupNamesArray(i))
                Next
            End If
        Else
            ratingGroupNames.Add(RatingGroup)
        End If
        Return ratingGroupNames
    End Function

    Public Overrides Function GetRatingGroupName(ByVal SourceWindow As AWindow) As String
        Dim ratingGroupName As String = MyBase.GetRatingGroupName(SourceWindow)
        Return ratingGroupName
    End Function

    ''' <summary>
    ''' Records the "calculated" answer onto the window's Question
    ''' </summary>
    ''' <param name="SourceWindow">The window that is being calculated by the rule</param>
    ''' <param name="CurrentRatingRule">The rule being considered</param>
    ''' <param name="AllRequirementsMet">True if all the requirements are met so that the window
    ''' qualifies for this rule. Since this function is being called, presumably after the rule
    ''' checking loop has been run, this value should be correct... but since rules may be the last
    ''' rule of a process, and the group may or may not have successfully processed. This parameter
    ''' is here to ensure that the group was in fact met, or no ratings should be recorded on the window.</param>
    ''' <remarks></remarks>
    Public Overrides Sub SetCalculatedRatingValues(ByVal SourceWindow As AWindow, ByVal CurrentRatingRule As RatingRule, _
      ByVal AllRequirementsMet As Boolean)


        Dim ParadigmPerformanceCounter As ParadigmPerformance = Nothing
        If Not SourceWindow.ParentCommon Is Nothing Then
            If Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing Then
                ParadigmPerformanceCounter = _
                    SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "SetCalculatedRatingValues")
                ParadigmPerformanceCounter.Start()
            End If
        End If

        Dim IsExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
        Dim IsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim IsDoubleHung As Boolean = CC_IsDoubleHung(SourceWindow)
        Dim IsSingleHung As Boolean = CC_IsSingleHung(SourceWindow)
        Dim IsSashKit As Boolean = CC_IsSashKit(SourceWindow)
        Dim IsVinyl As Boolean = CC_IsVinyl(SourceWindow)
        Dim IsStileRailless As Boolean = CC_IsStileRailLess(SourceWindow)
        Dim IsCornerSection As Boolean = CC_IsCornerSection(SourceWindow)
        Dim IsTrueDividedLights As Boolean = (GetGrilleAppBackEndValue(SourceWindow) = "True Divided Lites")
        Dim IsTransom As Boolean = False

        If Not SourceWindow Is Nothing Then
            Dim ParentWindow As AWindow = GetParentWindow(SourceWindow)
            If Not ParentWindow Is Nothing Then
                If ParentWindow.ProductConfiguration = ProductConfigurations.Transom Then
                    IsTransom = True
                End If
            End If
        End If


        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim UnitModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        Dim HoppeLockType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hoppe Lock")
        ' The sill is read from the parent wrapping, not from the window itself.
        Dim DoorSillType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill")
        Dim PGRating As Single = 0

        Dim q As Question = Nothing

        If Not SourceWindow.QuestionGroups("Performance") Is Nothing AndAlso Not SourceWindow.QuestionGroups("Performance").Questions("Original Current Calculated PG Rating") Is Nothing Then
            q = SourceWindow.QuestionGroups("Performance").Questions("Original Current Calculated PG Rating")
        End If


        'set the value to 0 if a glass exceeds the test report's dimensional restriction

        Dim testReportRestictionExceeded As Boolean = False

        ' Only double and single hung units with "Standard Performance" are checked. A glass
        ' taller than the "MaxTestReportDHGSH" custom value forces all ratings to 0; a height
        ' equal to it passes.
        If IsDoubleHung Or IsSingleHung Then
            If GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance") = "Standard Performance" Then
                Dim MaxTestReportRestriction As Single = CustomValue("MaxTestReportDHGSH", SourceWindow.ParentCommon, SourceWindow)
                For Each Glass As Glass In SourceWindow.glass
                    If Glass.Height > MaxTestReportRestriction Then
                        testReportRestictionExceeded = True
                    End If

                Next
            End If
        End If

        If Not SourceWindow Is Nothing Then
            ' -1 is recorded when no rule applied. A rule that applies but is excluded below
            ' records 0 instead, so the two cases stay distinguishable on the window.
            Dim ActualPositiveRating As Single = -1, ActualNegativeRating As Single = -1, ActualOverallRating As Single = -1


            If Not CurrentRatingRule Is Nothing Then


                ' The rule's ratings are kept only when every term here holds; otherwise all
                ' ratings are recorded as 0. The terms are joined with And, not AndAlso, so
                ' every question value is read even after one term fails. A Majesta double
                ' hung needs "Top and Bottom Locks" and a Majesta single hung needs "Bottom
                ' Lock Only". Any unit type outside the five listed gets 0.
                If Not GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance").Contains("Not Rated") _
                And Not GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance").Contains("Not DP Rated") _
                And Not IsTrueDividedLights _
                And Not IsCornerSection _
                And Not testReportRestictionExceeded _
                And Not (IsStileRailless And GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance") = "Standard Performance") _
                And Not (IsSashKit) _
                And Not (IsExteriorDoor And Not (DoorSillType = "Aluminum") And Not (IsVinyl) And GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance") = "Standard Performance") _
                And Not (IsFoldingDoorOrWindow And Not (DoorSillType = "Weep Sill") And GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance") = "Standard Performance") _
                And (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Frame Only" Or UnitType = "Sash Only" Or UnitType = "Glass Only") _
                And Not (UnitModel = "Majesta" And ((Not HoppeLockType = "Top and Bottom Locks") And IsDoubleHung Or (Not HoppeLockType = "Bottom Lock Only") And IsSingleHung)) Then
                    ActualPositiveRating = CurrentRatingRule.PositiveRatingValue
                    ActualNegativeRating = CurrentRatingRule.NegativeRatingValue
                    ActualOverallRating = CurrentRatingRule.OverallRatingValue
                    ' PGRating always holds the rule's own overall value. The job
                    ' specification values below change only the Actual ratings, so "Original
                    ' Current Calculated PG Rating" keeps the rule value.
                    PGRating = CurrentRatingRule.OverallRatingValue


                    Dim strDPRating = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Job Specification PG Rating Entry")

                    If Not (strDPRating = "Do Not Specify" Or strDPRating = "") Then
                        'if a specify PG value is entered then use this value and ignore the DP values for the window
                        Dim x As String = CustomString("ReturnJobSpecificationPGRatingOverage", SourceWindow.ParentCommon, SourceWindow)
                        ' Job specification values replace the rule values only when the
                        ' custom string "ReturnJobSpecificationPGRatingOverage" is empty.
                        If x = "" Then
                            Dim usePos As String = ""
                            Dim useNeg As String = ""
                            Dim useOverall As String = ""
                            If strDPRating = "Specify by Overall" Then
                                usePos = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Job Specification Overall PG Rating")
                                useNeg = usePos
                            Else
                                usePos = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Job Specification Positive PG Rating")
                                useNeg = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Job Specification Negative PG Rating")
                            End If
                            ' Overall takes the smaller of the two, e.g. positive 50 and
                            ' negative 40 give overall 40. With "Specify by Overall" both
                            ' sides hold the same value, so overall equals it. Both answers
                            ' must convert with CSng; while either answer is empty the rule
                            ' values are kept, and a non-numeric answer throws here.
                            If Len(usePos) > 0 AndAlso Len(useNeg) > 0 Then
                                If CSng(usePos) <= CSng(useNeg) Then
                                    useOverall = usePos
                                Else
                                    useOverall = useNeg
                                End If
                                ' The answer strings are converted to Single on assignment.
                                ActualPositiveRating = usePos
                                ActualNegativeRating = useNeg
                                ActualOverallRating = useOverall
                            End If
                        End If

                    End If

                Else
                    ActualPositiveRating = 0
                    ActualNegativeRating = 0
                    ActualOverallRating = 0
                    PGRating = 0
                End If
            End If

            Dim GrpPerf As QuestionGroup = SourceWindow.QuestionGroups.Item("Performance")

            If Not GrpPerf Is Nothing Then

                Dim qRating As Question = GrpPerf.Questions.Item("Current Calculated PG Rating")

                If Not qRating Is Nothing Then
                    ' This receives the job specification overall when one was used, unlike
                    ' the original rating question below.
                    qRating.CurrentFloatValue = ActualOverallRating
                End If

                If Not q Is Nothing Then
                    q.CurrentFloatValue = PGRating
                End If

                qRating = GrpPerf.Questions.Item("Current Calculated Positive DP Rating")
                If Not qRating Is Nothing Then
                    qRating.CurrentFloatValue = ActualPositiveRating
                End If

                qRating = GrpPerf.Questions.Item("Current Calculated Negative DP Rating")
                If Not qRating Is Nothing Then
                    qRating.CurrentFloatValue = ActualNegativeRating
                End If

                qRating = GrpPerf.Questions.Item("Rating and Certification Info")
                If Not qRating Is Nothing Then
                    ' Cleared first so a previous rule's text does not remain. This field and
                    ' the group ID below depend only on the rule and AllRequirementsMet, so
                    ' they are filled even when the exclusions above recorded 0 ratings.
                    qRating.CurrentStringValue = ""
                    If Not CurrentRatingRule Is Nothing And AllRequirementsMet Then
                        qRating.CurrentStringValue = CurrentRatingRule.ExtrField
                    End If
                End If

                qRating = GrpPerf.Questions.Item("Rating Requirement Group ID")
                If Not qRating Is Nothing Then
                    qRating.CurrentStringValue = ""
                    If Not CurrentRatingRule Is Nothing And AllRequirementsMet Then
                        qRating.CurrentStringValue = CurrentRatingRule.RatingRequirementGroupID
                    End If
                End If
            End If

            ' Runs whether or not the Performance group exists, passing the same positive and
            ' negative values written above.
            Me.LibraryObject.RunPKLibraryClassFunction(230, "Description", "UpdateWindowPerformanceRatingDPValues", SourceWindow, ActualPositiveRating, ActualNegativeRating)

        End If

        If Not ParadigmPerformanceCounter Is Nothing Then
            ParadigmPerformanceCounter.Stop()
        End If

    End Sub

    ''' <summary>
    ''' Finds the first rule in the collection that applies to the Performance window
    ''' </summary>
    ''' <param name="SourceWindow">The window for which to update the rating values</param>
    ''' <remarks></remarks>
    Public Overrides Sub CalculateActualRating(ByVal SourceWindow As AWindow)
        If SourceWindow Is Nothing Then
            Exit Sub
        End If

        Dim ParadigmPerformanceCounter As ParadigmPerformance = Nothing
        If Not SourceWindow.ParentCommon Is Nothing Then
            If Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing Then
                ParadigmPerformanceCounter = _
                    SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "CalculateActualRating")
                ParadigmPerformanceCounter.Start()
            End If
        End If

        Dim LookupSettings As RatingRuleLookupSettings = Nothing
        Dim StepCounter As ParadigmPerformance = Nothing
        Dim NumberOfPasses As Integer = 0


        Dim RuleCollection As New RatingRuleCollection

        ' Populate the two lookupsettings needed for looking up ratings information here once since used
        ' in all the loops.

        ' Set values of the dimension by which to lookup based on whether this window type's rating rules are
        ' switched. Set NumberOfPasses also, to be 0 unless this window's rules are switched. If switched,
        ' set NumberOfPasses to 1.
        Dim UnitWidth As Single = SourceWindow.Width
        ' Negative sizes are treated as 0 for the lookup.
        If UnitWidth < 0 Then
            UnitWidth = 0
        End If
        Dim UnitHeight As Single = SourceWindow.Height
        If UnitHeight < 0 Then
            UnitHeight = 0
        End If
        ' NumberOfPasses = 1 means two passes, 0 and 1. The flipped pass runs only for
        ' flip-dimension units with at least one size above 0.
        If CC_IsFlipDims(SourceWindow) Then
            If UnitWidth > 0 OrElse UnitHeight > 0 Then
                NumberOfPasses = 1
            End If
        End If
        Dim RatingGroupNames As System.Collections.Generic.List(Of String) = Nothing
        RatingGroupNames = GetRatingGroupNames(SourceWindow)

        ' Loop through all rules in our list of rating group names, looking up those rating rules which match
        ' the rating type (if specified), rating group name (if specified), and window's unit type (if specified).
        ' Add those rules to our rule collection to be considered when testing whether the window meets the rating
        ' requirements.  Note that we also consider the rule that applies if the dimensions are flipped
        ' for the type of window being considered.

        If Not RatingGroupNames Is Nothing AndAlso RatingGroupNames.Count > 0 Then

            Dim DPRating As String = ""
            LookupSettings = New RatingRuleLookupSettings


            Dim Window As Window = SourceWindow
            ' DPRating is read from the topmost window, so a "Not Rated" answer there applies
            ' to every unit beneath it.
            Do Until Window.ParentWindow Is Nothing
                'just walking up the tree here - not bothering to process anything
                Window = Window.ParentWindow
            Loop

            DPRating = GetQuestionCurrentBackEndValue(Window, "Performance", "Performance")

            With LookupSettings
                .DimensionType = 0
                .MinimumOverallRating = 0
                .MinimumNegativeRating = 0
                .MinimumPositiveRating = 0
                .RatingType = GetRatingType(SourceWindow)
                .SourceWindow = SourceWindow

                Dim rt As New RatingType(.RatingType, SourceWindow.LibraryObject)

                .RatingLookupType = rt.LookupType
                .RatingComparisonType = rt.ComparisonType

            End With

            For Each name As String In RatingGroupNames


                For pass As Integer = 0 To NumberOfPasses
                    With LookupSettings
                        .RatingGroupName = name

                        If pass = 1 Then
                            ' Set UnitWidth and UnitHeight switching those values, to adjust for this
                            ' window's ratings table rules being switched.
                            .UnitWidth = Math.Floor(UnitHeight * 100) / 100
                            .UnitHeight = Math.Floor(UnitWidth * 100) / 100
                        Else
                            .UnitWidth = Math.Floor(UnitWidth * 100) / 100
                            .UnitHeight = Math.Floor(UnitHeight * 100) / 100
                        End If

                        ' Under a "Not Rated" top window both lookup sizes are 0, on either
                        ' pass.
                        If DPRating.Contains("Not Rated") Then
                            .UnitWidth = 0
                            .UnitHeight = 0
                        End If


                        ' A group named "Test" or an empty group name is never looked up.
                        If Len(.RatingType) > 0 AndAlso Len(.RatingGroupName) > 0 AndAlso .RatingGroupName <> "Test" Then
                            'If all criteria are set, Look up the rating information if we have a connection
                            ' to the code server, adding any records found to the FoundRules collection.
                            Dim FoundRules As RatingRuleCollection

                            If Not SourceWindow.ParentCommon Is Nothing Then
                                If Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing Then
                                    StepCounter = _
                                        SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "CalculateActualRating - Getting Rules")
                                    StepCounter.Start()
                                End If
                            End If

                            FoundRules = New RatingRuleCollection

                            FoundRules = LookupRatingRecords_Optimized(LookupSettings)


                            Select Case pass
                                Case 0
                                    RuleCollection.AddRange(FoundRules)
                                Case 1
                                    ' Rules from the flipped pass go through
                                    ' FilterFlipDimensionRules before joining the collection;
                                    ' pass 0 results are added as found.
                                    RuleCollection.AddRange(FilterFlipDimensionRules(FoundRules))
                            End Select


                            If Not StepCounter Is Nothing Then
                                StepCounter.Stop()
                            End If

                        End If
                    End With
                Next
            Next


            ' After the loop the settings carry the top window's group name instead of the
            ' last name looped over, and the question set below is built with it.
            LookupSettings.RatingGroupName = GetRatingGroupName(Window)
        End If

        Dim CurrentRatingRule As RatingRule = Nothing


        ' If we looked up any possibly applicable records, check to see if we meet any of those
        ' possible rule's requirements.
        If Not RuleCollection Is Nothing AndAlso RuleCollection.Count > 0 Then


            ' NumberOfPasses = 1 is passed as a Boolean that is True only when a flipped pass
            ' ran.
            Dim rrrSet As CSRatingRequiredQuestionSet = BuildOrRetrieveRatingRequiredQuestionSet(RuleCollection, _
                LookupSettings, SourceWindow, NumberOfPasses = 1, False)

            If Not SourceWindow.ParentCommon Is Nothing Then
                If Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing Then
                    StepCounter = _
                        SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "CalculateActualRating - Looking for Rating")
                    StepCounter.Start()
                End If
            End If

            ' Initialize our CurrentRatingRule to Nothing.  We will look for a rule for which all
            ' requirements have been met.
            CurrentRatingRule = Nothing

            ' Loop through all sub units of this window (so that we can identify the applicable set of
            ' rules for those sub units).  For each sub unit, find the rule (if any) that matches and 
            ' pick the one that the Performance window meets with the highest PG rating.
            For Each su As AWindow In GetDPFilteringSubUnits(SourceWindow)

                ' First, find the intersection of questions that apply to this subunit, and to this production

                Dim AllApplicableRRGIDs As HashSet(Of Integer) = New HashSet(Of Integer)(rrrSet.AllRequirementGroupIDs)

                ' Loop through all required questions to see which questions apply and their respective answers' rule groups.
                For Each rrqSu As CSRatingRequiredQuestion In rrrSet.Questions
                    Dim AnswersCurrentAnswer As ICommonQAndA = rrqSu.FindQuestion(su)
                    Dim RRGIDsForCurrentAnswer As HashSet(Of Integer) = rrqSu.GetGroupsForCurrentAnswer(AnswersCurrentAnswer)

                    ' Replace combined rule groups with only the rule groups to which this production adheres, if those sets
                    ' are different.  Note that if we don't adhere at all to any rule groups, this will end up with an empty
                    ' set
                    If RRGIDsForCurrentAnswer.Count <> rrrSet.AllRequirementGroupIDs.Count Then
                        AllApplicableRRGIDs.IntersectWith(RRGIDsForCurrentAnswer)
                        ' Leaving with an empty set skips the rule search below, so
                        ' ThisRuleBest stays Nothing and the whole window loses its rating.
                        If AllApplicableRRGIDs.Count = 0 Then
                            'Invalid combination of DP requirements. Exit this sub unit rule set.
                            Exit For

                        End If
                    End If
                Next
                Dim ThisRuleBest As RatingRule = Nothing

                If Not AllApplicableRRGIDs.Count = 0 Then
                    ' For each type of rule, check all rules of that type for an applicable rule.
                    For Each Rule As RatingRule In RuleCollection

                        ' Do rules for this type of rule intersect with our applicable groups?
                        ' (Two lists intersect if and only if there is at least 1 item in one list
                        ' which is present in the other list.)  If they intersect, then a rule of
                        ' this type needs to be met. 

                        If AllApplicableRRGIDs.Contains(Rule.RatingRequirementGroupID) _
                      AndAlso (ThisRuleBest Is Nothing OrElse Rule.OverallRatingValue > ThisRuleBest.OverallRatingValue) Then

                            ' In this case, either this is the first rule matched or we've found a rule
                            ' with a better rating than the current "best" rule
                            ThisRuleBest = Rule
                        End If
                    Next
                End If


                ' One sub unit without a matching rule clears the result for all sub units,
                ' including those already matched.
                If ThisRuleBest Is Nothing Then

                    ' Whether or not any rules of this type applied to this window, we didn't match the requirements
                    ' for all rule of this type (or we'd have gotten a rule match, since at this point we know that
                    ' at least some rules of this type applied to this window).  No window can qualify for the
                    ' group if it fails to meet a requirement for even 1 rule of any given type in the group,
                    ' so all ratings for this problem window should be reset in this case.

                    CurrentRatingRule = Nothing
                    Exit For
                Else
                    ' Across sub units the rule with the highest overall rating is kept.
                    If CurrentRatingRule Is Nothing OrElse ThisRuleBest.OverallRatingValue > CurrentRatingRule.OverallRatingValue Then

                        ' This ThisRuleBest is better than the "best" rule of the class for all processed
                        ' subunits tested so far (or we haven't found a "best" rule yet). So, set CurrentRatingRule to
                        ' contain ThisRuleBest
                        CurrentRatingRule = ThisRuleBest
                    End If
                End If
            Next


            ' Finished calculating value of like rules of CurrentType for this SourceWindow (or tried to, at least)


            If Not StepCounter Is Nothing Then
                StepCounter.Stop()
            End If

        End If

        ' If we've gotten to this point in the function, it's time to actually set any rating values for those
        ' rule types that may have been evaluated and matched into the SourceWindow's
        ' Performance question group.
        If Not SourceWindow.ParentCommon Is Nothing Then
            If Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing Then
                StepCounter = _
                    SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "CalculateActualRating - SetCalculatedRatingValues")
                StepCounter.Start()
            End If
        End If

        ' AllRequirementsMet is True exactly when a rule was found. With no sub units or no
        ' rules, Nothing is passed and the calculated ratings record -1.
        SetCalculatedRatingValues(SourceWindow, CurrentRatingRule, Not (CurrentRatingRule Is Nothing))

        If Not StepCounter Is Nothing Then
            StepCounter.Stop()
        End If


        If Not ParadigmPerformanceCounter Is Nothing Then
            ParadigmPerformanceCounter.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Collects consolidated sub units at every level. A normal window adds itself only when
    ''' nothing was collected beneath it, so single units and normal leaf sub units still get
    ''' rules applied.
    ''' </summary>
    Private Function GetDPFilteringSubUnits(sourceWindow As AWindow) As WindowList
        Dim returnList As New WindowList
        Dim subUnit As AWindow = Nothing

        If Not sourceWindow Is Nothing Then
            returnList.AddRange(sourceWindow.SubUnits.GetByType(SubUnitTypes.Consolidated))

            For Each subUnit In sourceWindow.SubUnits
                returnList.AddRange(GetDPFilteringSubUnits(subUnit))
            Next


            'There is a need to add a catch so that the DP rules will apply on single units.
            If returnList.Count = 0 AndAlso sourceWindow.SubUnitType = SubUnitTypes.NormalWindow Then
                returnList.Add(sourceWindow)
            End If
        End If

        Return returnList
    End Function
End Class
