' Decides whether four finish-related questions on a configured unit are shown, and which answers
' they offer or receive, from answers already given to other questions. The routines read those
' answers with GetQuestionCurrentBackEndValue and take unit-type flags from CSSharedFunctions.
' They then change question visibility, answer visibility or the current answer, and on most paths
' end with ValidateCurrentQuestion. All four return at once when their question is Nothing. The
' screen finish colour routine reads the current Screen Finish answer, so what the Screen Finish
' question holds at that moment drives which colour category it uses.
Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary

#Region "Validate Substitute Pine Veneer Question"

    Private Sub Validate_ScreenTrackColorQuestion(ByVal SourceWindow As WeltaRia.AWindow, ByVal strSeries As String, ByRef ScreenTrackColor As WeltaRia.Question)
        If ScreenTrackColor Is Nothing Then Return

        Dim strExteriorFrameFinish As String
        Dim strScreenTrackPrep As String
        Dim strScreenPrep As String
        Dim strExteriorFinishType As String
        Dim strUnitType As String
        Dim strUnitModel As String
        Dim strScreenChannel As String
        Dim bolIsExteriorDoor As Boolean
        Dim bolIsSlidingDoor As Boolean
        Dim bolIsHeritage As Boolean
        Dim bolIsFSCSlidingDoor As Boolean
        Dim bolIsFSCExteriorDoor As Boolean

        ' The Exterior Frame Finish value read here is rewritten below into the finish name passed
        ' to ValidateColorAnswersFromTable, so it ends up as a lookup key rather than the answer
        ' shown to the user.
        strExteriorFrameFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish", True)
        strScreenTrackPrep = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen Track", True)
        strScreenPrep = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True)
        strExteriorFinishType = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type", True)
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        strUnitModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        strScreenChannel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True)

        bolIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        bolIsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
        bolIsHeritage = CSSharedFunctions.CC_IsHeritage(SourceWindow)
        bolIsFSCSlidingDoor = CSSharedFunctions.CC_IsFSCSlidingDoor(SourceWindow)
        bolIsFSCExteriorDoor = CSSharedFunctions.CC_IsFSCExteriorDoor(SourceWindow)

        ' The frame finish is tested first, and Exterior Finish Type is consulted only when the
        ' frame finish matched nothing. For example, a frame finish of "Stain with Double Coat
        ' Sealer" maps to "K-Kron2" even though that value is absent from the Exterior Finish Type
        ' list.
        If strExteriorFrameFinish = "Primed Latex" Or strExteriorFrameFinish = "KP2 Primed" Or strExteriorFrameFinish = "Unfinished" Or strExteriorFrameFinish = "Primed" Or strExteriorFrameFinish = "Double Coat Clear" Or strExteriorFrameFinish = "Stain with Double Coat Sealer" Then
            strExteriorFrameFinish = "K-Kron2"
        ElseIf strExteriorFinishType = "Primed Latex" Or strExteriorFinishType = "KP2 Primed" Or strExteriorFinishType = "Unfinished" Or strExteriorFinishType = "Primed" Then
            strExteriorFrameFinish = "K-Kron2"
        ElseIf (bolIsFSCExteriorDoor Or bolIsFSCSlidingDoor) And strUnitModel = "Complementary Forgent - Wood" Then
            strExteriorFrameFinish = "Forgent"
        End If

        ' VB's And binds tighter than Or, so "Frame Only" needs no screen prep, while "Complete
        ' Unit" and "Mull Kit" need one of the three prep answers. For example, Screen Track
        ' "Yes", Unit Type "Frame Only" and Screen "None" shows the question, unless the unit is a
        ' sliding door in Ultra Series or VistaLuxe Collection. This test uses
        ' SourceWindow.SeriesName, while the mapping at the Screen Channel branch uses the
        ' strSeries argument.
        If (strScreenTrackPrep = "Yes" And (strUnitType = "Frame Only" Or (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") And (strScreenPrep = "Sliding Screen Prep" Or strScreenPrep = "Prep Only" Or strScreenPrep = "Double Sliding Screen Prep")) _
        ) AndAlso Not (bolIsSlidingDoor And (SourceWindow.SeriesName = "Ultra Series" Or SourceWindow.SeriesName = "VistaLuxe Collection")) Then
            ' Nothing in this routine sets the question to hidden, so it only switches visibility
            ' on.
            ScreenTrackColor.Visible = True
        End If
        ' A sliding door ordered as the "Screen Channel" component part shows the question
        ' whatever the screen track answers. It also discards the finish mapped above: Classic
        ' Series uses "Polyester", and every other series uses "K-Kron2".
        If (strScreenChannel = "Screen Channel") And bolIsSlidingDoor Then
            If ScreenTrackColor IsNot Nothing Then
                ScreenTrackColor.Visible = True
            End If
            strExteriorFrameFinish = If(strSeries = "Classic Series", "Polyester", "K-Kron2")
        End If
        If bolIsExteriorDoor And bolIsHeritage Then
            ' The colour answers come from ValidateColorAnswersFromTable keyed by the mapped
            ' finish, so any change to the mapping above changes which colours this question can
            ' offer.
            ValidateColorAnswersFromTable(SourceWindow, strExteriorFrameFinish, ScreenTrackColor)
        Else
            ValidateColorAnswersFromTable(SourceWindow, strExteriorFrameFinish, ScreenTrackColor)
        End If

        ' Final validation runs after visibility and colour answers are settled, so it sees their
        ' end state.
        ValidateCurrentQuestion(ScreenTrackColor, SourceWindow)
    End Sub

    Private Sub Validate_ScreenFinishQuestion(ByVal SourceWindow As WeltaRia.AWindow, ByRef ScreenFinish As WeltaRia.Question)
        If ScreenFinish Is Nothing Then Return

        Dim bolIsCasement As Boolean
        Dim bolIsComponent As Boolean
        Dim bolIsComponentScreen As Boolean
        Dim strScreenFinishColor As String
        Dim strScreenFinishType As String
        Dim strInteriorFinish As String
        Dim strComponent As String
        Dim strComponentSeries As String
        ' x collects backend answer names handed to ValidateInternalAnswers at the end. "K-Kron2"
        ' can be added twice, once for a wood screen and once in the component branch, and the
        ' list is passed unchanged.
        Dim x As New List(Of String)
        Dim bolIsWoodScreen As Boolean

        bolIsWoodScreen = CSSharedFunctions.CC_IsWoodScreen(SourceWindow)
        ' strScreenFinishColor holds the Unit Type answer. It is compared with "Screen Only" below
        ' to keep the interior finish from being copied onto screen-only orders.
        strScreenFinishColor = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        strScreenFinishType = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True)
        strInteriorFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish", True)
        bolIsCasement = CSSharedFunctions.CC_IsCasement(SourceWindow)
        bolIsComponent = CSSharedFunctions.CC_IsStandAloneComponentParts(SourceWindow)
        bolIsComponentScreen = CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(SourceWindow)
        strComponent = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True)
        strComponentSeries = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True)

        If bolIsWoodScreen Then
            ScreenFinish.Visible = True
            x.Add("K-Kron2")
        End If

        If bolIsComponent Then
            If bolIsComponentScreen Then
                ' Teutonic or Forgent retractable components leave the routine here. Any
                ' visibility already set for a wood screen stays, and neither
                ' ValidateInternalAnswers nor ValidateCurrentQuestion runs on this path.
                If (strComponentSeries.Contains("Teutonic") Or strComponentSeries.Contains("Forgent")) And strComponent.Contains("Retractable") Then
                    Exit Sub

                ElseIf strComponent.Contains("Retractable Screen") And strComponentSeries = "Ultra Series" And (strComponent.Contains("Single Sliding Window") Or strComponent.Contains("Triple Sliding Window") Or strComponent.Contains("Quad Sliding Window")) Then                    'veranda screen color is not an option for double sliding window
                    ScreenFinish.Visible = False
                ElseIf strComponent.Contains("Retractable Screen") And strComponentSeries = "Ultra Series" And strComponent.Contains("Tilt Turn") Then
                    ScreenFinish.Visible = False
                ElseIf strComponent.Contains("Wrap Screen") Or (strComponent.Contains("Swinging Screen") And Not strComponent.Contains("Door")) Or (strComponent.Contains("Retractable") And Not (strComponent.Contains("Folding Door") Or strComponent.Contains("Folding Window"))) Then
                    ScreenFinish.Visible = True
                    x.Add("K-Kron2")
                Else
                    ScreenFinish.Visible = False
                End If
            End If
        End If

        ' When translation is allowed, a wood screen on a full unit defaults its finish to the
        ' Interior Frame Finish answer. The Answers lookup is checked against Nothing, so a finish
        ' with no matching answer leaves the current answer as it was. The empty-string check
        ' keeps an unanswered interior finish out of the lookup.
        If QATranslate_IsTranslateAllowed(SourceWindow) Then
            If bolIsWoodScreen And strScreenFinishColor <> "Screen Only" And Not bolIsComponent And strInteriorFinish <> "" Then
                If ScreenFinish.Answers(strInteriorFinish) IsNot Nothing Then
                    ScreenFinish.CurrentAnswer = ScreenFinish.Answers(strInteriorFinish)
                    ' Marking the answer as SetByBackend records that the system, not the user,
                    ' chose it. This happens before ValidateInternalAnswers and
                    ' ValidateCurrentQuestion, so both see the copied answer.
                    ScreenFinish.AnsweredBy = AnsweredBy.SetByBackend
                End If
            End If
        End If

        ValidateInternalAnswers(SourceWindow, ScreenFinish, x)
        ValidateCurrentQuestion(ScreenFinish, SourceWindow)
    End Sub

    Private Sub Validate_ScreenFinishColorQuestion(ByVal SourceWindow As WeltaRia.AWindow, ByRef ScreenFinishColor As WeltaRia.Question)
        If ScreenFinishColor Is Nothing Then Return

        Dim strShowCategory As String = ""
        Dim bolIsWoodScreen As Boolean
        Dim bolIsComponent As Boolean
        Dim strScreenFinishColor As String
        Dim strScreenFinishType As String
        Dim strInteriorColor As String
        Dim strInteriorFrameColor As String
        Dim x As New List(Of String)
        Dim AnswerLoop As WeltaRia.Answer
        Dim strShow As String = ""

        bolIsWoodScreen = CSSharedFunctions.CC_IsWoodScreen(SourceWindow)
        bolIsComponent = CSSharedFunctions.CC_IsStandAloneComponentParts(SourceWindow)
        strScreenFinishColor = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        ' The Screen Finish answer read here is the question handled by
        ' Validate_ScreenFinishQuestion, so this routine's visibility and category follow whatever
        ' that question currently holds.
        strScreenFinishType = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Screen Finish", True)
        strInteriorColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color", True)
        strInteriorFrameColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Color", True)

        If strScreenFinishType = "Stain with Double Coat Sealer" Or strScreenFinishType = "Colored Prefinish" Or strScreenFinishType = "Stain with Clear Top Coat" Or strScreenFinishType = "K-Kron2" Or strScreenFinishType = "Interior Paint" Then
            ScreenFinishColor.Visible = True
        End If

        ' Several finishes can share one category: both stain finishes map to "Stain". If the
        ' screen finish matches none of the listed values, the category stays empty, and the
        ' answer list below is left as it was.
        If strScreenFinishType = "Stain with Double Coat Sealer" Or strScreenFinishType = "Stain with Clear Top Coat" Then
            strShowCategory = "Stain"
        ElseIf strScreenFinishType = "Colored Prefinish" Then
            strShowCategory = "Prefinish"
        ElseIf strScreenFinishType = "K-Kron2" Then
            strShowCategory = "K-Kron2"
        ElseIf strScreenFinishType = "Interior Paint" Then
            strShowCategory = "Paint"
        End If

        If strShowCategory <> "" And ScreenFinishColor IsNot Nothing Then
            ' All answers are hidden first, so only answers that a lookup explicitly marks "True"
            ' become visible. For "K-Kron2", an answer is shown if either attribute table "270" or
            ' table "10" returns "True" for it.
            ScreenFinishColor.HideAllAnswers()
            For Each AnswerLoop In ScreenFinishColor.Answers
                strShow = PK_LookupAttribute(SourceWindow, "270", strShowCategory, AnswerLoop.BackendName)
                If strShow = "True" Then
                    AnswerLoop.Visible = True
                End If
                If strShowCategory = "K-Kron2" Then
                    strShow = PK_LookupAttribute(SourceWindow, "10", strShowCategory, AnswerLoop.BackendName)
                    If strShow = "True" Then
                        AnswerLoop.Visible = True
                    End If
                End If


                'Answers to be omitted.
                If Not CSSharedFunctions.CC_IsCloudWhiteAuthorized(SourceWindow) Then
                    If AnswerLoop.BackendName = "Cloud White" Then
                        AnswerLoop.Visible = False
                    End If
                End If
                'Answers to be omitted.
                If Not CSSharedFunctions.CC_IsSpecialStainAuthorized(SourceWindow) Then
                    If strShowCategory = "Stain" Then
                        Select Case AnswerLoop.BackendName
                            Case "Gunstock",
                                 "Fumed Oak",
                                 "Dark Walnut",
                                 "San Miguel",
                                 "Brown Cherry",
                                 "Regency Mahogany",
                                 "Brown Mahogany"
                                AnswerLoop.Visible = False
                        End Select
                    End If
                End If
            Next
        End If

        ' Beige is passed to ValidateInternalAnswers only for the Colored Prefinish screen finish.
        If strScreenFinishType = "Colored Prefinish" Then
            x.Add("Beige")
        End If

        If QATranslate_IsTranslateAllowed(SourceWindow) Then
            If bolIsWoodScreen And strScreenFinishColor <> "Screen Only" And Not bolIsComponent Then
                ' The colour default is copied only for Colored Prefinish, K-Kron2 and Stain with
                ' Double Coat Sealer, not for Stain with Clear Top Coat or Interior Paint.
                ' Interior Frame Color is preferred, and Interior Color is used only when the
                ' frame colour is empty or has no matching answer.
                If strScreenFinishType = "Colored Prefinish" Or strScreenFinishType = "K-Kron2" Or strScreenFinishType = "Stain with Double Coat Sealer" Then
                    If strInteriorFrameColor <> "" AndAlso ScreenFinishColor.Answers(strInteriorFrameColor) IsNot Nothing Then
                        ScreenFinishColor.CurrentAnswer = ScreenFinishColor.Answers(strInteriorFrameColor)
                        ScreenFinishColor.AnsweredBy = AnsweredBy.SetByBackend
                    ElseIf strInteriorColor <> "" AndAlso ScreenFinishColor.Answers(strInteriorColor) IsNot Nothing Then
                        ScreenFinishColor.CurrentAnswer = ScreenFinishColor.Answers(strInteriorColor)
                        ScreenFinishColor.AnsweredBy = AnsweredBy.SetByBackend
                    End If
                End If
            End If
        End If

        ValidateInternalAnswers(SourceWindow, ScreenFinishColor, x)
        ValidateCurrentQuestion(ScreenFinishColor, SourceWindow)
    End Sub

    ''' <summary>
    ''' Unlike the other routines, this one takes a Window, has no ValidateInternalAnswers step, and
    ''' calls the one-argument ValidateCurrentQuestion.
    ''' </summary>
    Private Sub Validate_SubstitutePineVeneerQuestion(ByVal SourceWindow As Window, ByRef SubstitutePineVeneer As WeltaRia.Question)
        If SubstitutePineVeneer Is Nothing Then Return

        Dim bolIsComponentPart As Boolean = CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(SourceWindow)

        ' In the "Parts" series, only a stand-alone panel insert component goes on to the species
        ' checks. Any other part is hidden, validated and returned from before any answers are
        ' read.
        If SourceWindow.SeriesName = "Parts" AndAlso bolIsComponentPart = False Then
            SubstitutePineVeneer.Visible = False
            ValidateCurrentQuestion(SubstitutePineVeneer)
            Return
        End If

        Dim strExteriorFinishType As String
        Dim strExteriorFrameFinish As String
        Dim strExteriorSashFinish As String
        Dim strFrameSpecies As String
        Dim strWoodSpecies As String
        Dim strInteriorFinish As String
        Dim strInteriorSashFinish As String
        Dim strInteriorFrameFinish As String
        Dim strGrilleSpecies As String
        Dim strGrilleFinish As String
        Dim strScreenSpecies As String
        Dim strScreenFinish As String
        Dim strChangeSpecies As String
        Dim strChangeFrameSpecies As String
        Dim x As New List(Of String)

        strWoodSpecies = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Species", True)
        strFrameSpecies = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Frame Species", True)
        strGrilleSpecies = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Grille Species", True)
        strScreenSpecies = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Screen Species", True)

        strInteriorFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Finish", True)
        strExteriorFinishType = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type", True)
        strExteriorSashFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish", True)
        strExteriorFrameFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish", True)
        strInteriorSashFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Finish", True)
        strInteriorFrameFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish", True)
        strGrilleFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Grille Finish", True)
        strScreenFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Screen Finish", True)

        strChangeSpecies = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Change Species", True)
        strChangeFrameSpecies = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Change Frame Species", True)

        ' The four Select blocks below check the same seven species for the whole unit, frame,
        ' grille and screen. Each block can only turn the question on, so any one match shows it.
        ' For example, Species "Walnut", a Change Species answer containing "Exterior" and an
        ' Exterior Sash Finish of "K-Kron2" make it visible.
        Select Case strWoodSpecies
            Case "Oak", "White Oak", "Spanish Cedar", "Walnut", "Sapele", "Mahogany (African)", "Ash"
                ' The interior side accepts Colored Prefinish, but the exterior side accepts only
                ' KP2 Primed and K-Kron2. A species change containing both "Interior" and
                ' "Exterior" passes if either side matches.
                If (strChangeSpecies.Contains("Interior") _
                And (strInteriorFinish = "KP2 Primed" Or strInteriorFinish = "Colored Prefinish" Or strInteriorFinish = "K-Kron2" Or strInteriorFrameFinish = "KP2 Primed" Or strInteriorFrameFinish = "Colored Prefinish" Or strInteriorFrameFinish = "K-Kron2" Or strInteriorSashFinish = "KP2 Primed" Or strInteriorSashFinish = "Colored Prefinish" Or strInteriorSashFinish = "K-Kron2")) _
                Or (strChangeSpecies.Contains("Exterior") _
                And (strExteriorFinishType = "KP2 Primed" Or strExteriorFinishType = "K-Kron2" Or strExteriorFrameFinish = "KP2 Primed" Or strExteriorFrameFinish = "K-Kron2" Or strExteriorSashFinish = "KP2 Primed" Or strExteriorSashFinish = "K-Kron2")) _
                Then
                    SubstitutePineVeneer.Visible = True
                End If
            Case Else

        End Select

        Select Case strFrameSpecies
            Case "Oak", "White Oak", "Spanish Cedar", "Walnut", "Sapele", "Mahogany (African)", "Ash"
                ' Same rule as the whole-unit check, but driven by Change Frame Species and
                ' limited to the frame finishes.
                If (strChangeFrameSpecies.Contains("Interior") _
                And (strInteriorFrameFinish = "KP2 Primed" Or strInteriorFrameFinish = "Colored Prefinish" Or strInteriorFrameFinish = "K-Kron2")) _
                Or (strChangeFrameSpecies.Contains("Exterior") _
                And (strExteriorFrameFinish = "KP2 Primed" Or strExteriorFrameFinish = "K-Kron2")) _
                Then
                    SubstitutePineVeneer.Visible = True
                End If
            Case Else

        End Select

        Select Case strGrilleSpecies
            Case "Oak", "White Oak", "Spanish Cedar", "Walnut", "Sapele", "Mahogany (African)", "Ash"
                ' For the grille, only Colored Prefinish shows the question, and no species-change
                ' answer is consulted.
                If strGrilleFinish = "Colored Prefinish" Then
                    SubstitutePineVeneer.Visible = True
                End If
            Case Else

        End Select

        Select Case strScreenSpecies
            Case "Oak", "White Oak", "Spanish Cedar", "Walnut", "Sapele", "Mahogany (African)", "Ash"
                ' For the screen, Colored Prefinish or KP2 Primed shows the question, also without
                ' any species-change answer.
                If strScreenFinish = "Colored Prefinish" Or strScreenFinish = "KP2 Primed" Then
                    SubstitutePineVeneer.Visible = True
                End If
            Case Else

        End Select

        ValidateCurrentQuestion(SubstitutePineVeneer)
    End Sub

#End Region

End Class
