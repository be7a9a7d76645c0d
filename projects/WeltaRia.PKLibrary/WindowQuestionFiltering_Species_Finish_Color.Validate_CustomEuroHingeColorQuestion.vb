' Holds private routines that decide which color and finish questions on a window are shown, which
' of their answers are offered, and sometimes which answer is filled in automatically. Each
' routine reads other questions through GetQuestionCurrentBackEndValue and the CC_ product checks,
' then changes visibility, lock flags or answers on the Question objects it receives. It ends by
' passing each question to ValidateCurrentQuestion, so that call sees the settings just made. The
' routines keep no state of their own and return at once when a question they rely on is Nothing.
' The questions are passed ByRef, but only their members are changed and the references are never
' reassigned.
Imports ZALDETIA.Language.LanguageTranslation
Imports ZALDETIA.Language

Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary

#Region "Begin Private validation sub routines"

    ''' <summary>
    ''' Shows the custom Euro hinge color questions when the Euro Hinge Color back-end value is
    ''' exactly "Custom". Internal callers also get the approval question and an approval stamp.
    ''' Other callers only get a shown, locked view of an approval that already exists.
    ''' </summary>
    Private Sub Validate_CustomEuroHingeColorQuestion(ByVal SourceWindow As AWindow, ByRef CustomEuroHingeColor As Question, ByRef CustomEuroHingeColorApproval As Question, ByRef CustomEuroHingeColorApprovedBy As Question, ByRef CustomEuroHingeColorApprovedByNotes As Question)
        ' All four questions are required: if any one is missing, the routine returns before any
        ' of them reaches ValidateCurrentQuestion.
        If CustomEuroHingeColor Is Nothing Then Exit Sub
        If CustomEuroHingeColorApproval Is Nothing Then Exit Sub
        If CustomEuroHingeColorApprovedBy Is Nothing Then Exit Sub
        If CustomEuroHingeColorApprovedByNotes Is Nothing Then Exit Sub

        ' The match is exact and case-sensitive, so an empty value or any other code skips the
        ' whole block. The four questions are then validated without being made visible here.
        Dim EuroHingeColorCode As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Euro Hinge Color", True, "")
        If EuroHingeColorCode = "Custom" Then
            CustomEuroHingeColor.Visible = True
            ' The routine only ever sets these questions visible, never hidden. When a branch is
            ' not taken, each question keeps whatever visibility it had before the call.
            If CC_IsInternal(SourceWindow) Then
                CustomEuroHingeColorApproval.Visible = True
                ' This lookup passes True as the fourth argument, while the non-internal path
                ' below passes False for the same question.
                Dim ApprovalValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Euro Hinge Color Approval", True, "")
                If Not CustomEuroHingeColorApprovedBy Is Nothing Then
                    Dim ApprovedByValue As String = CustomEuroHingeColorApprovedBy.CurrentStringValue
                    ' Answering "Yes" shows the approved-by question with Locked set to True and
                    ' CommonLocked set to Unlocked. The notes question gets the reverse pair of
                    ' settings.
                    If ApprovalValue = "Yes" Then
                        CustomEuroHingeColorApprovedBy.Visible = True
                        CustomEuroHingeColorApprovedBy.Locked = True
                        CustomEuroHingeColorApprovedBy.CommonLocked = CommonLock.Unlocked
                        ' The stamp is written only while the approved-by value is empty.
                        ' Switching the approval between "Yes" values keeps the first stamp, and a
                        ' later "No" clears it so the next "Yes" writes a fresh one.
                        If ApprovedByValue = "" Then CustomEuroHingeColorApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        CustomEuroHingeColorApprovedByNotes.Visible = True
                        ' Here the notes get Locked False with CommonLocked Locked, the reverse of
                        ' the approved-by flags set just above.
                        CustomEuroHingeColorApprovedByNotes.Locked = False
                        CustomEuroHingeColorApprovedByNotes.CommonLocked = CommonLock.Locked
                    ElseIf ApprovalValue = "No" Then
                        ' Any approval value other than "Yes" or "No", including empty, leaves the
                        ' approved-by value as it is.
                        CustomEuroHingeColorApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Non-internal callers never have the approval question made visible here. A
                ' stored "Yes" only reveals the approved-by and notes questions, both with Locked
                ' True and CommonLocked Unlocked.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Euro Hinge Color Approval", False, "") = "Yes" Then
                    CustomEuroHingeColorApprovedBy.Visible = True
                    CustomEuroHingeColorApprovedBy.Locked = True
                    CustomEuroHingeColorApprovedBy.CommonLocked = CommonLock.Unlocked
                    CustomEuroHingeColorApprovedByNotes.Visible = True
                    CustomEuroHingeColorApprovedByNotes.Locked = True
                    CustomEuroHingeColorApprovedByNotes.CommonLocked = CommonLock.Unlocked
                End If
            End If
        End If

        ' Validation runs for all four questions whether or not the hinge color is "Custom". It is
        ' given Nothing as the second argument, unlike the cap glaze routines, which pass
        ' SourceWindow.
        Me.ValidateCurrentQuestion(CustomEuroHingeColor, Nothing)
        Me.ValidateCurrentQuestion(CustomEuroHingeColorApproval, Nothing)
        Me.ValidateCurrentQuestion(CustomEuroHingeColorApprovedBy, Nothing)
        Me.ValidateCurrentQuestion(CustomEuroHingeColorApprovedByNotes, Nothing)
    End Sub

    Private Sub Validate_ExteriorCapGlazeColorQuestion(ByVal SourceWindow As AWindow, ByRef ExteriorCapGlazeColor As Question)
        If ExteriorCapGlazeColor Is Nothing Then Exit Sub

        ' Unit Type is read from the "Unit" section, not from "Species-Finish-Color".
        Dim UnitTypeValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim ExteriorFrameFinishValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish", True, "")
        Dim ExteriorSashFinishValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")
        Dim IsVivante As Boolean = CC_IsVivante(SourceWindow)

        ' CR24647
        If IsVivante Then
            ' Valid Window Configurations: VIVEXTEND/MULLKIT
            If UnitTypeValue = "Complete Unit" Or UnitTypeValue = "Mull Kit" Or UnitTypeValue = "Sash Only" Then
                ' As in the hinge routine, the question is only ever turned on here, never hidden.
                ExteriorCapGlazeColor.Visible = True
            End If
        End If

        ' Validation is called on every path after the null check, with SourceWindow as its second
        ' argument.
        Me.ValidateCurrentQuestion(ExteriorCapGlazeColor, SourceWindow)
    End Sub

    ''' <summary>
    ''' Mirrors the exterior cap glaze routine, using the same unit-type and CC_IsVivante test for
    ''' the interior question.
    ''' </summary>
    Private Sub Validate_InteriorCapGlazeColorQuestion(ByVal SourceWindow As AWindow, ByRef InteriorCapGlazeColor As Question)
        If InteriorCapGlazeColor Is Nothing Then Exit Sub

        Dim UnitTypeValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim InteriorFrameFinishValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish", True, "")
        Dim InteriorSashFinishValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Finish", True, "")
        Dim IsVivante As Boolean = CC_IsVivante(SourceWindow)

        ' CR24647
        If IsVivante Then
            ' Valid Window Configurations: VIVEXTEND/MULLKIT
            If UnitTypeValue = "Complete Unit" Or UnitTypeValue = "Mull Kit" Or UnitTypeValue = "Sash Only" Then
                ' Visibility is only ever switched on, so a question that was already visible
                ' stays visible when the test fails.
                InteriorCapGlazeColor.Visible = True
            End If
        End If

        Me.ValidateCurrentQuestion(InteriorCapGlazeColor, SourceWindow)
    End Sub

    Private Sub Validate_CustomScreenColorQuestion(ByVal SourceWindow As AWindow, ByRef CustomScreenColor As Question, ByRef FirstCustomExteriorMilenixColorCode As Question, ByRef SecondCustomExteriorMilenixColorCode As Question, ByRef ThirdCustomExteriorMilenixColorCode As Question, ByRef FourthCustomExteriorMilenixColorCode As Question, ByRef FifthCustomExteriorMilenixColorCode As Question, ByRef FirstCustomInteriorMilenixColorCode As Question, ByRef SecondCustomInteriorMilenixColorCode As Question, ByRef ThirdCustomInteriorMilenixColorCode As Question, ByRef FourthCustomInteriorMilenixColorCode As Question, ByRef FifthCustomInteriorMilenixColorCode As Question)
        If CustomScreenColor Is Nothing Then Exit Sub

        Dim ScreenColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Screen Color", True, "")

        ' After the null check, this routine changes nothing on the screen color question itself
        ' and only runs the validation pass with Nothing as the window.
        Me.ValidateCurrentQuestion(CustomScreenColor, Nothing)
    End Sub

    ''' <summary>
    ''' Shows the custom exterior coating color question when any of five coating color answers
    ''' contains the text "Custom".
    ''' </summary>
    Private Sub Validate_CustomCoatingColorQuestions(ByVal SourceWindow As AWindow, ByRef CustomExteriorCoatingColor As Question)
        If CustomExteriorCoatingColor Is Nothing Then Exit Sub

        Dim ExteriorCoatingColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Color", True, "")
        Dim ExteriorCoatingSashColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Sash Color", True, "")
        Dim ExteriorCoatingDividedLiteBarColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Divided Lite Bar Color", True, "")
        Dim ExteriorCoatingFrameColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Frame Color", True, "")
        Dim ExteriorCoatingCasingColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Casing/Accessories Color", True, "")

        ' Contains is an ordinal, case-sensitive substring test, so "1st Custom Color" matches but
        ' "custom" does not. An empty value never matches. Or evaluates all five tests rather than
        ' stopping at the first match.
        If ExteriorCoatingColorValue.Contains("Custom") Or ExteriorCoatingSashColorValue.Contains("Custom") Or _
           ExteriorCoatingDividedLiteBarColorValue.Contains("Custom") Or ExteriorCoatingFrameColorValue.Contains("Custom") Or _
           ExteriorCoatingCasingColorValue.Contains("Custom") Then

            CustomExteriorCoatingColor.Visible = True

        End If

        ' The question is validated even when no coating color is custom, with its visibility left
        ' as it was.
        Me.ValidateCurrentQuestion(CustomExteriorCoatingColor, Nothing)
    End Sub

    ''' <summary>
    ''' Works out the exterior film frame, sash and casing color questions. It sets their visibility
    ''' from the product and unit type, hides some answers, and can auto-fill the frame and sash
    ''' answers from Exterior Feature values. Finally it hands each question, with its list of
    ''' answer names, to ValidateInternalAnswers and then to ValidateCurrentQuestion.
    ''' </summary>
    Private Sub Validate_ExteriorFilmColor(ByVal SourceWindow As AWindow, ByRef ExteriorFilmFrameColor As Question, ByRef ExteriorFilmSashColor As Question, ByRef ExteriorFilmCasingColor As Question)
        ' All three questions must exist; if any is Nothing, none of them is touched or validated.
        If ExteriorFilmFrameColor Is Nothing Then Exit Sub
        If ExteriorFilmSashColor Is Nothing Then Exit Sub
        If ExteriorFilmCasingColor Is Nothing Then Exit Sub

        ' These lists collect answer names for each question. They are filled in the same order
        ' for all three questions and passed to ValidateInternalAnswers near the end.
        Dim ExteriorFrameColorArray As New List(Of String)
        Dim ExteriorSashColorArray As New List(Of String)
        Dim ExteriorCasingColorArray As New List(Of String)

        Dim IsForgent As Boolean = CC_IsForgent(SourceWindow)
        Dim IsCasement As Boolean = CC_IsCasement(SourceWindow)
        Dim IsAwning As Boolean = CC_IsAwning(SourceWindow)
        Dim IsDoubleHung As Boolean = CC_IsDoubleHung(SourceWindow)
        Dim IsDoubleHungStudio As Boolean = CC_IsDoubleHungStudio(SourceWindow)
        Dim IsForgentDirectSet As Boolean = CC_IsForgentDirectSet(SourceWindow)
        Dim IsFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(SourceWindow)
        Dim IsFSCSlidingDoorTransom As Boolean = CC_IsFSCSlidingDoorTransom(SourceWindow)
        Dim IsSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(SourceWindow)
        Dim IsSlidingDoor As Boolean = CC_IsSlidingDoor(SourceWindow)
        Dim IsFourForty As Boolean = CC_Is4500(SourceWindow)
        Dim IsFourFortyFixed As Boolean = CC_Is4500Fixed(SourceWindow)
        Dim IsExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
        Dim IsTiltTurn As Boolean = CC_IsTiltTurn(SourceWindow)
        Dim IsTiltSlideDoor As Boolean = CC_IsTiltSlideDoor(SourceWindow)
        Dim IsCasingOrJamb As Boolean = CC_IsComponentPartsExtensionJambs(SourceWindow)
        Dim IsIntCasing As Boolean = CC_IsComponentPartsIntCasing(SourceWindow)

        Dim IsDevUser As Boolean = CC_IsUserOnDevServer(SourceWindow)

        Dim IsGlazingBead As Boolean = CC_IsComponentPartsGlazingBead(SourceWindow)

        Dim UnitTypeValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim ModelValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        ' Unlike the other lookups, this reads the casing choice from SourceWindow.ParentWrapping
        ' rather than from the window itself.
        Dim ExteriorFilmColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        Dim ScreenReceiverKitValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen Receiver Kit", True, "")
        Dim BaseColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Base Color", True, "")

        Dim FourFortyPSDTransom As Single
        ' The panel count stays at 0 when there is no parent windowset or no "Number of Panels
        ' Wide" layout question. In that case the sliding-door half of the next test can never
        ' match.
        If Not SourceWindow.ParentWindowset Is Nothing AndAlso Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then FourFortyPSDTransom = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        ' AndAlso binds tighter than OrElse, so this reads as IsFourForty AndAlso
        ' (IsSlidingDoorTransom OrElse (IsSlidingDoor AndAlso panels = 1)). For example, a 4500
        ' sliding door with 1 panel wide becomes fixed, while one with 2 panels keeps the
        ' CC_Is4500Fixed result.
        If IsFourForty AndAlso (IsSlidingDoorTransom OrElse IsSlidingDoor AndAlso FourFortyPSDTransom = 1) Then IsFourFortyFixed = True

        ' if Forgent or Forty
        If (IsForgent = True OrElse IsFourForty = True) Then

            ' Do not show Ext Film Frame Color Question for Glass Only and Screen Only Unit Type Selections
            If UnitTypeValue = "Glass Only" Or UnitTypeValue = "Screen Only" _
            Or IsCasingOrJamb Or IsIntCasing Or IsGlazingBead Then
                ' Within this branch, later steps override earlier ones, so the order matters. For
                ' a "Screen Only" tilt-turn unit with a receiver kit, the frame question is hidden
                ' here and then shown again just below.
                ExteriorFilmFrameColor.Visible = False
                ExteriorFilmSashColor.Visible = False
            End If

            ' The plain And evaluates all three tests. All three must hold to reveal the frame
            ' question.
            If UnitTypeValue = "Screen Only" And IsTiltTurn = True And ScreenReceiverKitValue = "Yes" Then
                ExteriorFilmFrameColor.Visible = True
            End If

            ' Do not show Ext Film Frame Color Question for Sash Only Unit Types
            If UnitTypeValue = "Sash Only" Then ExteriorFilmFrameColor.Visible = False

            ' Because AndAlso binds tighter, direct-set and fixed 4500 units hide the sash
            ' question for any unit type. The product-type list hides it only when Unit Type is
            ' "Frame Only".
            If IsForgentDirectSet = True OrElse IsFourFortyFixed = True _
            OrElse (IsCasement = True OrElse IsAwning = True OrElse IsDoubleHung = True _
            OrElse IsDoubleHungStudio = True OrElse IsExteriorDoor = True OrElse IsSlidingDoor = True _
            OrElse IsTiltTurn = True OrElse IsTiltSlideDoor = True) AndAlso UnitTypeValue = "Frame Only" _
            Then
                ExteriorFilmSashColor.Visible = False
            End If

            ' The casing color question appears for any casing answer except "No Casing" or empty.
            ' Like the other casing checks, it is only ever switched on here.
            If ExteriorFilmColorValue <> "No Casing" AndAlso ExteriorFilmColorValue <> "" Then
                ExteriorFilmCasingColor.Visible = True
            End If

            ' A glazing-bead component part kit had its sash question hidden above. It is shown
            ' again here unless the Model contains "Glastra/Wood".
            If Not ModelValue.Contains("Glastra/Wood") AndAlso UnitTypeValue = "Component Part Kit" AndAlso IsGlazingBead Then
                ExteriorFilmSashColor.Visible = True
            End If
        Else
            ' Products that are neither Forgent nor 4500 always have the frame and sash questions
            ' hidden. The casing question's visibility is left as it was.
            ExteriorFilmFrameColor.Visible = False
            ExteriorFilmSashColor.Visible = False
        End If

        ' Every list starts with the three custom color names, in order: 1st, 2nd, then 3rd.
        ExteriorFrameColorArray.Add("1st Custom Color")
        ExteriorSashColorArray.Add("1st Custom Color")
        ExteriorCasingColorArray.Add("1st Custom Color")
        ExteriorFrameColorArray.Add("2nd Custom Color")
        ExteriorSashColorArray.Add("2nd Custom Color")
        ExteriorCasingColorArray.Add("2nd Custom Color")
        ExteriorFrameColorArray.Add("3rd Custom Color")
        ExteriorSashColorArray.Add("3rd Custom Color")
        ExteriorCasingColorArray.Add("3rd Custom Color")

        ' Silver and Moondance are added to all three lists only for Forgent and the two FSC
        ' sliding door types.
        If IsForgent = True OrElse IsFSCSlidingDoor = True OrElse IsFSCSlidingDoorTransom = True Then
            ExteriorFrameColorArray.Add("Silver")
            ExteriorSashColorArray.Add("Silver")
            ExteriorCasingColorArray.Add("Silver")
            ExteriorFrameColorArray.Add("Moondance")
            ExteriorSashColorArray.Add("Moondance")
            ExteriorCasingColorArray.Add("Moondance")
        End If

        ' Hides Silver and Moondance on all three questions for a Sahara base color, or for a 4500
        ' that is not an FSC sliding door or transom. The names may still be in the lists built
        ' above.
        If BaseColorValue = "Sahara" OrElse (IsFourForty AndAlso Not IsFSCSlidingDoor And Not IsFSCSlidingDoorTransom) Then
            ExteriorFilmFrameColor.Answers.SetVisible(False, "Silver")
            ExteriorFilmSashColor.Answers.SetVisible(False, "Silver")
            ExteriorFilmCasingColor.Answers.SetVisible(False, "Silver")
            ExteriorFilmFrameColor.Answers.SetVisible(False, "Moondance")
            ExteriorFilmSashColor.Answers.SetVisible(False, "Moondance")
            ExteriorFilmCasingColor.Answers.SetVisible(False, "Moondance")
        End If

        ' The casing question never offers the base color as an answer. A Sahara base hides the
        ' Sahara casing answer, and a Cloud base hides the Cloud casing answer.
        If BaseColorValue = "Sahara" Then
            ExteriorFilmCasingColor.Answers.SetVisible(False, "Sahara")
        ElseIf BaseColorValue = "Cloud" Then
            ExteriorFilmCasingColor.Answers.SetVisible(False, "Cloud")
        End If

        ' For non-FSC 4500 units, both Sahara and Cloud are hidden on the casing question,
        ' whatever the base color is.
        If IsFourForty AndAlso Not IsFSCSlidingDoor And Not IsFSCSlidingDoorTransom Then
            ExteriorFilmCasingColor.Answers.SetVisible(False, "Sahara")
            ExteriorFilmCasingColor.Answers.SetVisible(False, "Cloud")
        End If

        ' CR 40172 : Unable to edit Film Design or Color values in GSL when the instructional question "Display Unit" = "No"
        ' Added CanTranslate criteria
        If QATranslate_IsTranslateAllowed(SourceWindow, 2) Then

            ' Auto-filling applies only to 4500 units that are not FSC sliding doors or transoms.
            ' Those lookups pass False as the fourth argument, while Display Unit passes True.
            If IsFourForty AndAlso Not IsFSCSlidingDoor And Not IsFSCSlidingDoorTransom Then
                Dim TranslateDirection As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature", False, "")
                Dim FilmColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature Color", False, "")
                Dim FilmFrameColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature Frame Color", False, "")
                Dim FilmSashColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature Sash Color", False, "")
                Dim MatchAllColorsValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Match All Exterior Feature Colors", False, "")
                ' Display Unit is read from the parent wrapping, like the casing choice above.
                Dim DisplayUnitValue As String = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Display Unit", True, "")

                ' Only a Display Unit answer of "No" triggers auto-filling. Any other value,
                ' including empty, leaves the frame and sash answers untouched.
                If DisplayUnitValue = "No" Then

                    ' Populate Frame Color Answer
                    If (TranslateDirection = "EXOFOL - Other Colors") OrElse (TranslateDirection = "Aluminum Cladding") Then
                        ' The first matching branch wins, in this order: Exterior Feature
                        ' direction, then "None", then Bronze, Silver and Midnight, then 1st
                        ' custom. For example, Feature Color "Bronze" with Match All "No" and
                        ' Frame Color "Silver" skips Bronze and selects Silver.
                        If Not ExteriorFilmFrameColor.Answers("1st Custom Color") Is Nothing Then
                            If ExteriorFilmFrameColor.Answers("1st Custom Color").Visible Then
                                ExteriorFilmFrameColor.CurrentAnswer = ExteriorFilmFrameColor.Answers("1st Custom Color")
                                ExteriorFilmFrameColor.AnsweredBy = AnsweredBy.Translation
                            End If
                        End If
                    ElseIf (FilmColorValue = "None") OrElse _
                    (FilmFrameColorValue = "None") Then
                        ' "None" on either the shared color or the frame-specific color wins
                        ' before any named color is considered. Match All is not checked here.
                        If Not ExteriorFilmFrameColor.Answers("None") Is Nothing Then
                            ExteriorFilmFrameColor.CurrentAnswer = ExteriorFilmFrameColor.Answers("None")
                            ExteriorFilmFrameColor.AnsweredBy = AnsweredBy.Translation
                        End If
                    ElseIf (FilmColorValue = "Bronze" AndAlso MatchAllColorsValue = "Yes") OrElse _
                    (FilmFrameColorValue = "Bronze" AndAlso MatchAllColorsValue = "No") Then
                        ' When Match All is "Yes", the shared Feature Color decides. When it is
                        ' "No", the frame-specific color decides. Any other Match All value makes
                        ' the named-color branches fail.
                        If Not ExteriorFilmFrameColor.Answers("Bronze") Is Nothing Then
                            ExteriorFilmFrameColor.CurrentAnswer = ExteriorFilmFrameColor.Answers("Bronze")
                            ExteriorFilmFrameColor.AnsweredBy = AnsweredBy.Translation
                        End If
                    ElseIf (FilmColorValue = "Silver" AndAlso MatchAllColorsValue = "Yes") OrElse _
                    (FilmFrameColorValue = "Silver" AndAlso MatchAllColorsValue = "No") Then
                        ' This branch only sets the answer if "Silver" exists. Unlike the
                        ' custom-color branches, it does not check whether the answer is visible.
                        If Not ExteriorFilmFrameColor.Answers("Silver") Is Nothing Then
                            ExteriorFilmFrameColor.CurrentAnswer = ExteriorFilmFrameColor.Answers("Silver")
                            ExteriorFilmFrameColor.AnsweredBy = AnsweredBy.Translation
                        End If
                    ElseIf (FilmColorValue = "Midnight" AndAlso MatchAllColorsValue = "Yes") OrElse _
                    (FilmFrameColorValue = "Midnight" AndAlso MatchAllColorsValue = "No") Then
                        If Not ExteriorFilmFrameColor.Answers("Midnight") Is Nothing Then
                            ExteriorFilmFrameColor.CurrentAnswer = ExteriorFilmFrameColor.Answers("Midnight")
                            ExteriorFilmFrameColor.AnsweredBy = AnsweredBy.Translation
                        End If
                    ElseIf (FilmColorValue = "1st Custom Color") OrElse (FilmFrameColorValue = "1st Custom Color") Then
                        ' The custom answer is chosen only when it exists and is still visible.
                        ' Otherwise the current answer and AnsweredBy stay as they were.
                        If Not ExteriorFilmFrameColor.Answers("1st Custom Color") Is Nothing Then
                            If ExteriorFilmFrameColor.Answers("1st Custom Color").Visible Then
                                ExteriorFilmFrameColor.CurrentAnswer = ExteriorFilmFrameColor.Answers("1st Custom Color")
                                ExteriorFilmFrameColor.AnsweredBy = AnsweredBy.Translation
                            End If
                        End If
                    End If

                    ' Populate Sash Color Answer
                    If TranslateDirection = "EXOFOL - Other Colors" OrElse TranslateDirection = "Aluminum Cladding" Then
                        ' The sash answer follows the same branch order as the frame answer, but
                        ' it uses the sash-specific value where the frame used the frame value.
                        If Not ExteriorFilmSashColor.Answers("1st Custom Color") Is Nothing Then
                            If ExteriorFilmSashColor.Answers("1st Custom Color").Visible Then
                                ExteriorFilmSashColor.CurrentAnswer = ExteriorFilmSashColor.Answers("1st Custom Color")
                                ExteriorFilmSashColor.AnsweredBy = AnsweredBy.Translation
                            End If
                        End If
                    ElseIf FilmColorValue = "None" OrElse FilmSashColorValue = "None" Then
                        ' This branch selects "None" whenever either the shared color or the sash
                        ' color is "None". No visibility check is made.
                        If Not ExteriorFilmSashColor.Answers("None") Is Nothing Then
                            ExteriorFilmSashColor.CurrentAnswer = ExteriorFilmSashColor.Answers("None")
                            ExteriorFilmSashColor.AnsweredBy = AnsweredBy.Translation
                        End If
                    ElseIf (FilmColorValue = "Bronze" AndAlso MatchAllColorsValue = "Yes") OrElse _
                    (FilmSashColorValue = "Bronze" AndAlso MatchAllColorsValue = "No") Then
                        If Not ExteriorFilmSashColor.Answers("Bronze") Is Nothing Then
                            ExteriorFilmSashColor.CurrentAnswer = ExteriorFilmSashColor.Answers("Bronze")
                            ExteriorFilmSashColor.AnsweredBy = AnsweredBy.Translation
                        End If
                    ElseIf (FilmColorValue = "Silver" AndAlso MatchAllColorsValue = "Yes") OrElse _
                    (FilmSashColorValue = "Silver" AndAlso MatchAllColorsValue = "No") Then
                        If Not ExteriorFilmSashColor.Answers("Silver") Is Nothing Then
                            ExteriorFilmSashColor.CurrentAnswer = ExteriorFilmSashColor.Answers("Silver")
                            ExteriorFilmSashColor.AnsweredBy = AnsweredBy.Translation
                        End If
                    ElseIf (FilmColorValue = "Midnight" AndAlso MatchAllColorsValue = "Yes") OrElse _
                    (FilmSashColorValue = "Midnight" AndAlso MatchAllColorsValue = "No") Then
                        If Not ExteriorFilmSashColor.Answers("Midnight") Is Nothing Then
                            ExteriorFilmSashColor.CurrentAnswer = ExteriorFilmSashColor.Answers("Midnight")
                            ExteriorFilmSashColor.AnsweredBy = AnsweredBy.Translation
                        End If
                    ElseIf (FilmColorValue = "1st Custom Color") OrElse (FilmSashColorValue = "1st Custom Color") Then
                        ' As for the frame, the custom sash answer is set only if it is visible,
                        ' and AnsweredBy is marked as Translation.
                        If Not ExteriorFilmSashColor.Answers("1st Custom Color") Is Nothing Then
                            If ExteriorFilmSashColor.Answers("1st Custom Color").Visible Then
                                ExteriorFilmSashColor.CurrentAnswer = ExteriorFilmSashColor.Answers("1st Custom Color")
                                ExteriorFilmSashColor.AnsweredBy = AnsweredBy.Translation
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Each question is paired with its own list, and all of this runs after the visibility and
        ' answer changes above.
        ValidateInternalAnswers(SourceWindow, ExteriorFilmFrameColor, ExteriorFrameColorArray)
        ValidateInternalAnswers(SourceWindow, ExteriorFilmSashColor, ExteriorSashColorArray)
        ValidateInternalAnswers(SourceWindow, ExteriorFilmCasingColor, ExteriorCasingColorArray)

        ' The final validation runs last for all three questions, after the answer lists have been
        ' processed, and always with SourceWindow as the second argument.
        Me.ValidateCurrentQuestion(ExteriorFilmFrameColor, SourceWindow)
        Me.ValidateCurrentQuestion(ExteriorFilmSashColor, SourceWindow)
        Me.ValidateCurrentQuestion(ExteriorFilmCasingColor, SourceWindow)
    End Sub


#End Region


End Class
