' Decides which finish-related questions a window shows and which answers they offer, going by
' that window's current back-end answers and the CC_ product checks. Each validator returns at
' once if its question lookup gave Nothing. Otherwise it reads plain strings through
' GetQuestionCurrentBackEndValue and switches the question and its answers to visible, hides some,
' and ends by calling ValidateCurrentQuestion once the visibility is settled. Only the interior
' casing finish validator reaches past its own window. It copies one casing finish into every
' window of the parent window group and locks it there.
Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary

#Region "Wood Species Color Match"
    Private Sub Validate_WoodSpeciesColorMatch(ByVal SourceWindow As AWindow, ByRef WoodSpeciesColorMatch As Question)
        ' With no question object there is nothing to filter, so ValidateInternalAnswers and
        ' ValidateCurrentQuestion are skipped as well.
        If WoodSpeciesColorMatch Is Nothing Then Exit Sub 'Lookup failure

        ' Both lists go to ValidateInternalAnswers at the end. CustomPS collects all four answer
        ' names, while CustomPV receives only "No".
        Dim CustomPS As New List(Of String)
        Dim CustomPV As New List(Of String)

        Dim IsUltra As Boolean = CC_IsUltra(SourceWindow)
        Dim IsHeritage As Boolean = CC_IsHeritage(SourceWindow)
        Dim IsDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
        Dim IsVistaLuxe As Boolean = CC_IsVistaLuxe(SourceWindow)
        Dim IsVivante As Boolean = CC_IsVivante(SourceWindow)
        Dim IsDevServer = CC_IsUserOnDevServer(SourceWindow)
        Dim IsInternal = CC_IsInternal(SourceWindow)
        Dim IsSingle As Boolean = CC_IsSingleSliding(SourceWindow)
        Dim IsDouble As Boolean = CC_IsDoubleSliding(SourceWindow)
        Dim IsTriple As Boolean = CC_IsTripleSliding(SourceWindow)
        Dim IsQuad As Boolean = CC_IsQuadSliding(SourceWindow)

        ' The checks below compare these back-end strings for exact equality, so a value only
        ' counts when it matches one of the listed literals.
        Dim UnitTypeCurrentString As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim CurrentModel As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        Dim CurrentExteriorFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish")
        Dim CurrentSashExteriorFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish")
        Dim CurrentFrameExteriorFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish")
        Dim CurrentInteriorFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Finish")
        Dim CurrentSashInteriorFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Finish")
        Dim CurrentFrameInteriorFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish")
        Dim CurrentScreenFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Screen Finish")
        Dim CurrentFrameChangeSpecies As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Change Species")
        Dim CurrentSashSpecies As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Sash Species")
        Dim CurrentFrameSpecies As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Frame Species")
        Dim CurrentFrameSpeciesChange As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Change Frame Species")
        Dim CurrentScreenSpecies As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Screen Species")
        Dim CurrentSpecies As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Species")
        Dim CurrentScreen As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen")
        'If SourceWindow can offer this Question
        If UnitTypeCurrentString = "Complete Unit" Or UnitTypeCurrentString = "Mull Kit" Or UnitTypeCurrentString = "Frame Only" Or UnitTypeCurrentString = "Sill Only" Or UnitTypeCurrentString = "Sash Only" Or UnitTypeCurrentString = "Screen Only" And IsDoor = False Then
            ' This runs for the listed unit types. And binds tighter than Or, so IsDoor = False is
            ' tested only together with "Screen Only", and the other unit types get here whether
            ' or not the window is a door.
            WoodSpeciesColorMatch.Visible = True
            CustomPS.Add("No")
            CustomPV.Add("No")
            CustomPS.Add("Visible Interior")
            CustomPS.Add("Visible Exterior")
            CustomPS.Add("Visible Interior and Exterior")
            ' Exterior and interior finishes use the same four-value set: Unfinished, Double Coat
            ' Clear, and the two stain finishes. Either the frame or the sash value can satisfy
            ' each side. This branch never calls HideAllAnswers, so it only adds visibility to all
            ' four answers.
            If (CurrentFrameExteriorFinish = "Unfinished" Or CurrentSashExteriorFinish = "Unfinished" Or CurrentFrameExteriorFinish = "Stain with Double Coat Sealer" Or CurrentSashExteriorFinish = "Stain with Double Coat Sealer" Or CurrentFrameExteriorFinish = "Double Coat Clear" Or CurrentSashExteriorFinish = "Double Coat Clear" Or CurrentFrameExteriorFinish = "Stain with Clear Top Coat" Or CurrentSashExteriorFinish = "Stain with Clear Top Coat") And (CurrentFrameInteriorFinish = "Unfinished" Or CurrentSashInteriorFinish = "Unfinished" Or (CurrentFrameInteriorFinish = "Double Coat Clear" Or CurrentSashInteriorFinish = "Double Coat Clear") Or (CurrentFrameInteriorFinish = "Stain with Double Coat Sealer" Or CurrentSashInteriorFinish = "Stain with Double Coat Sealer" Or CurrentFrameInteriorFinish = "Stain with Clear Top Coat" Or CurrentSashInteriorFinish = "Stain with Clear Top Coat")) Then
                WoodSpeciesColorMatch.Visible = True
                WoodSpeciesColorMatch.Answers("No").Visible = True
                WoodSpeciesColorMatch.Answers("Visible Exterior").Visible = True
                WoodSpeciesColorMatch.Answers("Visible Interior").Visible = True
                WoodSpeciesColorMatch.Answers("Visible Interior and Exterior").Visible = True
            ElseIf CurrentFrameExteriorFinish = "Unfinished" Or CurrentSashExteriorFinish = "Unfinished" Or CurrentFrameExteriorFinish = "Stain with Double Coat Sealer" Or CurrentSashExteriorFinish = "Stain with Double Coat Sealer" Or CurrentFrameExteriorFinish = "Stain with Clear Top Coat" Or CurrentSashExteriorFinish = "Stain with Clear Top Coat" Or CurrentFrameExteriorFinish = "Double Coat Clear" Or CurrentSashExteriorFinish = "Double Coat Clear" Then
                ' Only the exterior side qualifies here. For example, frame exterior "Unfinished"
                ' with both interior finishes "Painted" leaves exactly "No" and "Visible
                ' Exterior".
                WoodSpeciesColorMatch.HideAllAnswers()
                WoodSpeciesColorMatch.Answers("No").Visible = True
                WoodSpeciesColorMatch.Answers("Visible Exterior").Visible = True
            ElseIf CurrentFrameInteriorFinish = "Unfinished" Or CurrentSashInteriorFinish = "Unfinished" Or CurrentFrameInteriorFinish = "Double Coat Clear" Or CurrentSashInteriorFinish = "Double Coat Clear" Or CurrentFrameInteriorFinish = "Stain with Double Coat Sealer" Or CurrentSashInteriorFinish = "Stain with Double Coat Sealer" Or CurrentFrameInteriorFinish = "Stain with Clear Top Coat" Or CurrentSashInteriorFinish = "Stain with Clear Top Coat" Then
                ' The interior side qualifies and the exterior side did not, since the earlier
                ' branches were checked first. This leaves "No" and "Visible Interior".
                WoodSpeciesColorMatch.HideAllAnswers()
                WoodSpeciesColorMatch.Answers("No").Visible = True
                WoodSpeciesColorMatch.Answers("Visible Interior").Visible = True
            ElseIf (CurrentScreen = "Swinging Screen" Or CurrentScreen = "Retractable Screen") And (CurrentScreenFinish = "Unfinished" Or CurrentScreenFinish = "Double Coat Clear" Or CurrentScreenFinish = "Stain with Double Coat Sealer" Or CurrentScreenFinish = "Stain with Clear Top Coat") Then
                ' This is checked only when neither frame nor sash finish qualified. A swinging or
                ' retractable screen with a qualifying screen finish offers "Visible Interior",
                ' not a screen-specific answer.
                WoodSpeciesColorMatch.HideAllAnswers()
                WoodSpeciesColorMatch.Answers("No").Visible = True
                WoodSpeciesColorMatch.Answers("Visible Interior").Visible = True
            Else
                ' This is the fallback when no finish qualifies: the question stays shown but
                ' offers only "No".
                WoodSpeciesColorMatch.Visible = True
                WoodSpeciesColorMatch.HideAllAnswers()
                WoodSpeciesColorMatch.Answers("No").Visible = True
            End If
            ' This runs after the finish cascade, so a Pine condition overrides whatever answers
            ' it opened and cuts the list back to "No". For example, an exterior-only match that
            ' would offer "Visible Exterior" ends up with only "No" when Change Species is "Leave
            ' All Pine".
            If CurrentFrameChangeSpecies = "Leave All Pine" Or CurrentFrameSpeciesChange = "Leave All Pine" Or CurrentScreenSpecies = "Pine" Or (IsDoor = True And CurrentModel = "Craftsman" And ((CurrentFrameSpeciesChange = "Leave All Pine" And CurrentSashSpecies <> "Pine") Or (CurrentFrameSpeciesChange = "Leave All Pine" And CurrentSashSpecies = "Pine"))) Then
                WoodSpeciesColorMatch.Visible = True
                WoodSpeciesColorMatch.HideAllAnswers()
                WoodSpeciesColorMatch.Answers("No").Visible = True
            End If
        End If

        ' This sits outside the unit-type block, so it hides the question even after the steps
        ' above made it visible. The grouping is (Screen Only without a swinging or retractable
        ' screen) Or another shape.
        If UnitTypeCurrentString = "Screen Only" And CurrentScreen <> "Swinging Screen" And CurrentScreen <> "Retractable Screen" Or CC_IsOtherShape(SourceWindow) Then WoodSpeciesColorMatch.Visible = False
        ' Screen-only retractable screens on single, double, triple or quad sliding units are
        ' hidden as well, even though the screen branch above could have shown them.
        If (IsSingle = True Or IsDouble = True Or IsTriple = True Or IsQuad = True) And UnitTypeCurrentString = "Screen Only" And CurrentScreen = "Retractable Screen" Then WoodSpeciesColorMatch.Visible = False

        ' This is called even when the unit type matched nothing; in that case Visible keeps
        ' whatever value it had before this method, unless lines above set it False.
        ValidateInternalAnswers(SourceWindow, WoodSpeciesColorMatch, CustomPS, CustomPV)

        ' This comes last, so the validation sees the final visibility of the question and of its
        ' answers.
        ValidateCurrentQuestion(WoodSpeciesColorMatch, SourceWindow)
    End Sub
#End Region

#Region "Interior Casing Finish"
    ''' <summary>
    ''' Shows the casing finish question only when a real casing is present. It then spreads one
    ''' casing finish, and any custom text, to the other windows of the same window group.
    ''' </summary>
    Private Sub Validate_InteriorCasingFinishQuestion(ByVal SourceWindow As AWindow, ByRef InteriorCasingFinish As Question, ByRef CustomInteriorCasingFinish As Question)
        Dim TempString As String, InteriorCasingFinishValue As String, CustomInteriorCasingFinishValue As String
        ' Or evaluates both tests; either lookup failure skips everything, including the
        ' ValidateCurrentQuestion calls at the end.
        If InteriorCasingFinish Is Nothing Or CustomInteriorCasingFinish Is Nothing Then Exit Sub 'Lookup failure

        If (CC_IsVinyl(SourceWindow) = True Or
        CC_IsFSCSwingingDoorTransom(SourceWindow) = True) Then
            ' The casing answer is read from the parent wrapping, not from the window itself.
            Dim CurrentCasing As String = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories")
            ' Empty, "None", the drywall receptors and the frame expander count as no casing, and
            ' so does any value containing "Mull Cover" as a substring.
            If CurrentCasing <> "None" And CurrentCasing <> "" And CurrentCasing <> "Drywall Receptor - 3 sides" And CurrentCasing <> "Drywall Receptor - 4 sides" And CurrentCasing <> "Frame Expander" And CurrentCasing <> "Drywall Receptor" And Not CurrentCasing.Contains("Mull Cover") Then
                InteriorCasingFinish.Visible = True
                ' Transom units are limited to "Unfinished" and "Primed Latex".
                If CC_IsFSCSwingingDoorTransom(SourceWindow) = True Then
                    InteriorCasingFinish.HideAllAnswers()
                    InteriorCasingFinish.Answers.SetVisible(True, "Unfinished")
                    InteriorCasingFinish.Answers.SetVisible(True, "Primed Latex")
                End If
                ' An empty value means no source window has been found yet in the walk below.
                InteriorCasingFinishValue = ""
                CustomInteriorCasingFinishValue = ""
                'here you have determined that the current window which uses the wrapping with casing is using one of the applicable products.  Check if any orphaned casing window applied it the values for the orphaned window
                If SourceWindow.ParentWindowset IsNot Nothing Then
                    Dim ParentGroup As WindowGroup = SourceWindow.ParentWindowset.ParentWindowGroup
                    If ParentGroup IsNot Nothing Then
                        For Each [set] As Windowset In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                            For Each win As Window In [set].Windows
                                TempString = GetQuestionCurrentBackEndValue(win, "Species-Finish-Color", "Interior Casing/Accessories Finish")
                                ' The first window with a non-empty finish becomes the source;
                                ' windows with an empty finish before it leave the value empty.
                                ' For example, with windows "", "Primed Latex", "Unfinished", the
                                ' third window is set to "Primed Latex" and locked, while the
                                ' source window itself is not locked.
                                If InteriorCasingFinishValue = "" Then
                                    InteriorCasingFinishValue = TempString
                                    ' A finish containing "Custom" also shows the custom question
                                    ' and captures the source window's custom text to copy.
                                    If TempString.Contains("Custom") Then
                                        CustomInteriorCasingFinish.Visible = True
                                        CustomInteriorCasingFinishValue = win.QuestionGroups("Species-Finish-Color").Questions("Custom Interior Casing/Accessories Finish").CurrentStringValue.ToString
                                    End If
                                Else
                                    If InteriorCasingFinishValue <> "" Then
                                        ' Each later window takes the source value and is locked,
                                        ' so it cannot diverge from the source.
                                        win.QuestionGroups("Species-Finish-Color").Questions("Interior Casing/Accessories Finish").SetCurrentAnswer(InteriorCasingFinishValue)
                                        win.QuestionGroups("Species-Finish-Color").Questions("Interior Casing/Accessories Finish").Locked = True
                                        ' Custom text is copied and locked only when the source
                                        ' window carried some.
                                        If CustomInteriorCasingFinishValue <> "" Then
                                            win.QuestionGroups("Species-Finish-Color").Questions("Custom Interior Casing/Accessories Finish").CurrentStringValue = CustomInteriorCasingFinishValue
                                            win.QuestionGroups("Species-Finish-Color").Questions("Custom Interior Casing/Accessories Finish").Locked = True
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End If
                End If
            End If
        End If
        ' These run on every path that passes the lookup check, including windows with no casing.
        ValidateCurrentQuestion(InteriorCasingFinish)
        ValidateCurrentQuestion(CustomInteriorCasingFinish)
    End Sub
#End Region

#Region "Match Interior Colors"
    ''' <summary>
    ''' Turns the question on when an interior finish is one that can be color-matched. It never
    ''' sets Visible to False, so an earlier visibility state is kept when neither check applies.
    ''' </summary>
    Private Sub Validate_MatchInteriorColorsQuestion(ByVal SourceWindow As AWindow, ByRef MatchInteriorColors As Question)
        If MatchInteriorColors Is Nothing Then Exit Sub 'Lookup failure

        Dim Interior As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Finish")
        Dim SashInterior As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Finish")
        Dim FrameInterior As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish")
        Dim UnitTypeCurrentString As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim IsForgent As Boolean = CC_IsForgent(SourceWindow)
        Dim IsAnyForgent As Boolean = CC_IsAnyForgent(SourceWindow)

        'If any window offers Question then show

        If (UnitTypeCurrentString = "Complete Unit" Or UnitTypeCurrentString = "Mull Kit") Then
            ' Any listed overall interior finish is enough to show the question.
            Select Case Interior
                Case "K-Kron2", "Stain with Single Coat Sealer", "Stain with Double Coat Sealer", "Colored Prefinish", "Painted", "Stain with Clear Top Coat", "Custom Latex", "Custom Clear"

                    MatchInteriorColors.Visible = True
            End Select
        End If

        If (UnitTypeCurrentString = "Complete Unit" Or UnitTypeCurrentString = "Mull Kit") Then
            ' The sash list adds "Interior Paint", which the overall interior finish list does not
            ' include.
            Select Case SashInterior
                Case "K-Kron2", "Stain with Single Coat Sealer", "Stain with Double Coat Sealer", "Colored Prefinish", "Painted", "Stain with Clear Top Coat", "Interior Paint", "Custom Latex", "Custom Clear"
                    ' Frame and sash must carry the identical string. For example, sash "Painted"
                    ' with frame "Painted" shows the question, while sash "Painted" with frame
                    ' "Custom Clear" does not show it here.
                    If FrameInterior = SashInterior Then
                        MatchInteriorColors.Visible = True
                        ' For these products only "Yes" is left visible among the answers.
                        If IsAnyForgent Then
                            MatchInteriorColors.HideAllAnswers()
                            MatchInteriorColors.Answers.SetVisible(True, "Yes")
                        End If
                    End If
            End Select
        End If

        ' This runs after both checks, so it sees the final visibility.
        ValidateCurrentQuestion(MatchInteriorColors)
    End Sub
#End Region

End Class
