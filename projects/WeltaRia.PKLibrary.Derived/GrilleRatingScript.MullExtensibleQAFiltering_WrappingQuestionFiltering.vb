' Prepares the mull questions of one sub-mull group for display, starting from a wrapping and the
' group its first window belongs to. The wrapping's casing answers and the first WID's series,
' metric, field-service and unit facts are read once, before any loop. A per-mull casing-kind
' dictionary decides which mulls must share a casing answer. The mulls then go through ordered
' passes: marked casing answers are copied, casing answers are filtered, relabelled and validated,
' answered casing questions are copied again, the kit and stiffener questions are set, and the
' rating fields are filled from a comma-separated text and shown, locked or hidden. A last pass
' locks or unlocks every drop-down and graphical question by how many answers it shows, so it must
' stay after every step that changes answer visibility.
Imports System.Linq
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports ZALDETIA.BusinessLogic
Imports ZALDETIA.DataServices
Imports ZALDETIA.DatabaseObjects
Imports ZALDETIA.ProgrammingModels
Imports ZALDETIA.Services.ServiceObjects
Imports ZALDETIA.BusinessLayerProducts
Imports ZALDETIA.BusinessObjects
Imports ZALDETIA.Factories
Imports ZALDETIA.FileGenerationServices
Imports ZALDETIA.FileGenerationProducts
Imports TormeVex
Imports ZALDETIA.ChangeTracking
Imports WeltaRia
Imports ZALDETIA.Language
Imports System.Linq.Enumerable


Partial Public Class GrilleRatingScript
    Inherits GeneratedScript_TransformLogic


    ''' <summary>
    ''' Sets up the joint questions of the sub-mull group reached through the wrapping's first
    ''' window. It copies interior mull casing answers between mulls of the same casing kind,
    ''' filters casing sizes by series and jamb depth, shows the mull kit and steel stiffener
    ''' options, and fills, shows or locks the rating fields.
    ''' </summary>
    Private Sub MullExtensibleQAFiltering_WrappingQuestionFiltering(ByVal SourceWrap As AVSAWrapping)
        ' A Nothing wrapping ends the method at once. No mull, question or answer is touched, and
        ' nothing is raised to the caller.
        If SourceWrap IsNot Nothing Then
            ' This guard has to come before the Windows(0) read below. It also covers the later
            ' Windows(0) read that supplies the window group for internal-answer validation.
            If SourceWrap.Windows.Count = 0 Then
                Return
            End If
            ' Only the first window is used to find the group; the wrapping's other windows are
            ' not consulted.
            Dim subMullGroup As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(SourceWrap.Windows(0))
            ' A first window that belongs to no group ends the method the same quiet way as an
            ' empty window list.
            If subMullGroup IsNot Nothing Then
                ' A group with WIDs of Nothing, or an empty WIDs list, ends the method with
                ' nothing changed.
                If subMullGroup.WIDs Is Nothing Then
                    Return
                End If
                ' Every later read of WIDs(0) depends on these two checks. Mulls itself is not
                ' checked: an empty Mulls list means no loop body below runs.
                If subMullGroup.WIDs.Count = 0 Then
                    Return
                End If
                ' The series of the first WID decides the casing filtering for every mull in the
                ' group.
                Dim seriesName As String = subMullGroup.WIDs(0).SeriesName.ToString()
                ' All three "Casing-Jambs-Trim" answers are read from the wrapping itself, once,
                ' before any loop. Every mull in the group is therefore judged against the same
                ' values for the whole run, and a change to one of them takes effect only when the
                ' method runs again.
                Dim jambDepthText As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True, "")
                ' modifyMullCasing feeds three different tests further down. Any non-empty text
                ' opens the series branch. Contains("Yes") allows table lookups for extra sizes.
                ' Exact matches on "Yes" or "Yes, Pre-#420 Options" pick the standard size and the
                ' internal marking. An answer such as "No" therefore opens the branch but leaves
                ' only "Standard" visible.
                Dim modifyMullCasing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Modify Interior Mull Casing", True, "")
                ' Every band bound below (2.8125, 3.375, 3.625, 3.875, 4.5625) is a multiple of
                ' 1/16, so a Single holds it exactly. A depth that converts to exactly 3.375
                ' compares equal to that bound and drops cleanly into the next band.
                Dim jambDepth As Single = 0
                ' An empty jamb depth leaves jambDepth at 0, which is below every band's 2.8125
                ' floor. No depth suffix is added and no size is overridden.
                If jambDepthText <> "" Then
                    ' Frac2Num turns the answer text into a number, and CSng narrows it to Single.
                    ' jambDepth is read only in the band tests of the Standard916, Standard1316
                    ' and Extended1316 cases, so other casing kinds ignore it.
                    jambDepth = CSng(CommonConstants.Frac2Num(jambDepthText))
                End If
                ' Only the casing/cover question in the third step reads this answer.
                Dim shipFactoryMulled As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Ship Factory Mulled, Mull Covers Loose", True, "")
                ' The first WID alone decides, for all mulls, whether the metric rating fields are
                ' shown or hidden.
                Dim isMetric As Boolean = CSSharedFunctions.CC_IsMetricDP(CType(subMullGroup.WIDs(0), Window))
                ' Field service is judged on the first WID only. In this method it decides nothing
                ' except which "Unit" answer is compared with "Mull Kit".
                Dim isFieldService As Boolean = CSSharedFunctions.CC_IsFieldService(CType(subMullGroup.WIDs(0), Window))
                ' The back-end value is kept, not the display text, so the "Mull Kit" test in the
                ' third step is an exact back-end comparison.
                Dim unitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(subMullGroup.WIDs(0), "Unit", "Unit Type", True, "")
                ' For field service units the "Replacement Item" answer replaces "Unit Type", so
                ' the "Mull Kit" test further down compares against it instead.
                If isFieldService Then
                    unitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(subMullGroup.WIDs(0), "Unit", "Replacement Item", True, "")
                End If
                ' Holds one casing kind per mull. The loops below index it by every mull in Mulls,
                ' as both source and target, so it must have an entry for each mull. Mulls with
                ' equal values share their casing answer.
                Dim mullCasingInfo As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo) = CSSharedFunctions.GetInteriorMullCasingInfo(subMullGroup)

                ' First copy pass. A casing question acts as a source here only when its
                ' CurrentFloatValue is -99. The value is reset to -1 at the end, so each marked
                ' question spreads its answer once, and later runs skip it unless it is marked
                ' again.
                For Each sourceMull As Mull In subMullGroup.Mulls
                    ' QuestionsForSelectedOption yields Nothing when the mull's selected option
                    ' has no casing question. Only mulls whose current option carries one can act
                    ' as sources, while targets are searched through all their questions.
                    Dim sourceQuestion As ExtensibleMullQuestion = sourceMull.QuestionsForSelectedOption("Interior Mull Casing")
                    ' The -99 test is an exact float comparison. Any other value, including the -1
                    ' written at the end of this block, keeps the question out of this pass.
                    If sourceQuestion IsNot Nothing AndAlso sourceQuestion.CurrentFloatValue = -99 Then
                        If sourceQuestion.CurrentAnswer IsNot Nothing Then
                            ' Targets are visited in Mulls order and include the source mull
                            ' itself. Example: mulls A and B of one kind are both marked, A with X
                            ' and B with Y, and B offers X. A's turn sets B to X, and B, still
                            ' marked, then spreads X rather than Y. With matching answer sets, the
                            ' first marked mull in list order decides.
                            For Each targetMull As Mull In subMullGroup.Mulls
                                ' Answers are copied only between mulls whose casing kind matches.
                                ' A target with no answer of the source's back-end name is left as
                                ' it was.
                                If mullCasingInfo(sourceMull) = mullCasingInfo(targetMull) Then
                                    For Each targetQuestion As ExtensibleMullQuestion In targetMull.Questions
                                        ' The loop walks all of targetMull.Questions, not only
                                        ' those for its selected option. A casing question under
                                        ' another option of the target mull therefore also
                                        ' receives the answer. The IsNot test keeps the source
                                        ' question from copying onto itself.
                                        If targetQuestion.BackendName = "Interior Mull Casing" And targetQuestion IsNot sourceQuestion AndAlso sourceQuestion.CurrentAnswer IsNot Nothing AndAlso targetQuestion.Answers(sourceQuestion.CurrentAnswerBackendName) IsNot Nothing Then
                                            ' The target gets its own answer object, found by the
                                            ' source's back-end name, never the source's object.
                                            ' Two mulls therefore match on back-end name even when
                                            ' their display names differ, as with a relabelled
                                            ' "Standard".
                                            targetQuestion.CurrentAnswer = targetQuestion.Answers(sourceQuestion.CurrentAnswerBackendName)
                                            ' AnsweredBy travels with the answer, so the target
                                            ' reports the source's answerer instead of keeping its
                                            ' own.
                                            targetQuestion.AnsweredBy = sourceQuestion.AnsweredBy
                                        End If
                                    Next
                                End If
                            Next
                        End If
                        ' This runs even when the source had no current answer, so an unanswered
                        ' marked question loses its mark without copying anything.
                        sourceQuestion.CurrentFloatValue = -1
                    End If
                Next

                ' Second step, filtering the casing answers. Each question is first reset to
                ' hidden, with all answers shown and a prefixed name, so nothing from an earlier
                ' run survives a change of series or modify answer.
                For Each mull As Mull In subMullGroup.Mulls
                    ' Only the casing question of the selected option is filtered and validated.
                    ' Casing questions under other options keep their visibility and answer set,
                    ' even though both copy passes may change their answers.
                    Dim casingQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Interior Mull Casing")
                    ' A mull whose selected option has no casing question skips the relabelling,
                    ' the help image and both validation calls in this loop.
                    If casingQuestion IsNot Nothing Then
                        casingQuestion.Visible = False
                        casingQuestion.Answers.ShowAllAnswers()
                        ' DisplayName joins with ", " and CommonDescriptor with "," and no space,
                        ' so anything matching on either must use that exact form. The
                        ' VisualIndicator prefix keeps the same question on different mulls
                        ' distinct.
                        casingQuestion.DisplayName = mull.VisualIndicator & ", " & casingQuestion.BackendName
                        casingQuestion.CommonDescriptor = mull.VisualIndicator & "," & casingQuestion.BackendName
                        ' Answers listed here are passed to ValidateInternalAnswers. The list
                        ' stays empty unless the modify answer is exactly "Yes".
                        Dim internalAnswers As New List(Of String)
                        ' The casing question is shown only for the "VistaLuxe Collection" series
                        ' with any answer to "Modify Interior Mull Casing". All other groups keep
                        ' it hidden, with every answer available.
                        If seriesName = "VistaLuxe Collection" And modifyMullCasing <> "" Then
                            ' Once the series test passes, this is set for every mull whose
                            ' selected option has the casing question, so the question shows on
                            ' each of them.
                            casingQuestion.Visible = True
                            ' Start from no visible answers. Only "Standard" and the sizes that
                            ' pass the lookup below are shown again.
                            casingQuestion.Answers.HideAllAnswers()
                            ' The key starts as the enum name of the mull's casing kind, such as
                            ' "Standard916", and may gain a depth suffix such as "_916Max".
                            Dim lookupKey As String = mullCasingInfo(mull).ToString()
                            ' standardSize also acts as a filter further down. The answer whose
                            ' back-end name equals it is never looked up, so after HideAllAnswers
                            ' it stays hidden and appears only inside the "Standard" label.
                            Dim standardSize As String = ""
                            ' standardSize is the size shown in brackets after "Standard". A
                            ' casing kind not listed here leaves it empty and leaves the key
                            ' without a suffix.
                            Select Case mullCasingInfo(mull)
                                ' Both reveal kinds use 5/16" as the standard size and take no
                                ' depth suffix. Their lookup key is just the enum name,
                                ' "Reveal516" or "Reveal516Wide".
                                Case CommonConstants.MilenixInteriorMullCasingInfo.Reveal516
                                    standardSize = "5/16"""
                                Case CommonConstants.MilenixInteriorMullCasingInfo.Reveal516Wide
                                    standardSize = "5/16"""
                                ' Flush sets a size text that is not a fraction. The only answer
                                ' the walk skips for this kind is one whose back-end name is
                                ' "Flush".
                                Case CommonConstants.MilenixInteriorMullCasingInfo.Flush
                                    standardSize = "Flush"
                                Case CommonConstants.MilenixInteriorMullCasingInfo.Standard916
                                    ' "Yes, Pre-#420 Options" keeps 9/16" as the standard size,
                                    ' and any other modify answer uses 13/16". The depth bands
                                    ' below may replace it.
                                    If modifyMullCasing = "Yes, Pre-#420 Options" Then
                                        ' With "Yes, Pre-#420 Options", 9/16" is the standard
                                        ' size. It also stays so in the 3.375 to 3.625 band, where
                                        ' every other modify answer drops to 5/16".
                                        standardSize = "9/16"""
                                    Else
                                        ' Any other answer, including "No" and plain "Yes", starts
                                        ' from 13/16". The depth bands below may still lower it.
                                        standardSize = "13/16"""
                                    End If
                                    ' Depth bands are all strict and start above 2.8125 (2 13/16):
                                    ' below 3.375 (3 3/8), below 3.625 (3 5/8), below 3.875 (3
                                    ' 7/8), and below 4.5625 (4 9/16). A depth exactly on a bound
                                    ' falls into the next band. Depths at or under 2.8125, or at
                                    ' 4.5625 and above, add no suffix.
                                    If jambDepth > 2.8125 And jambDepth < 3.375 Then
                                        ' In the shallowest band the standard size is 5/16",
                                        ' whatever the modify answer.
                                        standardSize = "5/16"""
                                        ' Example: a depth of 3.125 with any modify answer gives
                                        ' the key "Standard916_516Max" and the label "Standard
                                        ' (5/16")".
                                        lookupKey &= "_516Max"
                                    ElseIf jambDepth > 2.8125 And jambDepth < 3.625 Then
                                        ' For "Yes, Pre-#420 Options" nothing changes here, so the
                                        ' 9/16" set above stays. Example: a depth of 3.5 with
                                        ' "Yes" gives "Standard916_916Max" and "Standard (5/16")".
                                        ' The pre-#420 answer gives the same key with "Standard
                                        ' (9/16")".
                                        If modifyMullCasing = "Yes, Pre-#420 Options" Then
                                        Else
                                            standardSize = "5/16"""
                                        End If
                                        lookupKey &= "_916Max"
                                    ElseIf jambDepth > 2.8125 And jambDepth < 3.875 Then
                                        ' From 3.625 to under 3.875, the size picked from the
                                        ' modify answer (9/16" or 13/16") is kept, and only the
                                        ' suffix changes.
                                        lookupKey &= "_1316Max"
                                    ElseIf jambDepth > 2.8125 And jambDepth < 4.5625 Then
                                        ' Example: a depth of 4.0 gives "Standard916_1_316Max". A
                                        ' depth of exactly 4.5625 fails every band, so the key
                                        ' stays "Standard916" with no suffix.
                                        lookupKey &= "_1_316Max"
                                    End If
                                ' Unlike Standard916, the first band here runs from just over
                                ' 2.8125 to under 3.625, and the modify answer picks its suffix.
                                ' Depth never changes the standard size for this kind.
                                Case CommonConstants.MilenixInteriorMullCasingInfo.Standard1316
                                    ' The size choice is the same as for Standard916, but no depth
                                    ' band changes it afterwards.
                                    If modifyMullCasing = "Yes, Pre-#420 Options" Then
                                        standardSize = "9/16"""
                                    Else
                                        standardSize = "13/16"""
                                    End If
                                    If jambDepth > 2.8125 And jambDepth < 3.625 Then
                                        If modifyMullCasing = "Yes, Pre-#420 Options" Then
                                            ' Example: a depth of 3.5 gives "Standard1316_916Max"
                                            ' with "Yes, Pre-#420 Options" and
                                            ' "Standard1316_1316Max" with any other answer. The
                                            ' second is the same suffix the next band uses.
                                            lookupKey &= "_916Max"
                                        Else
                                            lookupKey &= "_1316Max"
                                        End If
                                    ElseIf jambDepth > 2.8125 And jambDepth < 3.875 Then
                                        ' From 3.625 to under 3.875 both modify answers get
                                        ' "_1316Max", so this band differs from the one above only
                                        ' for the pre-#420 answer.
                                        lookupKey &= "_1316Max"
                                    ElseIf jambDepth > 2.8125 And jambDepth < 4.5625 Then
                                        ' Example: a depth of 4.25 gives "Standard1316_1_316Max",
                                        ' and a depth of 2.5 gives the bare "Standard1316".
                                        lookupKey &= "_1_316Max"
                                    End If
                                ' This kind has no band below 3.875; every depth from just over
                                ' 2.8125 to under 3.875 uses "_1316Max".
                                Case CommonConstants.MilenixInteriorMullCasingInfo.Extended1316
                                    ' The size is fixed at 13/16" whatever the modify answer, so
                                    ' the pre-#420 answer has no effect on this kind's label.
                                    standardSize = "13/16"""
                                    If jambDepth > 2.8125 And jambDepth < 3.875 Then
                                        ' Example: depths of 3.0 and 3.8 both give
                                        ' "Extended1316_1316Max", and 4.0 gives
                                        ' "Extended1316_1_316Max". Outside these ranges the key
                                        ' stays "Extended1316".
                                        lookupKey &= "_1316Max"
                                    ElseIf jambDepth > 2.8125 And jambDepth < 4.5625 Then
                                        lookupKey &= "_1_316Max"
                                    End If
                                ' The two widest extended kinds take no depth suffix, so their key
                                ' is the bare enum name.
                                Case CommonConstants.MilenixInteriorMullCasingInfo.Extended1_316
                                    standardSize = "1 3/16"""
                                Case CommonConstants.MilenixInteriorMullCasingInfo.Extended1_1116
                                    standardSize = "1 11/16"""
                            End Select
                            ' Example: Standard916 with the modify answer "Yes" and no jamb depth
                            ' gives "Standard (13/16")". Only the display name changes; the
                            ' back-end name stays "Standard", which the copy passes match on.
                            Dim standardAnswer As ExtensibleMullAnswer = casingQuestion.Answers("Standard")
                            If standardAnswer IsNot Nothing Then
                                ' The label is rebuilt from BackendName on every run, so the
                                ' bracketed size never piles up across runs. A casing kind outside
                                ' the Select Case gives "Standard ()".
                                standardAnswer.DisplayName = standardAnswer.BackendName & " (" & standardSize & ")"
                            End If
                            If lookupKey <> "" Then
                                ' This walks every answer after HideAllAnswers; "Standard" is
                                ' always shown again.
                                For Each answer As ExtensibleMullAnswer In casingQuestion.Answers
                                    ' "Standard" is matched first, so it shows whatever
                                    ' standardSize or the table would say. Contains("Yes") is true
                                    ' for both "Yes" and "Yes, Pre-#420 Options". For any other
                                    ' non-empty modify answer the table is never consulted, and
                                    ' "Standard" is the only answer left visible.
                                    If answer.BackendName = "Standard" Then
                                        answer.Visible = True
                                    ElseIf answer.BackendName <> standardSize And modifyMullCasing.Contains("Yes") Then
                                        ' Table "328" is keyed by the casing key and the answer's
                                        ' back-end name. Only the exact text "True" shows the
                                        ' answer, so a missing row or any other value keeps it
                                        ' hidden.
                                        Dim lookupValue As String = CommonConstants.PK_LookupAttribute(subMullGroup.WIDs(0), "328", lookupKey, answer.BackendName, "-")
                                        If lookupValue = "True" Then
                                            ' Only visibility changes here. The current answer is
                                            ' not cleared, so a selection the table hides is still
                                            ' current when the calls below run.
                                            answer.Visible = True
                                        End If
                                    End If
                                Next
                            End If
                        Else
                            casingQuestion.Visible = False
                            Dim defaultAnswer As ExtensibleMullAnswer = casingQuestion.Answers("Standard")
                            ' This removes the bracketed size added in the series branch, so a
                            ' group that stops matching the series shows plain "Standard" again.
                            If defaultAnswer IsNot Nothing AndAlso defaultAnswer.DisplayName <> defaultAnswer.BackendName Then
                                defaultAnswer.DisplayName = defaultAnswer.BackendName
                            End If
                        End If
                        ' Only the exact answer "Yes" marks 9/16" as internal and gives it the
                        ' internal icon. "Yes, Pre-#420 Options" and every other answer restore
                        ' the default image.
                        If modifyMullCasing = "Yes" Then
                            ' The back-end name is added even when the question has no 9/16"
                            ' answer. The list goes to ValidateInternalAnswers either way.
                            internalAnswers.Add("9/16""")
                            If casingQuestion.Answers("9/16""") IsNot Nothing Then
                                ' The icon is set whether or not the lookup left 9/16" visible, so
                                ' a hidden 9/16" answer still carries it.
                                casingQuestion.Answers("9/16""").HelpImage = "QA\Milenix\Images\General\InternalIcon.jpg"
                            End If
                        ElseIf casingQuestion.Answers("9/16""") IsNot Nothing Then
                            ' Because the image is reset for every other modify answer, moving
                            ' away from "Yes" clears the internal icon on the next run.
                            casingQuestion.Answers("9/16""").HelpImage = "QA\Milenix\Images\General\DefaultImage.gif"
                        End If
                        ' Internal answers are checked against the window group of the first
                        ' window, the same group for every mull.
                        CSSharedFunctions.ValidateInternalAnswers(mull, SourceWrap.Windows(0).ParentWindowset.ParentWindowGroup, casingQuestion, internalAnswers)
                        ' Validation follows filtering, so it sees the answers just hidden or
                        ' shown, and the copy pass below works on the validated selection.
                        MullExtensibleQAFiltering_ValidateQuestion(casingQuestion)
                    End If
                Next

                ' Second copy pass. It runs after filtering and validation, and every answered
                ' casing question acts as a source. Mulls are swept in list order, and each source
                ' overwrites all matching targets, which then pass the same answer on. When every
                ' matching mull offers the same back-end names, the first mull in the list with an
                ' answer sets the answer for its whole casing kind.
                For Each sourceMull As Mull In subMullGroup.Mulls
                    Dim sourceQuestion As ExtensibleMullQuestion = sourceMull.QuestionsForSelectedOption("Interior Mull Casing")
                    ' Here the -99 mark is neither read nor changed. As in the first pass, the
                    ' source's current answer need not be visible, so an answer hidden by the
                    ' filtering just above can still be spread.
                    If sourceQuestion IsNot Nothing AndAlso sourceQuestion.CurrentAnswer IsNot Nothing Then
                        For Each targetMull As Mull In subMullGroup.Mulls
                            ' Example: mulls A, B and C of one kind answer X, Y and Y, and B does
                            ' not offer X. A's turn sets C to X while B keeps Y. B's turn then
                            ' sets C back to Y, so C ends with Y although A comes first.
                            If mullCasingInfo(sourceMull) = mullCasingInfo(targetMull) Then
                                For Each targetQuestion As ExtensibleMullQuestion In targetMull.Questions
                                    If targetQuestion.BackendName = "Interior Mull Casing" And targetQuestion IsNot sourceQuestion AndAlso sourceQuestion.CurrentAnswer IsNot Nothing AndAlso targetQuestion.Answers(sourceQuestion.CurrentAnswerBackendName) IsNot Nothing Then
                                        ' As in the first pass, the target's own answer object is
                                        ' taken by back-end name. A target that lacks that name
                                        ' keeps its current answer.
                                        targetQuestion.CurrentAnswer = targetQuestion.Answers(sourceQuestion.CurrentAnswerBackendName)
                                        targetQuestion.AnsweredBy = sourceQuestion.AnsweredBy
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next

                ' Third step, per mull: the mull kit, stiffener, stiffener hardware and
                ' casing/cover questions. Each is reset to hidden, with all answers shown, before
                ' its rules run.
                For Each mull As Mull In subMullGroup.Mulls
                    ' A mull with no selected option counts as not steel stiffener.
                    Dim isSteelStiffener As Boolean = mull.SelectedMullOption IsNot Nothing AndAlso mull.SelectedMullOption.BackendName = "Steel Stiffener"
                    ' When the selected option lacks this question, the answer read below stays
                    ' empty, and the stiffener, hardware and casing/cover questions stay hidden.
                    Dim mullKitQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Include Mull Kit For This Mull")
                    ' When the kit question exists it is reset, labelled and validated on every
                    ' run, even when the unit type is not "Mull Kit". A change of unit type
                    ' therefore hides it on the next run.
                    If mullKitQuestion IsNot Nothing Then
                        mullKitQuestion.Visible = False
                        mullKitQuestion.Answers.ShowAllAnswers()
                        mullKitQuestion.DisplayName = mull.VisualIndicator & ", " & mullKitQuestion.BackendName
                        mullKitQuestion.CommonDescriptor = mull.VisualIndicator & "," & mullKitQuestion.BackendName
                        ' The kit question is shown only when the unit type, or the replacement
                        ' item for field service, is exactly "Mull Kit". "Specify" is offered only
                        ' on steel stiffener mulls.
                        If unitType = "Mull Kit" Then
                            mullKitQuestion.Visible = True
                            If Not isSteelStiffener Then
                                ' Hiding "Specify" here agrees with the isSteelStiffener tests
                                ' below. A mull that is not steel stiffener can never reach the
                                ' three questions that follow, whatever its kit answer.
                                mullKitQuestion.Answers.SetVisible(False, "Specify")
                            End If
                        End If
                        ' The question is validated before its answer is read, so the three
                        ' questions after it depend on the validated answer.
                        MullExtensibleQAFiltering_ValidateQuestion(mullKitQuestion)
                    End If
                    ' The kit answer is reset for each mull, so one mull's "Specify" never opens
                    ' the questions of the next mull.
                    Dim mullKitAnswer As String = ""
                    ' A hidden question, or a hidden current answer, counts as no answer. The
                    ' stiffener, hardware and casing/cover questions therefore stay hidden unless
                    ' "Specify" is both selected and visible.
                    If mullKitQuestion IsNot Nothing AndAlso mullKitQuestion.Visible AndAlso mullKitQuestion.CurrentAnswer IsNot Nothing AndAlso mullKitQuestion.CurrentAnswer.Visible Then
                        ' The back-end name is read here, whereas the rating step further down
                        ' compares display names.
                        mullKitAnswer = mullKitQuestion.CurrentAnswerBackendName
                    End If
                    ' Each of the three dependent questions is looked up on the selected option on
                    ' its own. An absent one is skipped, and the others still run.
                    Dim stiffenerQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Include Steel Stiffener")
                    If stiffenerQuestion IsNot Nothing Then
                        stiffenerQuestion.Visible = False
                        stiffenerQuestion.Answers.ShowAllAnswers()
                        stiffenerQuestion.DisplayName = mull.VisualIndicator & ", " & stiffenerQuestion.BackendName
                        stiffenerQuestion.CommonDescriptor = mull.VisualIndicator & "," & stiffenerQuestion.BackendName
                        ' This is shown only when the kit answer is "Specify" on a steel stiffener
                        ' mull. "Yes" is offered only on horizontal mulls.
                        If mullKitAnswer = "Specify" And isSteelStiffener Then
                            stiffenerQuestion.Visible = True
                            ' Example: a vertical steel stiffener mull with "Specify" sees this
                            ' question with "Yes" hidden, while a horizontal one sees every
                            ' answer.
                            If mull.MullType <> MullTypes.Horizontal Then
                                stiffenerQuestion.Answers.SetVisible(False, "Yes")
                            End If
                        End If
                        ' Validation runs after the answers were filtered, whether or not the
                        ' question was shown.
                        MullExtensibleQAFiltering_ValidateQuestion(stiffenerQuestion)
                    End If
                    Dim stiffenerHardwareQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Include Steel Stiffener Hardware")
                    ' The reset, labelling and show condition match the stiffener question's, so
                    ' the stiffener and hardware questions appear and disappear together.
                    If stiffenerHardwareQuestion IsNot Nothing Then
                        stiffenerHardwareQuestion.Visible = False
                        stiffenerHardwareQuestion.Answers.ShowAllAnswers()
                        stiffenerHardwareQuestion.DisplayName = mull.VisualIndicator & ", " & stiffenerHardwareQuestion.BackendName
                        stiffenerHardwareQuestion.CommonDescriptor = mull.VisualIndicator & "," & stiffenerHardwareQuestion.BackendName
                        ' Same condition as the stiffener question, but all answers stay
                        ' available.
                        If mullKitAnswer = "Specify" And isSteelStiffener Then
                            stiffenerHardwareQuestion.Visible = True
                        End If
                        MullExtensibleQAFiltering_ValidateQuestion(stiffenerHardwareQuestion)
                    End If
                    ' This question adds one input to the shared show condition: the
                    ' wrapping-level ship answer read before the loops.
                    Dim casingCoverQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Include Mull Casing/Cover")
                    If casingCoverQuestion IsNot Nothing Then
                        casingCoverQuestion.Visible = False
                        casingCoverQuestion.Answers.ShowAllAnswers()
                        casingCoverQuestion.DisplayName = mull.VisualIndicator & ", " & casingCoverQuestion.BackendName
                        casingCoverQuestion.CommonDescriptor = mull.VisualIndicator & "," & casingCoverQuestion.BackendName
                        If mullKitAnswer = "Specify" And isSteelStiffener Then
                            casingCoverQuestion.Visible = True
                            ' "Yes" is hidden on non-horizontal mulls unless "Ship Factory Mulled,
                            ' Mull Covers Loose" has an answer other than "No". An empty answer
                            ' counts as "No".
                            If Not mull.MullType = MullTypes.Horizontal And (shipFactoryMulled = "No" Or shipFactoryMulled = "") Then
                                ' Example: a vertical mull keeps "Yes" visible when the ship
                                ' answer is "Yes", and hides it when the answer is "No" or
                                ' missing. Horizontal mulls keep it in every case.
                                casingCoverQuestion.Answers.SetVisible(False, "Yes")
                            End If
                        End If
                        MullExtensibleQAFiltering_ValidateQuestion(casingCoverQuestion)
                    End If
                Next

                ' Fourth step, per mull: fill the rating fields from the "Rating and Certification
                ' Info" text, then show and lock them or hide them, according to the display and
                ' manual-entry answers. Nothing here runs when the mull has no "Display Current
                ' Mull PG Rating Info." question.
                For Each mull As Mull In subMullGroup.Mulls
                    ' These six questions are looked up once per mull, before any visibility
                    ' change. The rating fields further down are looked up by name each time they
                    ' are used.
                    Dim displayRatingQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Display Current Mull PG Rating Info.")
                    Dim manualRatingQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Manually Enter Rating Info.")
                    Dim approvalQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Manually Entered Rating Info. Approval")
                    Dim approvedByQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Manually Entered Rating Info. Approved By")
                    Dim approvalCommentsQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Manually Entered Rating Info. Approval Comments")
                    Dim performanceNotesQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Performance Notes")
                    If displayRatingQuestion IsNot Nothing Then
                        ' This method only ever turns the display question on, and only for
                        ' authorized performance-info overrides; otherwise its visibility is left
                        ' as it was.
                        If CSSharedFunctions.CC_IsAuthPerformanceInfoOverride(CType(subMullGroup.WIDs(0), Window)) Then
                            ' Example: with the override, a display question hidden by an earlier
                            ' run is shown again here. Without it, that question stays hidden, and
                            ' its answer reads as empty below.
                            displayRatingQuestion.Visible = True
                        End If
                        ' displayRating stays empty unless the question is visible, whether it was
                        ' made visible just above or left visible from an earlier run.
                        Dim displayRating As String = ""
                        ' The answer is compared by display name, not back-end name, and only when
                        ' both the question and the answer are visible.
                        If displayRatingQuestion.Visible AndAlso displayRatingQuestion.CurrentAnswer IsNot Nothing AndAlso displayRatingQuestion.CurrentAnswer.Visible Then
                            ' Example: a visible question whose current answer is hidden leaves
                            ' displayRating empty. The mull then falls into the branch that hides
                            ' every rating field.
                            displayRating = displayRatingQuestion.CurrentAnswer.DisplayName
                        End If
                        Dim ratingInfo As String = ""
                        Dim ratingInfoQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Rating and Certification Info")
                        ' Only CurrentStringValue is read. The rating text question's own
                        ' visibility plays no part, so a hidden rating text still fills the
                        ' fields.
                        If ratingInfoQuestion IsNot Nothing AndAlso ratingInfoQuestion.CurrentStringValue IsNot Nothing Then
                            ' A value of only spaces is not treated as empty. It splits into one
                            ' part, so no field is filled.
                            ratingInfo = ratingInfoQuestion.CurrentStringValue.ToString()
                        End If
                        ' A missing or empty rating text becomes a run of "N/A" values longer than
                        ' the 26 positions read below, so every field shows "N/A".
                        If ratingInfo = "" Then
                            ratingInfo = "N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A,N/A"
                        End If
                        ' Positions are fixed:
                        Dim ratingValues As String() = Split(ratingInfo, ",")
                        ' Positions 0 to 24 are written only when the split yields a part beyond
                        ' them; position 25 is written when UBound reaches 25. Example: a text of
                        ' 10 parts (UBound 9) fills positions 0 to 8, and the field for position 9
                        ' keeps its earlier value. A text with no comma fills nothing. Any field
                        ' not written keeps whatever it held before. Written values are trimmed.
                        If UBound(ratingValues) > 0 Then
                            ' Position 0, written once the text has at least 2 parts. Example:
                            ' "T1,X,Y" has UBound 2, so this field gets "T1", the next gets "X",
                            ' and "Y" at position 2 is not written.
                            Dim testNoQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("R&D Test No.")
                            If testNoQuestion IsNot Nothing Then
                                testNoQuestion.CurrentStringValue = Trim(ratingValues(0))
                            End If
                        End If
                        If UBound(ratingValues) > 1 Then
                            ' Position 1, needing at least 3 parts. Values are written before the
                            ' display answer is tested, so every field is filled whether or not it
                            ' ends up shown.
                            Dim a440_08Question As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08")
                            If a440_08Question IsNot Nothing Then
                                a440_08Question.CurrentStringValue = Trim(ratingValues(1))
                            End If
                        End If
                        If UBound(ratingValues) > 2 Then
                            ' Position 2, needing at least 4 parts. The display branch shows and
                            ' locks this field with no metric test.
                            Dim astmQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("ASTM E 1886/1996")
                            If astmQuestion IsNot Nothing Then
                                astmQuestion.CurrentStringValue = Trim(ratingValues(2))
                            End If
                        End If
                        If UBound(ratingValues) > 3 Then
                            ' Position 3, needing 5 parts. Spaces around each comma are dropped by
                            ' Trim before the value is stored.
                            Dim testReportQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Test Report No.")
                            If testReportQuestion IsNot Nothing Then
                                testReportQuestion.CurrentStringValue = Trim(ratingValues(3))
                            End If
                        End If
                        If UBound(ratingValues) > 4 Then
                            ' Position 4, needing 6 parts.
                            Dim hallmarkQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Hallmark No.")
                            If hallmarkQuestion IsNot Nothing Then
                                hallmarkQuestion.CurrentStringValue = Trim(ratingValues(4))
                            End If
                        End If
                        If UBound(ratingValues) > 5 Then
                            ' Position 5, needing 7 parts.
                            Dim floridaQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Florida Approval No.")
                            If floridaQuestion IsNot Nothing Then
                                floridaQuestion.CurrentStringValue = Trim(ratingValues(5))
                            End If
                        End If
                        If UBound(ratingValues) > 6 Then
                            ' Position 6, needing 8 parts.
                            Dim texasQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Texas Dept. of Insurance No.")
                            If texasQuestion IsNot Nothing Then
                                texasQuestion.CurrentStringValue = Trim(ratingValues(6))
                            End If
                        End If
                        If UBound(ratingValues) > 7 Then
                            ' Position 7, needing 9 parts. A 9-part text fills exactly positions 0
                            ' to 7.
                            Dim miamiDadeQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Miami-Dade Approval No.")
                            If miamiDadeQuestion IsNot Nothing Then
                                miamiDadeQuestion.CurrentStringValue = Trim(ratingValues(7))
                            End If
                        End If
                        If UBound(ratingValues) > 8 Then
                            ' Position 8 is a metric field, needing 10 parts. It is written for
                            ' every unit; isMetric affects only whether it is shown or hidden
                            ' later.
                            Dim positiveDpMetricQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating (metric)")
                            If positiveDpMetricQuestion IsNot Nothing Then
                                positiveDpMetricQuestion.CurrentStringValue = Trim(ratingValues(8))
                            End If
                        End If
                        If UBound(ratingValues) > 9 Then
                            ' Position 9, needing 11 parts. The matching non-metric negative DP
                            ' field has no position and is never written here.
                            Dim negativeDpMetricQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating (metric)")
                            If negativeDpMetricQuestion IsNot Nothing Then
                                negativeDpMetricQuestion.CurrentStringValue = Trim(ratingValues(9))
                            End If
                        End If
                        If UBound(ratingValues) > 10 Then
                            ' Position 10, needing 12 parts. This metric field is filled whatever
                            ' isMetric says.
                            Dim a440_08MetricQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)")
                            If a440_08MetricQuestion IsNot Nothing Then
                                a440_08MetricQuestion.CurrentStringValue = Trim(ratingValues(10))
                            End If
                        End If
                        If UBound(ratingValues) > 11 Then
                            ' Position 11, needing 13 parts. This is the metric counterpart of the
                            ' field at position 20.
                            Dim waterMetricQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure (metric)")
                            If waterMetricQuestion IsNot Nothing Then
                                waterMetricQuestion.CurrentStringValue = Trim(ratingValues(11))
                            End If
                        End If
                        If UBound(ratingValues) > 12 Then
                            ' Position 12, needing 14 parts. Its visibility is gated by isMetric
                            ' in both the display and hiding branches, although its name has no
                            ' "(metric)".
                            Dim canadianAirQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Canadian Air Infiltration/Exfiltration")
                            If canadianAirQuestion IsNot Nothing Then
                                canadianAirQuestion.CurrentStringValue = Trim(ratingValues(12))
                            End If
                        End If
                        If UBound(ratingValues) > 13 Then
                            ' Position 13, needing 15 parts. The three related questions at
                            ' positions 1, 13 and 14 are not adjacent in the text.
                            Dim a440_11Question As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11")
                            If a440_11Question IsNot Nothing Then
                                a440_11Question.CurrentStringValue = Trim(ratingValues(13))
                            End If
                        End If
                        If UBound(ratingValues) > 14 Then
                            ' Position 14, needing 16 parts.
                            Dim a440_17Question As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17")
                            If a440_17Question IsNot Nothing Then
                                a440_17Question.CurrentStringValue = Trim(ratingValues(14))
                            End If
                        End If
                        If UBound(ratingValues) > 15 Then
                            ' Position 15, needing 17 parts.
                            Dim s1_09Question As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("CSA A440 S1-09")
                            If s1_09Question IsNot Nothing Then
                                s1_09Question.CurrentStringValue = Trim(ratingValues(15))
                            End If
                        End If
                        If UBound(ratingValues) > 16 Then
                            ' Position 16, needing 18 parts.
                            Dim s1_17Question As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("CSA A440 S1-17")
                            If s1_17Question IsNot Nothing Then
                                s1_17Question.CurrentStringValue = Trim(ratingValues(16))
                            End If
                        End If
                        If UBound(ratingValues) > 17 Then
                            ' Position 17, needing 19 parts. Positions 17 to 19 fill three
                            ' consecutive questions.
                            Dim tas201Question As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("TAS 201-94")
                            If tas201Question IsNot Nothing Then
                                tas201Question.CurrentStringValue = Trim(ratingValues(17))
                            End If
                        End If
                        If UBound(ratingValues) > 18 Then
                            ' Position 18, needing 20 parts.
                            Dim tas202Question As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("TAS 202-94")
                            If tas202Question IsNot Nothing Then
                                tas202Question.CurrentStringValue = Trim(ratingValues(18))
                            End If
                        End If
                        If UBound(ratingValues) > 19 Then
                            ' Position 19, needing 21 parts.
                            Dim tas203Question As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("TAS 203-94")
                            If tas203Question IsNot Nothing Then
                                tas203Question.CurrentStringValue = Trim(ratingValues(19))
                            End If
                        End If
                        If UBound(ratingValues) > 20 Then
                            ' Position 20, needing 22 parts. Its metric counterpart sits much
                            ' earlier, at position 11.
                            Dim waterQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure")
                            If waterQuestion IsNot Nothing Then
                                waterQuestion.CurrentStringValue = Trim(ratingValues(20))
                            End If
                        End If
                        If UBound(ratingValues) > 21 Then
                            ' Position 21, needing 23 parts. This overall field is filled, but the
                            ' plain "Current Calculated PG Rating" has no position.
                            Dim overallPgQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Current Calculated Overall PG Rating")
                            If overallPgQuestion IsNot Nothing Then
                                overallPgQuestion.CurrentStringValue = Trim(ratingValues(21))
                            End If
                        End If
                        If UBound(ratingValues) > 22 Then
                            ' Position 22, needing 24 parts. It is filled for every mull, but the
                            ' display branch shows it only with the authorized override.
                            Dim airInfiltrationQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("Air Infiltration")
                            If airInfiltrationQuestion IsNot Nothing Then
                                airInfiltrationQuestion.CurrentStringValue = Trim(ratingValues(22))
                            End If
                        End If
                        If UBound(ratingValues) > 23 Then
                            ' Position 23, needing 25 parts. This is a metric field.
                            Dim a440_17MetricQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)")
                            If a440_17MetricQuestion IsNot Nothing Then
                                a440_17MetricQuestion.CurrentStringValue = Trim(ratingValues(23))
                            End If
                        End If
                        If UBound(ratingValues) > 24 Then
                            ' Position 24, needing 26 parts, the same count that fills position 25
                            ' next. Example: a 25-part text fills positions 0 to 23 and leaves 24
                            ' and 25 as they were.
                            Dim a440_11MetricQuestion As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)")
                            If a440_11MetricQuestion IsNot Nothing Then
                                a440_11MetricQuestion.CurrentStringValue = Trim(ratingValues(24))
                            End If
                        End If
                        If UBound(ratingValues) >= 25 Then
                            ' Position 25 is the last one read. Parts beyond the 26th, such as the
                            ' surplus "N/A" values of the default text, are ignored.
                            Dim s1_19Question As ExtensibleMullQuestion = mull.QuestionsForSelectedOption("CSA A440 S1-19")
                            If s1_19Question IsNot Nothing Then
                                s1_19Question.CurrentStringValue = Trim(ratingValues(25))
                            End If
                        End If

                        ' This branch shows and locks the read-only rating fields. "Current
                        ' Calculated PG Rating" and the positive and negative DP ratings without
                        ' "(metric)" are shown here but are not filled from the rating text.
                        ' Metric fields are touched only when isMetric.
                        If displayRating = "Yes" Then
                            ' Both conditions must hold. Without the override, the manual-entry
                            ' question keeps its earlier visibility. Only the branch for a display
                            ' answer other than "Yes" turns it off, so once hidden it stays hidden
                            ' and manual entry reads as off.
                            If CSSharedFunctions.CC_IsAuthPerformanceInfoOverride(CType(subMullGroup.WIDs(0), Window)) AndAlso mull.QuestionsForSelectedOption("Manually Enter Rating Info.") IsNot Nothing Then
                                ' This must run before the manual-entry answer is read further
                                ' down, because that read requires the question to be visible. The
                                ' question is offered only to authorized performance-info
                                ' overrides.
                                mull.QuestionsForSelectedOption("Manually Enter Rating Info.").Visible = True
                            End If
                            If mull.QuestionsForSelectedOption("Current Calculated PG Rating") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Current Calculated PG Rating").Visible = True
                                ' Locked is set here, but the final pass of this method resets it
                                ' for any drop-down or graphical question among these fields.
                                mull.QuestionsForSelectedOption("Current Calculated PG Rating").Locked = True
                                ' Locked and CommonLocked are set as a pair on every read-only
                                ' field in this branch. The "*" counterparts shown further down
                                ' receive neither.
                                mull.QuestionsForSelectedOption("Current Calculated PG Rating").CommonLocked = CommonLock.None
                            End If
                            If mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating").Visible = True
                                mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating").Locked = True
                                mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating").CommonLocked = CommonLock.None
                            End If
                            If mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating").Visible = True
                                mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating").Locked = True
                                mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating").CommonLocked = CommonLock.None
                            End If
                            ' With isMetric false, the metric DP fields are left alone here and
                            ' keep any earlier visibility, although positions 8 and 9 were written
                            ' into them above.
                            If isMetric Then
                                If mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating (metric)") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating (metric)").Visible = True
                                    mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating (metric)").Locked = True
                                    mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating (metric)").CommonLocked = CommonLock.None
                                End If
                                If mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating (metric)") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating (metric)").Visible = True
                                    mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating (metric)").Locked = True
                                    mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating (metric)").CommonLocked = CommonLock.None
                                End If
                            End If
                            ' Overall PG is filled from position 21, and it is shown and locked
                            ' for metric and non-metric units alike.
                            If mull.QuestionsForSelectedOption("Current Calculated Overall PG Rating") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Current Calculated Overall PG Rating").Visible = True
                                mull.QuestionsForSelectedOption("Current Calculated Overall PG Rating").Locked = True
                                mull.QuestionsForSelectedOption("Current Calculated Overall PG Rating").CommonLocked = CommonLock.None
                            End If
                            ' Filled from position 0, the first part of the rating text.
                            If mull.QuestionsForSelectedOption("R&D Test No.") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("R&D Test No.").Visible = True
                                mull.QuestionsForSelectedOption("R&D Test No.").Locked = True
                                mull.QuestionsForSelectedOption("R&D Test No.").CommonLocked = CommonLock.None
                            End If
                            ' This field and the next two are filled from positions 14, 13 and 1
                            ' in turn.
                            If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17").Visible = True
                                mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17").Locked = True
                                mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17").CommonLocked = CommonLock.None
                            End If
                            If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11").Visible = True
                                mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11").Locked = True
                                mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11").CommonLocked = CommonLock.None
                            End If
                            If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08").Visible = True
                                mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08").Locked = True
                                mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08").CommonLocked = CommonLock.None
                            End If
                            If isMetric Then
                                ' This field and the next two metric fields come from positions
                                ' 23, 24 and 10.
                                If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)").Visible = True
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)").Locked = True
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)").CommonLocked = CommonLock.None
                                End If
                                If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)").Visible = True
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)").Locked = True
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)").CommonLocked = CommonLock.None
                                End If
                                If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)").Visible = True
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)").Locked = True
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)").CommonLocked = CommonLock.None
                                End If
                            End If
                            ' Filled from position 25. It shows a rating-text value only when the
                            ' text had at least 26 parts; otherwise it shows what it already held.
                            If mull.QuestionsForSelectedOption("CSA A440 S1-19") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("CSA A440 S1-19").Visible = True
                                mull.QuestionsForSelectedOption("CSA A440 S1-19").Locked = True
                                mull.QuestionsForSelectedOption("CSA A440 S1-19").CommonLocked = CommonLock.None
                            End If
                            ' This field and the next come from positions 16 and 15.
                            If mull.QuestionsForSelectedOption("CSA A440 S1-17") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("CSA A440 S1-17").Visible = True
                                mull.QuestionsForSelectedOption("CSA A440 S1-17").Locked = True
                                mull.QuestionsForSelectedOption("CSA A440 S1-17").CommonLocked = CommonLock.None
                            End If
                            If mull.QuestionsForSelectedOption("CSA A440 S1-09") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("CSA A440 S1-09").Visible = True
                                mull.QuestionsForSelectedOption("CSA A440 S1-09").Locked = True
                                mull.QuestionsForSelectedOption("CSA A440 S1-09").CommonLocked = CommonLock.None
                            End If
                            ' Filled from position 2.
                            If mull.QuestionsForSelectedOption("ASTM E 1886/1996") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("ASTM E 1886/1996").Visible = True
                                mull.QuestionsForSelectedOption("ASTM E 1886/1996").Locked = True
                                mull.QuestionsForSelectedOption("ASTM E 1886/1996").CommonLocked = CommonLock.None
                            End If
                            ' These three fields come from positions 17, 18 and 19 in order.
                            If mull.QuestionsForSelectedOption("TAS 201-94") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("TAS 201-94").Visible = True
                                mull.QuestionsForSelectedOption("TAS 201-94").Locked = True
                                mull.QuestionsForSelectedOption("TAS 201-94").CommonLocked = CommonLock.None
                            End If
                            If mull.QuestionsForSelectedOption("TAS 202-94") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("TAS 202-94").Visible = True
                                mull.QuestionsForSelectedOption("TAS 202-94").Locked = True
                                mull.QuestionsForSelectedOption("TAS 202-94").CommonLocked = CommonLock.None
                            End If
                            If mull.QuestionsForSelectedOption("TAS 203-94") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("TAS 203-94").Visible = True
                                mull.QuestionsForSelectedOption("TAS 203-94").Locked = True
                                mull.QuestionsForSelectedOption("TAS 203-94").CommonLocked = CommonLock.None
                            End If
                            ' The five fields from here on come from positions 3 to 7 in order.
                            If mull.QuestionsForSelectedOption("Test Report No.") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Test Report No.").Visible = True
                                mull.QuestionsForSelectedOption("Test Report No.").Locked = True
                                mull.QuestionsForSelectedOption("Test Report No.").CommonLocked = CommonLock.None
                            End If
                            If mull.QuestionsForSelectedOption("Hallmark No.") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Hallmark No.").Visible = True
                                mull.QuestionsForSelectedOption("Hallmark No.").Locked = True
                                mull.QuestionsForSelectedOption("Hallmark No.").CommonLocked = CommonLock.None
                            End If
                            If mull.QuestionsForSelectedOption("Florida Approval No.") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Florida Approval No.").Visible = True
                                mull.QuestionsForSelectedOption("Florida Approval No.").Locked = True
                                mull.QuestionsForSelectedOption("Florida Approval No.").CommonLocked = CommonLock.None
                            End If
                            If mull.QuestionsForSelectedOption("Texas Dept. of Insurance No.") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Texas Dept. of Insurance No.").Visible = True
                                mull.QuestionsForSelectedOption("Texas Dept. of Insurance No.").Locked = True
                                mull.QuestionsForSelectedOption("Texas Dept. of Insurance No.").CommonLocked = CommonLock.None
                            End If
                            If mull.QuestionsForSelectedOption("Miami-Dade Approval No.") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Miami-Dade Approval No.").Visible = True
                                mull.QuestionsForSelectedOption("Miami-Dade Approval No.").Locked = True
                                mull.QuestionsForSelectedOption("Miami-Dade Approval No.").CommonLocked = CommonLock.None
                            End If
                            ' Filled from position 20. Its metric counterpart is shown further
                            ' down only when isMetric.
                            If mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure").Visible = True
                                mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure").Locked = True
                                mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure").CommonLocked = CommonLock.None
                            End If
                            ' Unlike the other fields, Air Infiltration also needs the authorized
                            ' override; without it, the field keeps its earlier visibility. The
                            ' Canadian air field below needs only isMetric.
                            If mull.QuestionsForSelectedOption("Air Infiltration") IsNot Nothing And CSSharedFunctions.CC_IsAuthPerformanceInfoOverride(CType(subMullGroup.WIDs(0), Window)) Then
                                ' With the override, the field filled from position 22 is shown
                                ' and locked like the rest.
                                mull.QuestionsForSelectedOption("Air Infiltration").Visible = True
                                mull.QuestionsForSelectedOption("Air Infiltration").Locked = True
                                mull.QuestionsForSelectedOption("Air Infiltration").CommonLocked = CommonLock.None
                            End If
                            ' The metric water field (position 11) and the air field (position 12)
                            ' are both shown only for metric units.
                            If isMetric Then
                                If mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure (metric)") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure (metric)").Visible = True
                                    mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure (metric)").Locked = True
                                    mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure (metric)").CommonLocked = CommonLock.None
                                End If
                                If mull.QuestionsForSelectedOption("Canadian Air Infiltration/Exfiltration") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Canadian Air Infiltration/Exfiltration").Visible = True
                                    mull.QuestionsForSelectedOption("Canadian Air Infiltration/Exfiltration").Locked = True
                                    mull.QuestionsForSelectedOption("Canadian Air Infiltration/Exfiltration").CommonLocked = CommonLock.None
                                End If
                            End If
                            ' The answer is compared by display name. It can be "Yes" only when
                            ' the question is visible, which needs either the override now or
                            ' visibility left from an earlier run.
                            Dim manualRating As String = ""
                            If manualRatingQuestion IsNot Nothing AndAlso manualRatingQuestion.Visible AndAlso manualRatingQuestion.CurrentAnswer IsNot Nothing AndAlso manualRatingQuestion.CurrentAnswer.Visible Then
                                manualRating = manualRatingQuestion.CurrentAnswer.DisplayName
                            End If
                            ' Manual entry shows the "*" fields beside the locked ones; they are
                            ' only made visible here, never locked. This method never shows the
                            ' approval questions, it only hides them.
                            If manualRating = "Yes" Then
                                If mull.QuestionsForSelectedOption("Performance Notes") IsNot Nothing Then
                                    ' This is made visible before performanceNotesQuestion is read
                                    ' below, because that read requires the question to be
                                    ' visible.
                                    mull.QuestionsForSelectedOption("Performance Notes").Visible = True
                                End If
                                Dim performanceNotes As String = ""
                                ' Like the other answer reads here, this compares display names,
                                ' so "Other" must equal the answer's display text.
                                If performanceNotesQuestion IsNot Nothing AndAlso performanceNotesQuestion.Visible AndAlso performanceNotesQuestion.CurrentAnswer IsNot Nothing AndAlso performanceNotesQuestion.CurrentAnswer.Visible Then
                                    performanceNotes = performanceNotesQuestion.CurrentAnswer.DisplayName
                                End If
                                ' The description is shown only for the "Other" note. It is not
                                ' hidden here for other notes; it is hidden only in the branches
                                ' where manual entry or display is off.
                                If performanceNotes = "Other" AndAlso mull.QuestionsForSelectedOption("Other Performance Notes Description") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Other Performance Notes Description").Visible = True
                                End If
                                ' Each "*" field pairs with a locked field shown above. None of
                                ' them is written from the rating text, so each shows whatever
                                ' value it already holds.
                                If mull.QuestionsForSelectedOption("Current Calculated PG Rating *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Current Calculated PG Rating *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating *").Visible = True
                                End If
                                ' The metric "*" fields use the same isMetric gate as their locked
                                ' counterparts.
                                If isMetric Then
                                    If mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating (metric) *") IsNot Nothing Then
                                        mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating (metric) *").Visible = True
                                    End If
                                    If mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating (metric) *") IsNot Nothing Then
                                        mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating (metric) *").Visible = True
                                    End If
                                End If
                                If mull.QuestionsForSelectedOption("Current Calculated Overall PG Rating *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Current Calculated Overall PG Rating *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("R&D Test No. *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("R&D Test No. *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 *").Visible = True
                                End If
                                If isMetric Then
                                    If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric) *") IsNot Nothing Then
                                        mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric) *").Visible = True
                                    End If
                                    If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric) *") IsNot Nothing Then
                                        mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric) *").Visible = True
                                    End If
                                    If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric) *") IsNot Nothing Then
                                        mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric) *").Visible = True
                                    End If
                                End If
                                If mull.QuestionsForSelectedOption("ASTM E 1886/1996 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("ASTM E 1886/1996 *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("CSA A440 S1-19 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("CSA A440 S1-19 *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("CSA A440 S1-17 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("CSA A440 S1-17 *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("CSA A440 S1-09 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("CSA A440 S1-09 *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("TAS 201-94 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("TAS 201-94 *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("TAS 202-94 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("TAS 202-94 *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("TAS 203-94 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("TAS 203-94 *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("Test Report No. *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Test Report No. *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("Hallmark No. *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Hallmark No. *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("Florida Approval No. *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Florida Approval No. *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("Texas Dept. of Insurance No. *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Texas Dept. of Insurance No. *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("Miami-Dade Approval No. *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Miami-Dade Approval No. *").Visible = True
                                End If
                                If mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure *").Visible = True
                                End If
                                ' "Air Infiltration *" is shown without the override test that its
                                ' locked counterpart needs. Example: without the override, manual
                                ' entry shows this field while the locked one keeps its earlier
                                ' visibility.
                                If mull.QuestionsForSelectedOption("Air Infiltration *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Air Infiltration *").Visible = True
                                End If
                                ' These two "*" fields are shown only for metric units, matching
                                ' the gate on their locked counterparts.
                                If isMetric Then
                                    If mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure (metric) *") IsNot Nothing Then
                                        mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure (metric) *").Visible = True
                                    End If
                                    If mull.QuestionsForSelectedOption("Canadian Air Infiltration/Exfiltration *") IsNot Nothing Then
                                        mull.QuestionsForSelectedOption("Canadian Air Infiltration/Exfiltration *").Visible = True
                                    End If
                                End If
                            Else
                                ' Manual entry is off here: the approval questions, the notes and
                                ' every "*" field are hidden, while the read-only fields shown
                                ' above stay visible. Metric "*" fields are hidden only when
                                ' isMetric, so for non-metric units they keep whatever visibility
                                ' they had.
                                If approvalQuestion IsNot Nothing Then
                                    approvalQuestion.Visible = False
                                End If
                                If approvedByQuestion IsNot Nothing Then
                                    approvedByQuestion.Visible = False
                                End If
                                If approvalCommentsQuestion IsNot Nothing Then
                                    approvalCommentsQuestion.Visible = False
                                End If
                                ' The notes and the "Other" description are hidden together, so
                                ' turning manual entry off hides a description that the manual
                                ' branch showed.
                                If mull.QuestionsForSelectedOption("Performance Notes") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Performance Notes").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("Other Performance Notes Description") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Other Performance Notes Description").Visible = False
                                End If
                                ' The "*" fields hidden from here on are the same set the manual
                                ' branch shows, including "Air Infiltration *".
                                If mull.QuestionsForSelectedOption("Current Calculated PG Rating *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Current Calculated PG Rating *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating *").Visible = False
                                End If
                                ' For non-metric units these two "*" fields keep whatever
                                ' visibility they had.
                                If isMetric Then
                                    If mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating (metric) *") IsNot Nothing Then
                                        mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating (metric) *").Visible = False
                                    End If
                                    If mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating (metric) *") IsNot Nothing Then
                                        mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating (metric) *").Visible = False
                                    End If
                                End If
                                If mull.QuestionsForSelectedOption("Current Calculated Overall PG Rating *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Current Calculated Overall PG Rating *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("R&D Test No. *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("R&D Test No. *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 *").Visible = False
                                End If
                                If isMetric Then
                                    If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric) *") IsNot Nothing Then
                                        mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric) *").Visible = False
                                    End If
                                    If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric) *") IsNot Nothing Then
                                        mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric) *").Visible = False
                                    End If
                                    If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric) *") IsNot Nothing Then
                                        mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric) *").Visible = False
                                    End If
                                End If
                                If mull.QuestionsForSelectedOption("CSA A440 S1-19 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("CSA A440 S1-19 *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("CSA A440 S1-17 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("CSA A440 S1-17 *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("CSA A440 S1-09 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("CSA A440 S1-09 *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("ASTM E 1886/1996 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("ASTM E 1886/1996 *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("TAS 201-94 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("TAS 201-94 *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("TAS 202-94 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("TAS 202-94 *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("TAS 203-94 *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("TAS 203-94 *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("Test Report No. *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Test Report No. *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("Hallmark No. *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Hallmark No. *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("Florida Approval No. *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Florida Approval No. *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("Texas Dept. of Insurance No. *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Texas Dept. of Insurance No. *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("Miami-Dade Approval No. *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Miami-Dade Approval No. *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure *").Visible = False
                                End If
                                ' Unlike its locked counterpart, this field is hidden with no
                                ' override test.
                                If mull.QuestionsForSelectedOption("Air Infiltration *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Air Infiltration *").Visible = False
                                End If
                                If isMetric Then
                                    If mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure (metric) *") IsNot Nothing Then
                                        mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure (metric) *").Visible = False
                                    End If
                                    If mull.QuestionsForSelectedOption("Canadian Air Infiltration/Exfiltration *") IsNot Nothing Then
                                        mull.QuestionsForSelectedOption("Canadian Air Infiltration/Exfiltration *").Visible = False
                                    End If
                                End If
                            End If
                        Else
                            ' The display answer is not "Yes" or is not visible: this hides the
                            ' manual-entry question and every rating, approval, notes and "*"
                            ' field. Metric fields are again hidden only when isMetric.
                            If manualRatingQuestion IsNot Nothing Then
                                ' Example: if display later turns "Yes" without the override, this
                                ' question stays hidden, its answer reads as empty, and the
                                ' manual-off branch runs.
                                manualRatingQuestion.Visible = False
                            End If
                            ' Only Visible changes in this branch. Locked and CommonLocked, set in
                            ' the display branch, stay as they were, except where the final pass
                            ' resets Locked.
                            If mull.QuestionsForSelectedOption("Current Calculated PG Rating") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Current Calculated PG Rating").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating").Visible = False
                            End If
                            ' For non-metric units, the metric DP fields written from positions 8
                            ' and 9 above keep their earlier visibility.
                            If isMetric Then
                                If mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating (metric)") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating (metric)").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating (metric)") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating (metric)").Visible = False
                                End If
                            End If
                            If mull.QuestionsForSelectedOption("Current Calculated Overall PG Rating") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Current Calculated Overall PG Rating").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("R&D Test No.") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("R&D Test No.").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08").Visible = False
                            End If
                            If isMetric Then
                                If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)").Visible = False
                                End If
                            End If
                            If mull.QuestionsForSelectedOption("CSA A440 S1-19") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("CSA A440 S1-19").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("CSA A440 S1-17") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("CSA A440 S1-17").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("CSA A440 S1-09") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("CSA A440 S1-09").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("ASTM E 1886/1996") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("ASTM E 1886/1996").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("TAS 201-94") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("TAS 201-94").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("TAS 202-94") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("TAS 202-94").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("TAS 203-94") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("TAS 203-94").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Test Report No.") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Test Report No.").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Hallmark No.") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Hallmark No.").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Florida Approval No.") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Florida Approval No.").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Texas Dept. of Insurance No.") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Texas Dept. of Insurance No.").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Miami-Dade Approval No.") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Miami-Dade Approval No.").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure").Visible = False
                            End If
                            ' This field is hidden here without the override test that the display
                            ' branch applies before showing it.
                            If mull.QuestionsForSelectedOption("Air Infiltration") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Air Infiltration").Visible = False
                            End If
                            ' Again only for metric units. The air field from position 12 sits in
                            ' this gate although its name has no "(metric)".
                            If isMetric Then
                                If mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure (metric)") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure (metric)").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("Canadian Air Infiltration/Exfiltration") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Canadian Air Infiltration/Exfiltration").Visible = False
                                End If
                            End If
                            ' The approval questions are hidden through the variables taken at the
                            ' top of the iteration, as in the manual-off branch.
                            If approvalQuestion IsNot Nothing Then
                                approvalQuestion.Visible = False
                            End If
                            If approvedByQuestion IsNot Nothing Then
                                approvedByQuestion.Visible = False
                            End If
                            If approvalCommentsQuestion IsNot Nothing Then
                                approvalCommentsQuestion.Visible = False
                            End If
                            ' The notes and the "Other" description are hidden together, so the
                            ' description cannot stay visible once display turns off.
                            If mull.QuestionsForSelectedOption("Performance Notes") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Performance Notes").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Other Performance Notes Description") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Other Performance Notes Description").Visible = False
                            End If
                            ' This "*" list is the same as the one hidden when manual entry is
                            ' off, so both off paths end with the same "*" fields hidden.
                            If mull.QuestionsForSelectedOption("Current Calculated PG Rating *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Current Calculated PG Rating *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating *").Visible = False
                            End If
                            ' For non-metric units these two "*" fields keep their earlier
                            ' visibility, as in the other branches.
                            If isMetric Then
                                If mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating (metric) *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Current Calculated Positive DP Rating (metric) *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating (metric) *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Current Calculated Negative DP Rating (metric) *").Visible = False
                                End If
                            End If
                            If mull.QuestionsForSelectedOption("Current Calculated Overall PG Rating *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Current Calculated Overall PG Rating *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("R&D Test No. *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("R&D Test No. *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 *").Visible = False
                            End If
                            If isMetric Then
                                If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric) *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric) *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric) *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric) *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric) *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric) *").Visible = False
                                End If
                            End If
                            If mull.QuestionsForSelectedOption("CSA A440 S1-19 *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("CSA A440 S1-19 *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("CSA A440 S1-17 *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("CSA A440 S1-17 *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("CSA A440 S1-09 *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("CSA A440 S1-09 *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("ASTM E 1886/1996 *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("ASTM E 1886/1996 *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("TAS 201-94 *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("TAS 201-94 *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("TAS 202-94 *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("TAS 202-94 *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("TAS 203-94 *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("TAS 203-94 *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Test Report No. *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Test Report No. *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Hallmark No. *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Hallmark No. *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Florida Approval No. *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Florida Approval No. *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Texas Dept. of Insurance No. *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Texas Dept. of Insurance No. *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Miami-Dade Approval No. *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Miami-Dade Approval No. *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure *").Visible = False
                            End If
                            If mull.QuestionsForSelectedOption("Air Infiltration *") IsNot Nothing Then
                                mull.QuestionsForSelectedOption("Air Infiltration *").Visible = False
                            End If
                            If isMetric Then
                                If mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure (metric) *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Water Penetration Resistance Pressure (metric) *").Visible = False
                                End If
                                If mull.QuestionsForSelectedOption("Canadian Air Infiltration/Exfiltration *") IsNot Nothing Then
                                    mull.QuestionsForSelectedOption("Canadian Air Infiltration/Exfiltration *").Visible = False
                                End If
                            End If
                        End If
                    End If
                Next

                ' Final pass over every question of every mull, not only the questions of the
                ' selected option. A drop-down or graphical question is unlocked when it shows
                ' more than one answer and locked otherwise. Because this pass runs last, it
                ' overrides any Locked value set earlier for such questions. Questions of other
                ' types keep their Locked value.
                For Each mull As Mull In subMullGroup.Mulls
                    ' This walks mull.Questions, so casing questions under unselected options,
                    ' which the copy passes may have changed, are also locked or unlocked here.
                    For Each question As ExtensibleMullQuestion In mull.Questions
                        ' Or evaluates both comparisons. Questions of any other type are left
                        ' untouched by this pass.
                        If question.QuestionType = QuestionTypes.DropDown Or question.QuestionType = QuestionTypes.Graphical Then
                            ' Example: a question with one visible answer, or none, ends up
                            ' locked.
                            If question.VisibleAnswerCount() > 1 Then
                                ' Example: a casing question showing "Standard" and one looked-up
                                ' size has a count of 2 and is unlocked. With only "Standard"
                                ' shown after HideAllAnswers, the count is 1 and it is locked.
                                question.Locked = False
                            Else
                                ' Question visibility is not tested, so a hidden question is
                                ' locked or unlocked by the same count. A casing question outside
                                ' the series branch has every answer shown and is unlocked when it
                                ' has more than one.
                                question.Locked = True
                            End If
                        End If
                    Next
                Next
            End If
        End If
    End Sub

End Class
