' Works out which interior color questions a window shows (overall interior, sash, frame,
' divided-lite bar, extension jamb) and which answers each one offers. It reads the finish, unit
' and match-all answers already chosen on the window. It then runs through five finish selects in
' a fixed order: interior, sash, frame, grille and bar. Each question it shows gets its answer
' list from ValidateColorAnswersFromTable. Special cases then hide or replace answers, and the
' first interior color found across the window group is copied onto every other window there.
' ValidateCurrentQuestion runs only after all of this, so each current answer is checked against
' the final filtered answer lists.
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.VSAPKLibrary
Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary
    ''' <summary>
    ''' Within this method a question's Visible is only ever set to True, never False, so every
    ''' branch that matches adds a question. The early return checks four of the questions, while
    ''' ExtensionJambColor is used only in the last step.
    ''' </summary>
    Private Sub Validate_InteriorFinishColorQuestions(ByVal SourceWindow As AWindow, ByRef InteriorColor As Question, ByRef InteriorSashColor As Question, ByRef InteriorFrameColor As Question, ByRef InteriorBarColor As Question, ByRef ExtensionJambColor As Question)

        ' Or evaluates all four tests, which is harmless for Is Nothing. If any of the four
        ' questions is missing, nothing is changed.
        If InteriorColor Is Nothing Or InteriorSashColor Is Nothing Or InteriorFrameColor Is Nothing Or InteriorBarColor Is Nothing Then Return

        ' This list stays empty unless the VistaLuxe AL branch fills it. It is always passed to
        ' ValidateInternalAnswers.
        Dim lstInteriorColorOptions As New List(Of String)
        Dim boolIsDirectSet As Boolean
        Dim boolIsForgent As Boolean
        Dim boolIsForgentWindow As Boolean
        Dim boolIsInternal As Boolean
        Dim boolIsUserOnDevServer As Boolean
        Dim boolIsvistaLuxeAL As Boolean
        Dim boolIsNewKDoorPanels As Boolean
        Dim strExteriorColor As String
        Dim strInteriorColor As String
        Dim strInteriorSashColor As String
        Dim strFullFrameInteriorColor As String
        Dim strInteriorFinish As String
        Dim strInteriorSashFinish As String
        Dim strInteriorFrameFinish As String
        Dim strInteriorBarFinish As String
        Dim strExtensionJambFinish As String
        Dim strGrilleFinish As String
        Dim strWindowSashMaterial As String
        Dim strUnitType As String
        Dim boolVinylFrame As Boolean
        Dim boolIsCGImyQSashHaveColor As Boolean
        Dim strPanelColor As String

        boolIsInternal = CSSharedFunctions.CC_IsInternal(SourceWindow)
        boolIsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        boolIsvistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)

        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        strWindowSashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")
        strFullFrameInteriorColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Match All Interior Colors")
        strInteriorFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Finish")
        strInteriorSashFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Finish")
        strInteriorFrameFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Frame Finish")
        strInteriorBarFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Divided Lite Bar Finish")
        strExtensionJambFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Extension Jamb Finish")
        strGrilleFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Grille Finish")
        strExteriorColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color")

        ' A beige exterior turns "Interior Laminate" into "Interior Laminate-ExtBeige", which is
        ' both a case label below and the key given to the color table. Only strInteriorFinish
        ' changes, so the extension jamb check at the end, which re-reads the stored answer, still
        ' sees "Interior Laminate".
        If strExteriorColor = "Beige" And strInteriorFinish = "Interior Laminate" Then
            strInteriorFinish = "Interior Laminate-ExtBeige"
        End If

        boolIsDirectSet = CSSharedFunctions.CC_IsDirectSet(SourceWindow)
        boolIsNewKDoorPanels = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)
        boolIsForgent = CSSharedFunctions.CC_IsForgent(SourceWindow)
        boolIsForgentWindow = CSSharedFunctions.CC_IsAnyForgent(SourceWindow)

        Select Case strInteriorFinish
            Case "K-Kron2", "Stain with Single Coat Sealer", "Stain with Double Coat Sealer", "Painted Vinyl", "Colored Prefinish", "Interior Laminate", "Interior Laminate-ExtBeige", "Interior Laminate - Standard Colors", "Interior Laminate - Special Colors", "Painted", "Stain with Clear Top Coat", "Custom Latex", "Custom Clear"

                ' Any value other than "No", including an empty string, routes to the single
                ' InteriorColor question. Only an explicit "No" splits the color into sash and
                ' frame.
                If strFullFrameInteriorColor <> "No" Then
                    InteriorColor.Visible = True
                    Call ValidateColorAnswersFromTable(SourceWindow, strInteriorFinish, InteriorColor)

                    ' On vinyl only the 2nd to 5th custom colors are hidden, so "1st Custom Color"
                    ' stays available.
                    boolVinylFrame = CSSharedFunctions.CC_IsVinyl(SourceWindow)
                    If boolVinylFrame = True Then
                        InteriorColor.Answers("2nd Custom Color").Visible = False
                        InteriorColor.Answers("3rd Custom Color").Visible = False
                        InteriorColor.Answers("4th Custom Color").Visible = False
                        InteriorColor.Answers("5th Custom Color").Visible = False

                    End If
                Else
                    ' Direct-set units get no sash color here. The frame color below is shown in
                    ' the "No" branch whether or not the unit is direct set.
                    If Not boolIsDirectSet Then
                        InteriorSashColor.Visible = True
                        Call ValidateColorAnswersFromTable(SourceWindow, strInteriorFinish, InteriorSashColor)
                        ' Bar color from the interior finish needs both a wood removable or
                        ' performance divided lite grille and one of the four stain or prefinish
                        ' finishes.
                        If (GetGrilleAppBackEndValue(SourceWindow) = "Wood Removable") Or (GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites") Then
                            If (strInteriorFinish = "Stain with Single Coat Sealer") Or (strInteriorFinish = "Stain with Double Coat Sealer") Or (strInteriorFinish = "Colored Prefinish") Or (strInteriorFinish = "Stain with Clear Top Coat") Then
                                InteriorBarColor.Visible = True
                                Call ValidateColorAnswersFromTable(SourceWindow, strInteriorFinish, InteriorBarColor)
                            End If
                        End If
                    End If
                    InteriorFrameColor.Visible = True
                    Call ValidateColorAnswersFromTable(SourceWindow, strInteriorFinish, InteriorFrameColor)
                End If

        End Select

        ' This select tests match-all with = "Yes", unlike the <> "No" test above. An empty
        ' match-all value therefore shows InteriorColor in the first select but the sash color in
        ' this one.
        Select Case strInteriorSashFinish
            Case "K-Kron2", "Stain with Single Coat Sealer", "Stain with Double Coat Sealer", "Painted Vinyl", "Colored Prefinish", "Interior Laminate", "Stained", "Painted", "Stain with Clear Top Coat", "Interior Paint", "Custom Latex", "Custom Clear"
                If strFullFrameInteriorColor = "Yes" Then
                    InteriorColor.Visible = True
                    Call ValidateColorAnswersFromTable(SourceWindow, strInteriorSashFinish, InteriorColor)

                Else
                    ' Fiberglass with "Stained" is kept out of the first branch so it can use its
                    ' own table keys. The fiberglass branches ignore boolIsDirectSet, so a
                    ' direct-set fiberglass stained sash still shows its sash color, keyed
                    ' "Stained-FG2014" with the new door panels and "Stained-FG" without.
                    If Not boolIsDirectSet And Not (strWindowSashMaterial = "Fiberglass" And strInteriorSashFinish = "Stained") Then
                        InteriorSashColor.Visible = True
                        Call ValidateColorAnswersFromTable(SourceWindow, strInteriorSashFinish, InteriorSashColor)
                    ElseIf strWindowSashMaterial = "Fiberglass" And strInteriorSashFinish = "Stained" And Not boolIsNewKDoorPanels Then
                        InteriorSashColor.Visible = True
                        Call ValidateColorAnswersFromTable(SourceWindow, "Stained-FG", InteriorSashColor)
                    ElseIf strWindowSashMaterial = "Fiberglass" And strInteriorSashFinish = "Stained" And boolIsNewKDoorPanels Then
                        InteriorSashColor.Visible = True
                        Call ValidateColorAnswersFromTable(SourceWindow, "Stained-FG2014", InteriorSashColor)
                    End If

                    ' Only performance divided lites get bar color from the sash finish.
                    ' Contains("Custom") matches "Custom Latex" and "Custom Clear" from this case
                    ' list.
                    If (GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites") Then
                        If (strInteriorSashFinish = "Stain with Single Coat Sealer") Or (strInteriorSashFinish = "Stain with Double Coat Sealer") Or (strInteriorSashFinish = "Colored Prefinish") Or (strInteriorSashFinish = "Stain with Clear Top Coat") Or (strInteriorSashFinish = "Interior Paint") Or (strInteriorSashFinish.Contains("Custom")) Then
                            InteriorBarColor.Visible = True
                            Call ValidateColorAnswersFromTable(SourceWindow, strInteriorSashFinish, InteriorBarColor)
                        End If

                    End If
                End If

        End Select

        Select Case strInteriorFrameFinish
            Case "K-Kron2", "Stain with Single Coat Sealer", "Stain with Double Coat Sealer", "Painted Vinyl", "Colored Prefinish", "Interior Laminate", "Painted", "Stain with Clear Top Coat", "Interior Paint", "Custom Latex", "Custom Clear"
                ' The frame color shows for every value except "Yes", so an empty match-all value
                ' also shows it.
                If strFullFrameInteriorColor <> "Yes" Then
                    InteriorFrameColor.Visible = True
                    Call ValidateColorAnswersFromTable(SourceWindow, strInteriorFrameFinish, InteriorFrameColor)
                End If
        End Select

        Select Case strGrilleFinish

            Case "Stain with Double Coat Sealer", "Colored Prefinish", "Stain with Clear Top Coat", "Interior Paint"

                ' A "Grille Only" unit puts the grille finish colors on InteriorColor and never
                ' reaches the bar color branches.
                If strUnitType = "Grille Only" Then
                    InteriorColor.Visible = True
                    Call ValidateColorAnswersFromTable(SourceWindow, strGrilleFinish, InteriorColor)

                ElseIf strFullFrameInteriorColor <> "Yes" And (strGrilleFinish = "Stain with Double Coat Sealer" Or strGrilleFinish = "Colored Prefinish" Or strGrilleFinish = "Interior Paint" Or strGrilleFinish = "Stain with Clear Top Coat") Then
                    InteriorBarColor.Visible = True
                    Call ValidateColorAnswersFromTable(SourceWindow, strGrilleFinish, InteriorBarColor)
                ElseIf strFullFrameInteriorColor = "Yes" And strGrilleFinish <> strInteriorSashFinish Then

                    InteriorBarColor.Visible = True
                    Call ValidateColorAnswersFromTable(SourceWindow, strGrilleFinish, InteriorBarColor)
                End If

        End Select

        ' Any listed bar finish shows the bar color directly, without checking the grille type or
        ' match-all.
        Select Case strInteriorBarFinish
            Case "K-Kron2", "Stain with Single Coat Sealer", "Stain with Double Coat Sealer", "Colored Prefinish", "Interior Paint", "Painted", "Stain with Clear Top Coat", "Custom Latex", "Custom Clear"
                InteriorBarColor.Visible = True
                Call ValidateColorAnswersFromTable(SourceWindow, strInteriorBarFinish, InteriorBarColor)
        End Select

        ' Fiberglass sashes with performance divided lites also show bar color for the two
        ' fluoropolymer finishes. The other four finishes here are already handled by the select
        ' above, so for them this repeats the same table call.
        If strWindowSashMaterial = "Fiberglass" And (strInteriorBarFinish = "70% Fluoropolymer" Or strInteriorBarFinish = "Mica 70% Fluoropolymer" Or strInteriorBarFinish = "K-Kron2" Or strInteriorBarFinish = "Painted" Or strInteriorBarFinish = "Stain with Double Coat Sealer" Or strInteriorBarFinish = "Stain with Clear Top Coat") Then
            If GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites" Then
                InteriorBarColor.Visible = True
                Call ValidateColorAnswersFromTable(SourceWindow, strInteriorBarFinish, InteriorBarColor)
            End If

        End If

        ' This reads the sash color after the tables have set its answers but before
        ' ValidateCurrentQuestion runs on it.
        strInteriorSashColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Sash Color", False)

        ' For a Forgent "Sash Only" unit, the bar color is reduced to the one answer matching the
        ' current sash color value.
        If boolIsForgent And strUnitType = "Sash Only" Then
            Call InteriorBarColor.HideAllAnswers()
            InteriorBarColor.Answers.SetVisible(True, strInteriorSashColor)
        End If

        ' This uses the broader CC_IsAnyForgent flag. Double coat sealer on either the frame or
        ' the sash hides "Undecided" and all five custom colors on all four color questions, even
        ' ones left hidden above.
        If boolIsForgentWindow And (strInteriorFrameFinish = "Stain with Double Coat Sealer" Or strInteriorSashFinish = "Stain with Double Coat Sealer") Then
            InteriorColor.Answers.SetVisible(False, "Undecided")
            InteriorColor.Answers.SetVisible(False, "1st Custom Color")
            InteriorColor.Answers.SetVisible(False, "2nd Custom Color")
            InteriorColor.Answers.SetVisible(False, "3rd Custom Color")
            InteriorColor.Answers.SetVisible(False, "4th Custom Color")
            InteriorColor.Answers.SetVisible(False, "5th Custom Color")

            InteriorFrameColor.Answers.SetVisible(False, "Undecided")
            InteriorFrameColor.Answers.SetVisible(False, "1st Custom Color")
            InteriorFrameColor.Answers.SetVisible(False, "2nd Custom Color")
            InteriorFrameColor.Answers.SetVisible(False, "3rd Custom Color")
            InteriorFrameColor.Answers.SetVisible(False, "4th Custom Color")
            InteriorFrameColor.Answers.SetVisible(False, "5th Custom Color")

            InteriorSashColor.Answers.SetVisible(False, "Undecided")
            InteriorSashColor.Answers.SetVisible(False, "1st Custom Color")
            InteriorSashColor.Answers.SetVisible(False, "2nd Custom Color")
            InteriorSashColor.Answers.SetVisible(False, "3rd Custom Color")
            InteriorSashColor.Answers.SetVisible(False, "4th Custom Color")
            InteriorSashColor.Answers.SetVisible(False, "5th Custom Color")

            InteriorBarColor.Answers.SetVisible(False, "Undecided")
            InteriorBarColor.Answers.SetVisible(False, "1st Custom Color")
            InteriorBarColor.Answers.SetVisible(False, "2nd Custom Color")
            InteriorBarColor.Answers.SetVisible(False, "3rd Custom Color")
            InteriorBarColor.Answers.SetVisible(False, "4th Custom Color")
            InteriorBarColor.Answers.SetVisible(False, "5th Custom Color")

        End If

        ' AndAlso stops before comparing when "Custom - Black" is absent. A current "Custom -
        ' Black" answer becomes "Custom" only if that answer exists.
        If InteriorColor.Answers("Custom - Black") IsNot Nothing AndAlso InteriorColor.CurrentAnswer Is InteriorColor.Answers("Custom - Black") Then
            If InteriorColor.Answers("Custom") IsNot Nothing Then
                InteriorColor.CurrentAnswer = InteriorColor.Answers("Custom")
            End If

        End If

        ' This runs after all filtering, so it collects only the answers still visible, minus the
        ' one whose display name equals the exterior color. For example, with visible White,
        ' Bronze and Black and exterior Black, the list is White and Bronze.
        If boolIsvistaLuxeAL Then
            For Each NewColorAnswer As Answer In InteriorColor.Answers
                If NewColorAnswer.Visible = True Then
                    If NewColorAnswer.DisplayName <> strExteriorColor Then
                        lstInteriorColorOptions.Add(NewColorAnswer.DisplayName)
                    End If
                End If
            Next

        End If


        ' A pet portal door color other than "Primed Latex" or empty is copied in as a customer
        ' answer. It goes to the sash color when CC_IsCGImyQPanelOnly is True, and to
        ' InteriorColor otherwise.
        If CSSharedFunctions.CC_IsCGImyQ(SourceWindow) Then
            boolIsCGImyQSashHaveColor = CSSharedFunctions.CC_IsCGImyQPanelOnly(SourceWindow)
            strPanelColor = GetQuestionCurrentBackEndValue(SourceWindow, "myQ Pet Portal", "What color would you like for the door INTERIOR?")
            If strPanelColor <> "Primed Latex" And strPanelColor <> "" Then
                If boolIsCGImyQSashHaveColor = False Then
                    If InteriorColor IsNot Nothing Then
                        InteriorColor.SetCurrentAnswer(strPanelColor)
                        InteriorColor.AnsweredBy = AnsweredBy.Customer
                    End If
                ElseIf boolIsCGImyQSashHaveColor = True Then
                    If Not InteriorSashColor Is Nothing Then
                        InteriorSashColor.SetCurrentAnswer(strPanelColor)
                        InteriorSashColor.AnsweredBy = AnsweredBy.Customer
                    End If
                End If
            End If
        End If

        ' The frame color is validated without the window, unlike the other questions.
        ValidateInternalAnswers(SourceWindow, InteriorColor, lstInteriorColorOptions)
        ValidateCurrentQuestion(InteriorColor, SourceWindow)

        ValidateCurrentQuestion(InteriorFrameColor, Nothing)

        Dim strSpecieColor As String
        Dim strSpecieFrameColor As String
        strSpecieColor = ""
        ' Propagation needs both a parent windowset and a parent group. A standalone window skips
        ' straight to the sash and bar validation.
        If SourceWindow.ParentWindowset IsNot Nothing Then
            Dim CommonUniqueId As WindowGroup
            CommonUniqueId = SourceWindow.ParentWindowset.ParentWindowGroup
            If CommonUniqueId IsNot Nothing Then
                ' All windows of all windowsets in the group are visited, including SourceWindow.
                ' The first window with a non-empty interior or frame color becomes the source,
                ' and its question is marked CommonLock.Locked.
                For Each ws As Windowset In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                    For Each wn As Window In ws.Windows
                        strInteriorColor = GetQuestionCurrentBackEndValue(wn, "Species-Finish-Color", "Interior Color")
                        strSpecieFrameColor = GetQuestionCurrentBackEndValue(wn, "Species-Finish-Color", "Interior Frame Color")
                        ' If the first window has no interior color, its frame color is used and
                        ' its frame question is Locked even when that color is empty too. In that
                        ' case strSpecieColor stays "", so the next window is tried as the source.
                        If strSpecieColor = "" Then
                            If strInteriorColor <> "" Then
                                strSpecieColor = strInteriorColor
                                wn.QuestionGroups("Species-Finish-Color").Questions("Interior Color").CommonLocked = CommonLock.Locked
                            Else
                                strSpecieColor = strSpecieFrameColor
                                wn.QuestionGroups("Species-Finish-Color").Questions("Interior Frame Color").CommonLocked = CommonLock.Locked
                            End If
                        ElseIf strSpecieColor <> "" Then
                            ' Later windows take the shared color on Interior Color when that
                            ' question is visible, and on Interior Frame Color otherwise. For
                            ' example, if window A has Interior Color "White" and window B's
                            ' Interior Color is hidden, B's frame color becomes "White", locked
                            ' and Linked.
                            If wn.QuestionGroups("Species-Finish-Color").Questions("Interior Color").Visible = True Then
                                wn.QuestionGroups("Species-Finish-Color").Questions("Interior Color").SetCurrentAnswer(strSpecieColor)
                                wn.QuestionGroups("Species-Finish-Color").Questions("Interior Color").Locked = True
                                wn.QuestionGroups("Species-Finish-Color").Questions("Interior Color").CommonLocked = CommonLock.Linked
                            Else
                                wn.QuestionGroups("Species-Finish-Color").Questions("Interior Frame Color").SetCurrentAnswer(strSpecieColor)
                                wn.QuestionGroups("Species-Finish-Color").Questions("Interior Frame Color").Locked = True
                                wn.QuestionGroups("Species-Finish-Color").Questions("Interior Frame Color").CommonLocked = CommonLock.Linked

                            End If

                        End If
                    Next
                Next
            End If
        End If
        ' Sash and bar are validated only after the group copy, while interior and frame were
        ' validated before it.
        ValidateCurrentQuestion(InteriorSashColor, SourceWindow)
        ValidateCurrentQuestion(InteriorBarColor, SourceWindow)
        ' This re-reads the stored answer rather than strInteriorFinish, so the beige remap above
        ' cannot stop the extension jamb from being validated.
        If GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Finish") = "Interior Laminate" Then
            ValidateCurrentQuestion(ExtensionJambColor, SourceWindow)
        End If
        Exit Sub

    End Sub

End Class
