' Filters and synchronises the extension jamb and head/seat board species, finish and colour
' questions of a window. Each Validate sub gets its question objects by reference and returns
' early if a required one is Nothing. It then narrows the visible answers from the window's other
' selections, and may copy the matching Interior Frame answer when QATranslate_IsTranslateAllowed
' passes for a Glastra/Wood model. Finally it hands the question to ValidateCurrentQuestion. The
' two extension jamb subs act only on vinyl windows and end by copying one window's answer to the
' later windows of the same window group and locking it there.
Imports System.Collections.Generic
Imports TormeVex
Imports ZALDETIA.Interface
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary


#Region "Validate subs"

#Region "Extension Jamb Finish/Color"

    ''' <summary>
    ''' Sets visibility on the Extension Jamb Finish answers from the jamb species, the model flags
    ''' and the Forgent authorisation, then may copy the interior frame finish. After validation it
    ''' pushes the first non-empty finish in the window group onto the other windows of that group.
    ''' </summary>
    Private Sub Validate_ExtensionJambFinish(ByVal SourceWindow As Window, _
                                 ByRef ExtensionJambFinish As Question, _
                                 ByRef CustomExtensionJambFinish As Question)

        ' Both checks run because Or does not short-circuit. If either question is missing,
        ' nothing is filtered, validated or synchronised.
        If ExtensionJambFinish Is Nothing Or CustomExtensionJambFinish Is Nothing Then Return

        'Invisible list
        Dim InvisibleList As New List(Of String)

        'IF the parent product of the window is "Vinyl" Then

        If CSSharedFunctions.CC_IsVinyl(SourceWindow) Then
            'delcares
            Dim CurrentExtensionJambSpecies As String = _
                CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Extension Jamb Species")

            ' The model value is read only for the Glastra/Wood test in the translate step below.
            Dim CurrentUnitModel As String = _
                CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")

            ' Is_4500 matters only together with the two sliding door flags tested inside the
            ' species block.
            Dim Is_4500 As Boolean = CSSharedFunctions.CC_Is4500(SourceWindow)
            Dim Is_Forgent As Boolean = CSSharedFunctions.CC_IsForgentDirectSet(SourceWindow)

            Dim isFSCSlidingDoor As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoor(SourceWindow)
            Dim isFSCSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoorTransom(SourceWindow)

            'value for parent product is Forgent or not
            Dim ModelIsForgent As Boolean = CSSharedFunctions.CC_IsAnyForgent(SourceWindow)
            'determine whether value is allowed for surface in SurfaceMgmt.xml
            Dim ForgentInFinishAllowList As Boolean = CSSharedFunctions.CC_IsForgentInteriorFinishAuthorized(SourceWindow)
            Dim compParts As Boolean = CSSharedFunctions.CC_IsComponentPartsExtensionJambs(SourceWindow)

            'Get Interior Frame Finish Selection
            Dim CurrentInteriorFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish")

            'RULE: Cut Matrix - Display Capability Filter
            Select Case CurrentExtensionJambSpecies
                ' Any species not in this list, including an empty value, skips the whole block.
                ' Then ExtensionJambFinish.Visible is not set here, no 4500 or veneer hiding
                ' happens, and InvisibleList stays empty.
                Case "Pine", _
                "Pine Veneer", _
                "Knotty Alder", _
                "Vertical Grain Fir", _
                "Oak", _
                "Oak Veneer", _
                "Custom", _
                "Alder", _
                "Flat Grain Fir", _
                "Mixed Grain Fir", _
                "Maple", _
                "Mahogany (African)"
                    'All Answers Visible    

                    'Set visibility of children questions
                    ExtensionJambFinish.Visible = True

                    ' Veneer species lose the painted and primed answers. Answers not named here
                    ' keep whatever visibility they already had.
                    If CurrentExtensionJambSpecies = "Pine Veneer" Or CurrentExtensionJambSpecies = "Oak Veneer" Then
                        ExtensionJambFinish.Answers("White Painted").Visible = False
                        ExtensionJambFinish.Answers("Beige Painted").Visible = False
                        ExtensionJambFinish.Answers("Primed").Visible = False
                    End If

                    ' The two hide rules add together. For example, a 4500 sliding door with Pine
                    ' Veneer ends with White Painted, Beige Painted, Primed, Clear Coat and
                    ' Stained all hidden.
                    If Is_4500 And (isFSCSlidingDoor Or isFSCSlidingDoorTransom) Then
                        ExtensionJambFinish.Answers("White Painted").Visible = False
                        ExtensionJambFinish.Answers("Beige Painted").Visible = False
                        ExtensionJambFinish.Answers("Clear Coat").Visible = False
                        ExtensionJambFinish.Answers("Stained").Visible = False
                    End If

                    'Add (or remove) answers based on Forgent
                    If ModelIsForgent = True Then
                        ' Forgent answers are only queued here, not hidden, and only when the
                        ' model is Forgent and the interior finish is not authorised. The hiding
                        ' takes effect in ValidateInternalAnswers further down.
                        If ForgentInFinishAllowList = False Then

                            'invisible list's add-remove processing
                            InvisibleList.Add("Double Coat Clear")
                            InvisibleList.Add("Stain with Double Coat Sealer")
                            InvisibleList.Add("Interior Paint")

                        End If
                    End If

            End Select

            ' The translate step copies the Interior Frame Finish onto the jamb finish only when
            ' the target answer exists and is visible at this point. So the veneer and 4500 hides
            ' above already apply, but the queued Forgent list does not yet.
            If QATranslate_IsTranslateAllowed(SourceWindow, 53) Then
                If CurrentUnitModel = "Glastra/Wood" Then
                    If SourceWindow.QuestionGroups.Item("Species-Finish-Color") IsNot Nothing Then
                        Dim QuestionInteriorFrameFinish As Question = SourceWindow.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Interior Frame Finish")
                        If QuestionInteriorFrameFinish IsNot Nothing AndAlso QuestionInteriorFrameFinish.CurrentAnswer IsNot Nothing Then
                            ' Backend names map one to one, except that "Primed Latex" maps to
                            ' "Primed". Any other interior value leaves the jamb finish answer
                            ' unchanged.
                            If QuestionInteriorFrameFinish.CurrentAnswerBackendName = "Double Coat Clear" Then
                                If ExtensionJambFinish.Answers.Item("Double Coat Clear") IsNot Nothing AndAlso ExtensionJambFinish.Answers.Item("Double Coat Clear").Visible Then
                                    ExtensionJambFinish.CurrentAnswer = ExtensionJambFinish.Answers.Item("Double Coat Clear")
                                    ExtensionJambFinish.AnsweredBy = 0
                                End If
                            ElseIf QuestionInteriorFrameFinish.CurrentAnswerBackendName = "Stain with Double Coat Sealer" Then
                                If ExtensionJambFinish.Answers.Item("Stain with Double Coat Sealer") IsNot Nothing AndAlso ExtensionJambFinish.Answers.Item("Stain with Double Coat Sealer").Visible Then
                                    ExtensionJambFinish.CurrentAnswer = ExtensionJambFinish.Answers.Item("Stain with Double Coat Sealer")
                                    ExtensionJambFinish.AnsweredBy = 0
                                End If
                            ElseIf QuestionInteriorFrameFinish.CurrentAnswerBackendName = "Interior Paint" Then
                                If ExtensionJambFinish.Answers.Item("Interior Paint") IsNot Nothing AndAlso ExtensionJambFinish.Answers.Item("Interior Paint").Visible Then
                                    ExtensionJambFinish.CurrentAnswer = ExtensionJambFinish.Answers.Item("Interior Paint")
                                    ExtensionJambFinish.AnsweredBy = 0
                                End If
                            ElseIf QuestionInteriorFrameFinish.CurrentAnswerBackendName = "Primed Latex" Then
                                ' Example: with Pine Veneer the Primed answer was hidden above, so
                                ' an interior "Primed Latex" selection copies nothing.
                                If ExtensionJambFinish.Answers.Item("Primed") IsNot Nothing AndAlso ExtensionJambFinish.Answers.Item("Primed").Visible Then
                                    ExtensionJambFinish.CurrentAnswer = ExtensionJambFinish.Answers.Item("Primed")
                                    ExtensionJambFinish.AnsweredBy = 0
                                End If
                            ElseIf QuestionInteriorFrameFinish.CurrentAnswerBackendName = "Unfinished" Then
                                If ExtensionJambFinish.Answers.Item("Unfinished") IsNot Nothing AndAlso ExtensionJambFinish.Answers.Item("Unfinished").Visible Then
                                    ExtensionJambFinish.CurrentAnswer = ExtensionJambFinish.Answers.Item("Unfinished")
                                    ExtensionJambFinish.AnsweredBy = 0
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' InvisibleList reaches the question only here, after the translate step. It holds
            ' either nothing or the three Forgent names.
            ValidateInternalAnswers(SourceWindow, ExtensionJambFinish, InvisibleList)

            ' The jamb finish is validated with the window, while the custom text question is
            ' validated on its own.
            ValidateCurrentQuestion(ExtensionJambFinish, SourceWindow)

            ValidateCurrentQuestion(CustomExtensionJambFinish)

            ' CW_EJF holds the backend finish of the first window found with a non-empty answer.
            ' CW_CEJF holds that window's custom text, when its finish is a custom one.
            Dim CW_EJF As String = ""
            Dim CW_CEJF As String = ""

            'If the Windowset Exists
            If SourceWindow.ParentWindowset IsNot Nothing Then
                'If the Windowset is a Multi-Cell Unit
                Dim currentWindowGroup As WindowGroup = SourceWindow.ParentWindowset.ParentWindowGroup
                ' Synchronisation happens only when the windowset belongs to a window group.
                ' Otherwise each window keeps its own finish.
                If currentWindowGroup IsNot Nothing Then
                    'loop through the Windowsets 
                    For Each Windowset As Windowset In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets()
                        'loop through the Windows
                        For Each CurrentWin As Window In Windowset.Windows()
                            'get current answer
                            Dim compareAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CurrentWin, "Species-Finish-Color", "Extension Jamb Finish")

                            ' Windows with an empty finish before the seed are skipped and left
                            ' untouched, because CW_EJF stays "". Example: answers "", "Stained",
                            ' "Clear Coat" in group order leave the first window alone. The second
                            ' window seeds "Stained", and the third is set to "Stained" and
                            ' locked. The seeding window itself is not locked.
                            If CW_EJF = "" Then
                                CW_EJF = compareAnswer
                                ' Any backend name containing "Custom" counts. The custom text
                                ' is taken from the source window.
                                If compareAnswer.Contains("Custom") Then
                                    CustomExtensionJambFinish.Visible = True
                                    ' The text is read from CurrentWin, the seeding window.
                                    ' Visibility, however, is raised on the
                                    ' CustomExtensionJambFinish question passed into this sub.
                                    CW_CEJF = CurrentWin.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Custom Extension Jamb Finish").CurrentStringValue.ToString
                                End If
                            ElseIf CW_EJF <> "" Then
                                'apply the first window's answer to this window
                                CurrentWin.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Extension Jamb Finish").SetCurrentAnswer(CW_EJF)
                                ' Every non-seed window gets its finish locked, so the value can
                                ' no longer differ from the seed. This sub contains no unlock
                                ' step.
                                CurrentWin.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Extension Jamb Finish").Locked = True
                                ' Custom text is copied and locked only when the seed had custom
                                ' text. An empty custom value leaves the other windows' custom
                                ' questions as they were.
                                If CW_CEJF <> "" Then
                                    CurrentWin.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Custom Extension Jamb Finish").CurrentStringValue = CW_CEJF
                                    CurrentWin.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Custom Extension Jamb Finish").Locked = True
                                End If
                            End If

                        Next
                    Next
                End If
            End If
        End If
    End Sub

#End Region

#Region "Extension Jamb Color"

    ''' <summary>
    ''' Shows and filters the Extension Jamb Color answers from the jamb finish, and may copy the
    ''' interior frame colour. It then synchronises the colour across the window group in the same
    ''' way the finish sub does.
    ''' </summary>
    Private Sub Validate_ExtensionJambColor(ByVal SourceWindow As Window, _
                                 ByRef ExtensionJambColor As Question, _
                                 ByRef CustomExtensionJambColor As Question)

        ' Or evaluates both checks. A missing question ends the sub before any visibility change
        ' or group synchronisation.
        If ExtensionJambColor Is Nothing Or CustomExtensionJambColor Is Nothing Then Return

        ' Only vinyl windows are processed. For other windows the colour questions are not touched
        ' or validated here.
        If CSSharedFunctions.CC_IsVinyl(SourceWindow) Then
            'declares
            Dim CurrentExternalFinish As String = _
            CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Extension Jamb Finish")

            ' The model is used only for the Glastra/Wood test in the translate step.
            Dim CurrentUnitModel As String = _
                CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")

            Dim CurrentInteriorFinish As String = _
            CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Color")

            Dim compParts As Boolean = CSSharedFunctions.CC_IsComponentPartsExtensionJambs(SourceWindow)

            'RULE: Cut Matrix - Entity category is restrained

            'RULE - Show by Finish selection
            If CurrentExternalFinish = "Stained" Or CurrentExternalFinish = "Stain with Double Coat Sealer" Or CurrentExternalFinish = "Interior Paint" Then
                'Show Color
                ExtensionJambColor.Visible = True

                ' Visibility is only raised in this block. A finish outside the three listed
                ' values does not hide the colour question here.
                If CurrentExternalFinish = "Stain with Double Coat Sealer" Then
                    'hide black and white
                    ExtensionJambColor.Answers.SetVisible(False, "Black")
                    ' Sealer stain keeps the colour choices apart from Black and White.
                    ExtensionJambColor.Answers.SetVisible(False, "White")
                ElseIf CurrentExternalFinish = "Interior Paint" Then
                    ' Interior Paint reduces the list to exactly Black and White, by hiding all
                    ' answers and then re-showing those two.
                    ExtensionJambColor.HideAllAnswers()
                    ExtensionJambColor.Answers.SetVisible(True, "Black")
                    ExtensionJambColor.Answers.SetVisible(True, "White")
                End If
            End If

            'RULE: Paradigm - Translate Interior Frame Color
            If QATranslate_IsTranslateAllowed(SourceWindow, 53) Then
                ' The colour copy runs after the finish filter, so it only picks a visible answer.
                ' Example: sealer finish with interior colour White finds White hidden and copies
                ' nothing.
                If CurrentUnitModel = "Glastra/Wood" Then
                    If SourceWindow.QuestionGroups.Item("Species-Finish-Color") IsNot Nothing Then
                        Dim QuestionInteriorFrameColor As Question = SourceWindow.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Interior Frame Color")
                        If QuestionInteriorFrameColor IsNot Nothing AndAlso QuestionInteriorFrameColor.CurrentAnswer IsNot Nothing Then
                            ' Each branch copies an identically named colour answer when it exists
                            ' and is visible. An unlisted interior colour leaves the jamb colour
                            ' unchanged.
                            If QuestionInteriorFrameColor.CurrentAnswerBackendName = "White" Then
                                If ExtensionJambColor.Answers.Item("White") IsNot Nothing AndAlso ExtensionJambColor.Answers.Item("White").Visible Then
                                    ExtensionJambColor.CurrentAnswer = ExtensionJambColor.Answers.Item("White")
                                    ExtensionJambColor.AnsweredBy = 0
                                End If
                            ElseIf QuestionInteriorFrameColor.CurrentAnswerBackendName = "Chestnut" Then
                                If ExtensionJambColor.Answers.Item("Chestnut") IsNot Nothing AndAlso ExtensionJambColor.Answers.Item("Chestnut").Visible Then
                                    ExtensionJambColor.CurrentAnswer = ExtensionJambColor.Answers.Item("Chestnut")
                                    ExtensionJambColor.AnsweredBy = 0
                                End If
                            ElseIf QuestionInteriorFrameColor.CurrentAnswerBackendName = "Coffee Bean" Then
                                If ExtensionJambColor.Answers.Item("Coffee Bean") IsNot Nothing AndAlso ExtensionJambColor.Answers.Item("Coffee Bean").Visible Then
                                    ExtensionJambColor.CurrentAnswer = ExtensionJambColor.Answers.Item("Coffee Bean")
                                    ExtensionJambColor.AnsweredBy = 0
                                End If
                            ElseIf QuestionInteriorFrameColor.CurrentAnswerBackendName = "Library Red" Then
                                If ExtensionJambColor.Answers.Item("Library Red") IsNot Nothing AndAlso ExtensionJambColor.Answers.Item("Library Red").Visible Then
                                    ExtensionJambColor.CurrentAnswer = ExtensionJambColor.Answers.Item("Library Red")
                                    ExtensionJambColor.AnsweredBy = 0
                                End If
                            ElseIf QuestionInteriorFrameColor.CurrentAnswerBackendName = "Light Oak 998" Then
                                If ExtensionJambColor.Answers.Item("Light Oak 998") IsNot Nothing AndAlso ExtensionJambColor.Answers.Item("Light Oak 998").Visible Then
                                    ExtensionJambColor.CurrentAnswer = ExtensionJambColor.Answers.Item("Light Oak 998")
                                    ExtensionJambColor.AnsweredBy = 0
                                End If
                            ElseIf QuestionInteriorFrameColor.CurrentAnswerBackendName = "Red Wheat" Then
                                If ExtensionJambColor.Answers.Item("Red Wheat") IsNot Nothing AndAlso ExtensionJambColor.Answers.Item("Red Wheat").Visible Then
                                    ExtensionJambColor.CurrentAnswer = ExtensionJambColor.Answers.Item("Red Wheat")
                                    ExtensionJambColor.AnsweredBy = 0
                                End If
                            ElseIf QuestionInteriorFrameColor.CurrentAnswerBackendName = "Spiced Walnut" Then
                                If ExtensionJambColor.Answers.Item("Spiced Walnut") IsNot Nothing AndAlso ExtensionJambColor.Answers.Item("Spiced Walnut").Visible Then
                                    ExtensionJambColor.CurrentAnswer = ExtensionJambColor.Answers.Item("Spiced Walnut")
                                    ExtensionJambColor.AnsweredBy = 0
                                End If
                            ElseIf QuestionInteriorFrameColor.CurrentAnswerBackendName = "Sunset Oak" Then
                                If ExtensionJambColor.Answers.Item("Sunset Oak") IsNot Nothing AndAlso ExtensionJambColor.Answers.Item("Sunset Oak").Visible Then
                                    ExtensionJambColor.CurrentAnswer = ExtensionJambColor.Answers.Item("Sunset Oak")
                                    ExtensionJambColor.AnsweredBy = 0
                                End If
                            ElseIf QuestionInteriorFrameColor.CurrentAnswerBackendName = "Wheat" Then
                                If ExtensionJambColor.Answers.Item("Wheat") IsNot Nothing AndAlso ExtensionJambColor.Answers.Item("Wheat").Visible Then
                                    ExtensionJambColor.CurrentAnswer = ExtensionJambColor.Answers.Item("Wheat")
                                    ExtensionJambColor.AnsweredBy = 0
                                End If
                            ElseIf QuestionInteriorFrameColor.CurrentAnswerBackendName = "Ebony" Then
                                If ExtensionJambColor.Answers.Item("Ebony") IsNot Nothing AndAlso ExtensionJambColor.Answers.Item("Ebony").Visible Then
                                    ExtensionJambColor.CurrentAnswer = ExtensionJambColor.Answers.Item("Ebony")
                                    ExtensionJambColor.AnsweredBy = 0
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' The colour question is validated after filtering and translation, so validation sees
            ' the final visibility.
            ValidateCurrentQuestion(ExtensionJambColor, SourceWindow)

            ValidateCurrentQuestion(CustomExtensionJambColor)

            ' CW_EJC and CW_CEJC play the same seed roles for colour that CW_EJF and CW_CEJF play
            ' for finish.
            Dim CW_EJC As String = ""
            Dim CW_CEJC As String = ""

            'If the Windowset Exists
            If SourceWindow.ParentWindowset IsNot Nothing Then
                'If the Windowset is a Multi-Cell Unit
                Dim currentWindowGroup As WindowGroup = SourceWindow.ParentWindowset.ParentWindowGroup
                If currentWindowGroup IsNot Nothing Then
                    'loop through the Windowsets 
                    For Each Windowset As Windowset In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets()
                        'loop through the Windows
                        For Each CurrentWin As Window In Windowset.Windows()
                            'get current answer
                            Dim compareAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(CurrentWin, "Species-Finish-Color", "Extension Jamb Color")

                            ' The first window with a non-empty colour becomes the seed. Earlier
                            ' windows with an empty colour are left untouched, and the seed itself
                            ' is not locked.
                            If CW_EJC = "" Then
                                CW_EJC = compareAnswer
                                ' The custom colour text comes from the source window.
                                If compareAnswer.Contains("Custom") Then
                                    CustomExtensionJambColor.Visible = True
                                    ' The custom colour text comes from the seeding window.
                                    ' Visibility is raised on the CustomExtensionJambColor
                                    ' question passed in.
                                    CW_CEJC = CurrentWin.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Custom Extension Jamb Color").CurrentStringValue.ToString
                                End If
                            ElseIf CW_EJC <> "" Then
                                'apply the first window's answer to this window
                                CurrentWin.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Extension Jamb Color").SetCurrentAnswer(CW_EJC)
                                CurrentWin.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Extension Jamb Color").Locked = True
                                ' Custom colour text is pushed and locked only when the seed had
                                ' non-empty text.
                                If CW_CEJC <> "" Then
                                    CurrentWin.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Custom Extension Jamb Color").CurrentStringValue = CW_CEJC
                                    CurrentWin.QuestionGroups.Item("Species-Finish-Color").Questions.Item("Custom Extension Jamb Color").Locked = True
                                End If
                            End If

                        Next
                    Next
                End If
            End If
        End If
    End Sub

#End Region

#Region "Head and Seat Species"

    ''' <summary>
    ''' Shows only the head/seat board species answers that the attribute lookup marks "True", for
    ''' casement bay, casement bow or double hung bay windows with a head or seat board. Validation
    ''' runs for every window.
    ''' </summary>
    Private Sub Validate_HeadSeatSpecies(ByVal SourceWindow As Window, _
                            ByRef HeadSeatSpecies As Question)


        ' Nothing is done, not even validation, when the question is missing.
        If HeadSeatSpecies Is Nothing Then Return

        ' attValue stays "" unless a bay or bow window has a head or seat board. An empty value
        ' skips the answer filter.
        Dim attValue As String = ""

        Dim Is_CasementBay As Boolean = False
        Dim Is_CasementBow As Boolean = False
        Dim Is_DoubleHungBay As Boolean = False
        Dim IsVinyl As Boolean = False

        'Active window has a Bay layout
        Dim currentHeadSeatSelection As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping(), _
                                         "Casing-Jambs-Trim", "Head and Seat Board")

        ' The three layout flags are set through ElseIf, so at most one is True. They are only
        ' tested together below.
        If CSSharedFunctions.CC_IsCasementBay(SourceWindow) Then
            Is_CasementBay = True
        ElseIf CSSharedFunctions.CC_IsCasementBow(SourceWindow) Then
            Is_CasementBow = True
        ElseIf CSSharedFunctions.CC_IsDoubleHungBay(SourceWindow) Then
            Is_DoubleHungBay = True
        End If

        If CSSharedFunctions.CC_IsVinyl(SourceWindow) Then
            IsVinyl = True
        End If

        ' Windows other than these bay and bow layouts skip filtering entirely and go straight to
        ' validation.
        If Is_CasementBay = True Or Is_CasementBow = True Or Is_DoubleHungBay = True Then
            'If the unit has a head or seat board
            If Not (currentHeadSeatSelection = "No Head Board, No Seat Board" _
            Or currentHeadSeatSelection = "Walk Out" Or currentHeadSeatSelection = "") Then
                'if window in vinyl
                If IsVinyl = False Then
                    ' The lookup key depends only on whether the window is vinyl. Board selections
                    ' of "", "No Head Board, No Seat Board" and "Walk Out" leave the key empty.
                    attValue = "ALL008"
                ElseIf IsVinyl = True Then
                    attValue = "KVW03"
                End If
            End If

            ' Filtering needs a lookup key. Without one, the question's visibility and answers are
            ' left as they were.
            If attValue <> "" Then
                'make visible and run through AnswerMaster
                HeadSeatSpecies.Visible = True
                ' All answers are hidden first, so only answers confirmed by the lookup remain. If
                ' none match, the question is visible with no visible answers.
                HeadSeatSpecies.HideAllAnswers()
                For Each ans As Answer In HeadSeatSpecies.Answers
                    ' Each answer's BackendName is looked up in table "76" under the chosen key.
                    Dim attributeValue As String = PK_LookupAttribute(SourceWindow, "76", attValue, ans.BackendName)
                    ' The comparison is an exact string match. Any result other than "True",
                    ' including an empty one, leaves the answer hidden.
                    If attributeValue = "True" Then
                        ans.Visible() = True
                    End If
                Next
            End If
        End If

        'Validate Current Question
        ValidateCurrentQuestion(HeadSeatSpecies, SourceWindow)

    End Sub

#End Region

#Region "Head and Seat Finish and Color"

    ''' <summary>
    ''' Filters the head/seat board finish answers for vinyl windows that have a head or seat board.
    ''' It then shows the colour and custom questions from the current finish and colour values, and
    ''' validates all four questions.
    ''' </summary>
    Private Sub Validate_HeadSeatFinishAndColor(ByVal SourceWindow As Window, _
                                    ByRef HeadSeatFinish As Question, _
                                    ByRef HeadSeatColor As Question, _
                                    ByRef CustomHeadSeatColor As Question, _
                                    ByRef CustomHeadSeatFinish As Question)


        ' Only the finish and colour questions are checked for Nothing. The two custom questions
        ' are used later without a check here.
        If HeadSeatFinish Is Nothing Or HeadSeatColor Is Nothing Then Return

        Dim IsVinyl As Boolean = False
        Dim attValue As String = ""

        Dim CurrentHeadSeatSelection As String
        Dim currentHeadSeatFinish As String
        Dim currentHeadSeatColor As String

        If CSSharedFunctions.CC_IsVinyl(SourceWindow) Then IsVinyl = True

        'Active window has a Bay layout
        CurrentHeadSeatSelection = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping(), _
                                         "Casing-Jambs-Trim", "Head and Seat Board")

        ' The Oak test below reads the combined "Extension Jamb & Head and/or Seat Board Species"
        ' question, not "Extension Jamb Species".
        Dim currentExtensionJambSpecies As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Species")

        If IsVinyl = True Then

            ' Only these three board selections set a lookup key. Any other selection, such as
            ' "Walk Out" or an empty one, leaves the finish answers unfiltered.
            If CurrentHeadSeatSelection = "With Head Board and Seat Board" Or CurrentHeadSeatSelection = "With Head Board, No Seat Board" _
            Or CurrentHeadSeatSelection = "No Head Board, With Seat Board" Then

                ' Oak gets its own lookup key and every other species shares the second. Example:
                ' Pine with "With Head Board, No Seat Board" uses the non-Oak key.
                If currentExtensionJambSpecies <> "Oak" Then
                    attValue = "IN7"
                Else
                    attValue = "IN8"
                End If

            End If


            ' As in the species sub, all answers are hidden before the lookup. Answers are
            ' re-shown only where table "131" returns exactly "True".
            If attValue <> "" Then
                'make visible and run through AnswerMaster
                HeadSeatFinish.Visible = True
                HeadSeatFinish.HideAllAnswers()
                For Each ans As Answer In HeadSeatFinish.Answers
                    Dim attributeValue As String = PK_LookupAttribute(SourceWindow, "131", attValue, ans.BackendName)
                    If attributeValue = "True" Then
                        ans.Visible() = True
                    End If
                Next
            End If

        End If

        currentHeadSeatFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Finish")

        ' Any finish whose backend name contains "Custom" shows the custom finish text question.
        If currentHeadSeatFinish.Contains("Custom") Then
            CustomHeadSeatFinish.Visible = True
        End If

        ' The colour question is shown only for exactly "Stained". Other stain finishes do not
        ' raise its visibility here.
        If currentHeadSeatFinish = "Stained" Then
            HeadSeatColor.Visible = True
        End If

        currentHeadSeatColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Color")

        ' The custom colour question follows the same "Custom" substring rule as the finish.
        If currentHeadSeatColor.Contains("Custom") Then
            CustomHeadSeatColor.Visible = True
        End If

        ' All four questions are validated without the window, after every visibility change
        ' above.
        ValidateCurrentQuestion(HeadSeatFinish)
        ValidateCurrentQuestion(HeadSeatColor)

        ValidateCurrentQuestion(CustomHeadSeatColor)
        ValidateCurrentQuestion(CustomHeadSeatFinish)

    End Sub

#End Region

#End Region

End Class
