' These methods set which exterior finish and color questions, and which of their answers, are
' visible for a window on the Species-Finish-Color page. Each takes a question by reference and
' returns at once when it is Nothing. Otherwise it reads current back-end answers through
' GetQuestionCurrentBackEndValue and window predicates from the CC_ helpers, then turns Visible on
' or off. None of them clears visibility first, so a question they do not switch keeps the state
' it had on entry. Most end with ValidateCurrentQuestion; the coating and feature methods do not.
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits WeltaRia.VSAPKLibrary

#Region "Filter Functions"
    ''' <summary>
    ''' Only ever sets the question visible, never hidden, and only for a folding door or window
    ''' whose exterior frame finish is one of six listed finishes. For example, a folding unit with
    ''' frame finish "Primed" is shown, while one with "Painted" is left as it was.
    ''' </summary>
    Private Sub Validate_ExteriorHeadTrackFinishTypeQuestion(ByVal SourceWindow As AWindow, ByRef ExteriorHeadTrackFinishType As Question)
        If ExteriorHeadTrackFinishType Is Nothing Then
            Exit Sub
        End If

        Dim ExteriorFrameFinishType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish", True)
        Dim IsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)

        If (IsFoldingDoorOrWindow = True And (ExteriorFrameFinishType = "Primed Latex" Or ExteriorFrameFinishType = "KP2 Primed" Or ExteriorFrameFinishType = "Unfinished" Or ExteriorFrameFinishType = "Primed" Or ExteriorFrameFinishType = "Double Coat Clear" Or ExteriorFrameFinishType = "Stain with Double Coat Sealer")) Then
            ExteriorHeadTrackFinishType.Visible = True
        End If

        ' Runs whether or not the question was switched on above.
        ValidateCurrentQuestion(ExteriorHeadTrackFinishType, SourceWindow)
    End Sub

    ''' <summary>
    ''' The steps run in a fixed order, and a later step overrides an earlier one. A margin-cover
    ''' mismatch can hide the question, a Classic Series polyester sash can then show it again, and
    ''' Solid Copper hides it last. The Ultra Series block runs for every unit type and leaves only
    ''' the Yes answer visible.
    ''' </summary>
    Private Sub Validate_MatchAllExteriorColorQuestion(ByVal SourceWindow As AWindow, ByRef MatchAllColor As Question)
        If MatchAllColor Is Nothing Then
            Exit Sub
        End If

        Dim ExteriorFinishType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type", True)
        Dim ExteriorSashFinishType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish", True)
        Dim ExteriorFrameFinishType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish", True)
        Dim ExteriorCasingFinishType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Casing Finish", True)
        Dim ExteriorMarginCoverFinishType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Margin Cover Finish", True)
        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim SideliteOperation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite Operation", True)

        Dim IsDirectSet As Boolean = CC_IsDirectSet(SourceWindow)
        Dim IsFSCExteriorDoor As Boolean = CC_IsFSCExteriorDoor(SourceWindow)
        Dim IsFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(SourceWindow)
        Dim IsFSCSwingingDoorTransom As Boolean = CC_IsFSCSwingingDoorTransom(SourceWindow)
        Dim IsFSCSlidingDoorTransom As Boolean = CC_IsFSCSlidingDoorTransom(SourceWindow)

        ' Only complete units and mull kits reach the finish rules; any other unit type goes
        ' straight to the Ultra Series check.
        If UnitType = "Complete Unit" Or UnitType = "Mull Kit" Then
            Select Case ExteriorFinishType
                Case "K-Kron2", "Anodized", "Polyester", "70% Fluoropolymer", "Stained", "Mica 70% Fluoropolymer", "Stain with Double Coat Sealer", "Painted", "Stain with Clear Top Coat", "High Performance Clear", "Custom Latex"
                    MatchAllColor.Visible = True

                    ' A Polyester overall finish hides the No answer, when that answer exists.
                    If (ExteriorFinishType = "Polyester") Then
                        If (Not MatchAllColor.Answers("No") Is Nothing) Then
                            MatchAllColor.Answers("No").Visible = False
                        End If
                    End If
            End Select

            Select Case ExteriorSashFinishType
                Case "K-Kron2", "Anodized", "Polyester", "70% Fluoropolymer", "Stained", "Mica 70% Fluoropolymer", "Stain with Double Coat Sealer", "Painted", "Stain with Clear Top Coat", "High Performance Clear", "Custom Latex"
                    ' Shows the question when frame and sash finishes match, or when the unit is
                    ' direct set (by the helper or by a sidelite operation containing "Direct
                    ' Set") and the frame matches the casing. For example, sash "Painted" with
                    ' frame "Painted" shows it. Sash "Painted" with frame and casing both
                    ' "Stained" on a direct set also shows it.
                    If (ExteriorFrameFinishType = ExteriorSashFinishType) Or ((IsDirectSet = True Or SideliteOperation.Contains("Direct Set") = True) And ExteriorFrameFinishType = ExteriorCasingFinishType) Then
                        MatchAllColor.Visible = True
                    End If
            End Select

            ' A casing in one of these three finishes that differs from the frame hides only the
            ' Yes answer; the question itself keeps its visibility.
            Select Case ExteriorCasingFinishType
                Case "Anodized", "70% Fluoropolymer", "Mica 70% Fluoropolymer"
                    If (ExteriorFrameFinishType <> ExteriorCasingFinishType) Then
                        If (Not MatchAllColor.Answers("Yes") Is Nothing) Then
                            MatchAllColor.Answers("Yes").Visible = False
                        End If
                    End If
            End Select

            Select Case ExteriorMarginCoverFinishType
                Case "Anodized", "70% Fluoropolymer", "Mica 70% Fluoropolymer"
                    ' A mismatch between margin cover and sash hides the whole question, undoing
                    ' any earlier step that showed it.
                    If (ExteriorSashFinishType <> ExteriorMarginCoverFinishType) Then
                        MatchAllColor.Visible = False
                    End If
            End Select

            Select Case ExteriorSashFinishType
                Case "Polyester"
                    ' Re-shows the question even if the margin-cover rule hid it. A Polyester
                    ' frame then also hides No, as for a Polyester overall finish.
                    If (SourceWindow.SeriesName = "Classic Series") Then
                        MatchAllColor.Visible = True

                        If (ExteriorFrameFinishType = "Polyester") Then
                            If (Not MatchAllColor.Answers("No") Is Nothing) Then
                                MatchAllColor.Answers("No").Visible = False
                            End If
                        End If
                    End If
            End Select

            ' Applied last inside the unit-type block, so Solid Copper on frame or sash hides the
            ' question whatever the earlier steps decided.
            If (ExteriorFrameFinishType = "Solid Copper") Or (ExteriorSashFinishType = "Solid Copper") Then
                MatchAllColor.Visible = False
            End If
        End If

        ' HideAllAnswers then re-showing Yes leaves Yes as the only visible answer. The question's
        ' own visibility is not changed here.
        If SourceWindow.SeriesName = "Ultra Series" And (IsFSCExteriorDoor Or IsFSCSlidingDoor Or IsFSCSlidingDoorTransom Or IsFSCSwingingDoorTransom) Then
            MatchAllColor.HideAllAnswers()

            If Not MatchAllColor.Answers("Yes") Is Nothing Then
                MatchAllColor.Answers("Yes").Visible = True
            End If
        End If

        ValidateCurrentQuestion(MatchAllColor)
    End Sub

    ''' <summary>
    ''' Shows the question only when every one of these holds: a dev or test server, an Ultra or
    ''' VistaLuxe unit, Match All Exterior Colors answered "No", and at least one side mull that
    ''' qualifies. Its color answers are then filtered by the exterior frame finish.
    ''' </summary>
    Private Sub Validate_ExteriorMullCoversColorQuestion(ByVal SourceWindow As AWindow, ByRef ExteriorMullCoversColor As Question)
        If ExteriorMullCoversColor Is Nothing Then
            Exit Sub
        End If

        Dim IsUserOnDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)
        Dim IsUserOnTestServer As Boolean = CC_IsUserOnTestServer(SourceWindow)
        Dim IsULTRA As Boolean = CC_IsUltra(SourceWindow)
        Dim IsVistaLuxe As Boolean = CC_IsVistaLuxe(SourceWindow)

        Dim MatchAllExteriorColorsValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Match All Exterior Colors", True)
        Dim ExteriorFrameFinishType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish", True)

        ' Starts false and is only ever set to true, so one qualifying side of the four is enough.
        Dim CanShowExteriorMullCoversColor As Boolean = False
        If (IsUserOnDevServer = True Or IsUserOnTestServer = True) And (IsULTRA = True Or IsVistaLuxe = True) Then
            If MatchAllExteriorColorsValue = "No" Then
                ' The count guard comes before LeftMull is read. A side qualifies when its mull is
                ' a jamb or head/sill mull whose selected option's back-end name contains "Spread"
                ' or "Steel". For example, a left Jamb_Mull with a "Steel" option sets the flag.
                If SourceWindow.LeftMulls.Count > 0 Then
                    If SourceWindow.LeftMull.MullType = MullTypes.Jamb_Mull Or SourceWindow.LeftMull.MullType = MullTypes.Head_Sill_Mull Then
                        ' Guards the BackendName access below when no mull option is selected.
                        If Not SourceWindow.LeftMull.SelectedMullOption Is Nothing Then
                            If SourceWindow.LeftMull.SelectedMullOption.BackendName.Contains("Spread") Or SourceWindow.LeftMull.SelectedMullOption.BackendName.Contains("Steel") Then
                                CanShowExteriorMullCoversColor = True
                            End If
                        End If
                    End If
                End If

                If SourceWindow.RightMulls.Count > 0 Then
                    If SourceWindow.RightMull.MullType = MullTypes.Jamb_Mull Or SourceWindow.RightMull.MullType = MullTypes.Head_Sill_Mull Then
                        If Not SourceWindow.RightMull.SelectedMullOption Is Nothing Then
                            If SourceWindow.RightMull.SelectedMullOption.BackendName.Contains("Spread") Or SourceWindow.RightMull.SelectedMullOption.BackendName.Contains("Steel") Then
                                CanShowExteriorMullCoversColor = True
                            End If
                        End If
                    End If
                End If

                If SourceWindow.TopMulls.Count > 0 Then
                    If SourceWindow.TopMull.MullType = MullTypes.Jamb_Mull Or SourceWindow.TopMull.MullType = MullTypes.Head_Sill_Mull Then
                        If Not SourceWindow.TopMull.SelectedMullOption Is Nothing Then
                            If SourceWindow.TopMull.SelectedMullOption.BackendName.Contains("Spread") Or SourceWindow.TopMull.SelectedMullOption.BackendName.Contains("Steel") Then
                                CanShowExteriorMullCoversColor = True
                            End If
                        End If
                    End If
                End If

                If SourceWindow.BottomMulls.Count > 0 Then
                    If SourceWindow.BottomMull.MullType = MullTypes.Jamb_Mull Or SourceWindow.BottomMull.MullType = MullTypes.Head_Sill_Mull Then
                        If Not SourceWindow.BottomMull.SelectedMullOption Is Nothing Then
                            If SourceWindow.BottomMull.SelectedMullOption.BackendName.Contains("Spread") Or SourceWindow.BottomMull.SelectedMullOption.BackendName.Contains("Steel") Then
                                CanShowExteriorMullCoversColor = True
                            End If
                        End If
                    End If
                End If
            End If
        End If

        If CanShowExteriorMullCoversColor = True Then
            ExteriorMullCoversColor.Visible = True
            ' Uses the frame finish string as the table key, so mull cover colors follow the
            ' frame's finish.
            ValidateColorAnswersFromTable(SourceWindow, ExteriorFrameFinishType, ExteriorMullCoversColor)
        End If

        ' Runs even when the question was not shown.
        ValidateCurrentQuestion(ExteriorMullCoversColor, SourceWindow)
    End Sub

    ''' <summary>
    ''' Shows the question only for a complete unit or mull kit whose Exterior Coating answer is
    ''' "Yes"; otherwise its visibility is unchanged. No ValidateCurrentQuestion call follows.
    ''' </summary>
    Private Sub Validate_MatchAllExteriorCoatingColorQuestion(ByVal SourceWindow As Window, ByRef MatchAllCoatingColors As Question)
        If MatchAllCoatingColors Is Nothing Then
            Exit Sub
        End If

        Dim ExteriorCoating As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating", True)
        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)

        If (UnitType = "Complete Unit" Or UnitType = "Mull Kit") And ExteriorCoating = "Yes" Then
            MatchAllCoatingColors.Visible = True
        End If
    End Sub

    Private Sub Validate_MatchAllExteriorFeatureColorQuestion(ByVal SourceWindow As Window, ByRef MatchAllFeatureColors As Question)
        If MatchAllFeatureColors Is Nothing Then
            Exit Sub
        End If

        Dim ExteriorFeature As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature", True)
        Dim UnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        ' The direct-set test here uses the vinyl helper, not CC_IsDirectSet as in the match-all
        ' color method.
        Dim IsDirectSet As Boolean = CC_IsVinylDirectSet(SourceWindow)
        Dim IsFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(SourceWindow)
        Dim Is4500 As Boolean = CC_Is4500(SourceWindow)
        Dim IsUserOnDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)

        ' All four conditions must hold. An Exterior Feature answer of "None", a vinyl direct set
        ' or an FSC sliding door leaves the question as it was.
        If (UnitType = "Complete Unit" Or UnitType = "Mull Kit") And ExteriorFeature <> "None" And IsDirectSet = False And IsFSCSlidingDoor = False Then
            MatchAllFeatureColors.Visible = True
        End If

        ' Checked after the rule above, so a 4500 unit is hidden even when that rule just showed
        ' it.
        If Is4500 = True Then
            MatchAllFeatureColors.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Works only on the series name passed in, which must be exactly "VistaLuxe Collection AL",
    ''' and only when all three questions exist. In that case both color questions are always made
    ''' visible.
    ''' </summary>
    Private Sub Validate_VLALFinishColorQuestions(ByVal SourceWindow As Window, ByVal strSeries As String, ByRef Finish As Question, ByRef ExteriorColor As Question, ByRef InteriorColor As Question)
        ' The Is Nothing tests do not dereference anything, so evaluating every operand of Or is
        ' harmless here.
        If Finish Is Nothing Or ExteriorColor Is Nothing Or InteriorColor Is Nothing Or strSeries <> "VistaLuxe Collection AL" Then
            Exit Sub
        End If

        Dim VLALFinish As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Finish", True)
        ' "Anodized" maps to the "Anodized-VLAL" table entry. Any other finish answer, including
        ' an empty one, falls to "Powder Coat".
        Dim TableEntry As String = ""
        If VLALFinish = "Anodized" Then
            TableEntry = "Anodized-VLAL"
        Else
            TableEntry = "Powder Coat"
        End If

        ExteriorColor.Visible = True
        InteriorColor.Visible = True
        ' Both color questions are filtered with the same table entry, so exterior and interior
        ' offer the same color set.
        ValidateColorAnswersFromTable(SourceWindow, TableEntry, ExteriorColor)
        ValidateColorAnswersFromTable(SourceWindow, TableEntry, InteriorColor)
        ' Finish is validated but its visibility is never changed here.
        ValidateCurrentQuestion(Finish, SourceWindow)
        ValidateCurrentQuestion(ExteriorColor, SourceWindow)
        ValidateCurrentQuestion(InteriorColor, SourceWindow)

    End Sub
#End Region

End Class 'WindowQuestionFiltering_Species_Finish_Color
