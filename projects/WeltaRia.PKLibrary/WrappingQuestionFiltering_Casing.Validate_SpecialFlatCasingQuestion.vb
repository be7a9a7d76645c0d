' Decides which flat-casing width, flat-casing thickness and casing-all-four-sides questions, and
' which of their answers, are visible for a group of mulled windows. Each routine returns at once
' if any question it was given is Nothing. Otherwise it reads the current back-end answers of
' sibling questions in the "Casing-Jambs-Trim" section of the wrapping and scans every window in
' the group to set flags. It then shows questions or hides answers, and calls
' ValidateCurrentQuestion last, once the answers it shows are settled. The thickness routine reads
' the width answers, so it depends on the width questions already holding values.
Imports WeltaRia.Utility
Imports WeltaRia.ParadigmCatalogModule.Configure

Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary

#Region "PRIVATE Validate_SpecialFlatCasingQuestion"

    ''' <summary>
    ''' Finds which casing sides apply across all windows in the group, shows either the single
    ''' width question or the per-side ones, and hides widths below the largest standard head
    ''' reveal. Side flags are OR-ed over the windows, so one qualifying window is enough to turn a
    ''' side on.
    ''' </summary>
    Private Sub Validate_SpecialFlatCasingQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, _
                                                    ByRef SpecialFlatCasing As Question, _
                                                    ByRef SpecialFlatCasingHead As Question, _
                                                    ByRef SpecialFlatCasingLeft As Question, _
                                                    ByRef SpecialFlatCasingRight As Question, _
                                                    ByRef SpecialFlatCasingSill As Question)

        'If any question is NULL, get out
        If SpecialFlatCasing Is Nothing Then Exit Sub
        If SpecialFlatCasingHead Is Nothing Then Exit Sub
        If SpecialFlatCasingLeft Is Nothing Then Exit Sub
        If SpecialFlatCasingRight Is Nothing Then Exit Sub
        If SpecialFlatCasingSill Is Nothing Then Exit Sub


        ' CType throws InvalidCastException if the wrapping is not a VSAWrapping, so callers must
        ' pass that concrete type.
        Dim oWrap As WeltaRia.VSAWrapping = CType(SourceWrap, VSAWrapping)
        Dim strExteriorCasingAccessories As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrap, _
                                                                                                               "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        Dim strCasing4SidesABV As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrap, _
                                                                                                            "Casing-Jambs-Trim", "Casing All 4 Sides", True)

        ' The head starts as True and nothing below clears it, so the head always counts as
        ' present; only the left, right and sill flags depend on the windows.
        Dim bHasHead As Boolean = True
        Dim bHasLeft As Boolean = False
        Dim bHasRight As Boolean = False
        Dim bHasSill As Boolean = False
        Dim bHasBowwindow As Boolean = False
        Dim bIsDevServer As Boolean = False

        For i As Integer = 0 To oSMG.WIDs.Count - 1
            'Double-Hung - Single-Hung - Patio Door (or a Viwpoile/Sliderite) - Sliding/Picture/"Bay"
            If CSSharedFunctions.CC_IsUserOnDevServer(oSMG.WIDs(i)) Then bIsDevServer = True
            If CSSharedFunctions.CC_IsBowBay(oSMG.WIDs(i)) Then bHasBowwindow = True
            'Boolean to hold whether the Left side of the current window is exposed:
            Dim bExposeLeftside As Boolean = False
            'Boolean to hold whether the Right side of the current window is exposed:
            Dim bExposeRightside As Boolean = False

            ' These five shapes expose both jambs. Any shape not named here or on the
            ' triple-casement branch exposes neither side.
            If oSMG.WIDs(i).Shape = WindowTypes.eWindowDoubleHung Or oSMG.WIDs(i).Shape = WindowTypes.eWindowChampion Or oSMG.WIDs(i).Shape = WindowTypes.eWindowPatioDoor Or _
                oSMG.WIDs(i).Shape = WindowTypes.eWindowFixed Or oSMG.WIDs(i).Shape = WindowTypes.eWindowSliding Then
                bExposeLeftside = True
                bExposeRightside = True
            ElseIf oSMG.WIDs(i).Shape = WindowTypes.eWindowTripleCasement Then
                ' A triple casement exposes only the side opposite its facing: facing left sets
                ' the right side, facing right sets the left side, and any other facing sets
                ' neither.
                Select Case oSMG.WIDs(i).Facing
                    Case FacingTypes.eFacingLeft
                        bExposeRightside = True
                    Case FacingTypes.eFacingRight
                        bExposeLeftside = True
                End Select
            End If

            ' Any single window that is not one of these three shapes is enough to set the sill
            ' flag for the whole group.
            If Not (oSMG.WIDs(i).Shape = WindowTypes.eWindowCottonwood Or oSMG.WIDs(i).Shape = WindowTypes.eWindowRounded Or oSMG.WIDs(i).Shape = WindowTypes.eWindowArch) Then
                bHasSill = True
            End If

            If bExposeLeftside Then
                ' A side is kept only if no mull on it has a type other than eMullNone. A Nothing
                ' list or a list holding only eMullNone entries leaves the side unmulled.
                Dim bLeftNotMulled As Boolean = True

                'Exclude Ganged Windows from Special Flat Casing on LHS UNLESS mulled like SliderITE or ViewPOILE
                If Not oSMG.WIDs(i).LeftMulls Is Nothing Then
                    For Each oMull As Mull In oSMG.WIDs(i).LeftMulls
                        If oMull.MullType <> MullTypes.eMullNone Then
                            bLeftNotMulled = False
                            Exit For
                        End If
                    Next
                End If

                ' One mulled window does not clear a side that another window in the group has
                ' already set.
                If bLeftNotMulled = True Then
                    bHasLeft = True
                End If

            End If

            If bExposeRightside Then
                Dim bRightNotMulled As Boolean = True

                'Exclude Ganged Windows from Special Flat Casing on RHS UNLESS mulled like SliderITE or ViewPOILE
                If Not oSMG.WIDs(i).RightMulls Is Nothing Then
                    For Each oMull As Mull In oSMG.WIDs(i).RightMulls
                        If oMull.MullType <> MullTypes.eMullNone Then
                            bRightNotMulled = False
                            Exit For
                        End If
                    Next
                End If

                If bRightNotMulled = True Then
                    bHasRight = True
                End If

            End If

        Next

        ' The single width question is shown for the "Special Width Flat Casing" option. Any
        ' option other than the two tested here shows none of the five questions.
        If strExteriorCasingAccessories = "Special Width Flat Casing" Then
            SpecialFlatCasing.Visible = True

        ElseIf strExteriorCasingAccessories = "Specify Flat Casing Width per Side" Then

            ' With the head always set, this reduces to: no exposed left, no exposed right, and
            ' not (sill present with all-four-sides "Yes"). A lone arch window sets no side and no
            ' sill, so it gets the single question. An unmulled double-hung with all-four-sides
            ' "Yes" gets head, left, right and sill questions instead.
            If bHasHead And Not bHasLeft And Not bHasRight And Not (bHasSill And strCasing4SidesABV = "Yes") Then
                SpecialFlatCasing.Visible = True
            Else
                If (bHasHead) Then SpecialFlatCasingHead.Visible = True 'NOSONAR
                If (bHasLeft) Then SpecialFlatCasingLeft.Visible = True
                If (bHasRight) Then SpecialFlatCasingRight.Visible = True
                ' The sill question needs both a window with a sill and all-four-sides answered
                ' "Yes".
                If strCasing4SidesABV = "Yes" Then
                    If (bHasSill) Then SpecialFlatCasingSill.Visible = True
                End If
            End If

        End If

        'Show only options greater than or equal to the largest standard head reveal
        Dim dblHighWindowHeadReveal As Single = 0
        ' Takes the largest standard head reveal over all windows through the CustomValue hook. It
        ' starts at 0, so an empty group filters nothing.
        For Each oThisWindow As AWindow In oSMG.WIDs
            Dim dblWindowHeadReveal As Single = CSSharedFunctions.CustomValue("ReturnStandardHeadRevealForWindow", CType(oThisWindow.ParentCommon, VSACommon), CType(oThisWindow, Window))
            If dblWindowHeadReveal > dblHighWindowHeadReveal Then dblHighWindowHeadReveal = dblWindowHeadReveal
        Next

        ' The same threshold is applied to all five questions, whether visible or not, and answers
        ' are only hidden here, never reshown. With a maximum reveal of 0.75, an answer of 0.5 is
        ' hidden and 0.75 stays.
        For Each oAns As ParadigmPlus.Answer In SpecialFlatCasing.Answers
            If oAns.FloatValue < dblHighWindowHeadReveal Then oAns.Visible = False
        Next

        For Each oAns As ParadigmPlus.Answer In SpecialFlatCasingHead.Answers
            If oAns.FloatValue < dblHighWindowHeadReveal Then oAns.Visible = False
        Next

        For Each oAns As ParadigmPlus.Answer In SpecialFlatCasingLeft.Answers
            If oAns.FloatValue < dblHighWindowHeadReveal Then oAns.Visible = False
        Next

        For Each oAns As ParadigmPlus.Answer In SpecialFlatCasingRight.Answers
            If oAns.FloatValue < dblHighWindowHeadReveal Then oAns.Visible = False
        Next

        For Each oAns As ParadigmPlus.Answer In SpecialFlatCasingSill.Answers
            If oAns.FloatValue < dblHighWindowHeadReveal Then oAns.Visible = False
        Next

        ' The single question uses the one-argument overload; the per-side questions pass the
        ' wrapping and group as well.
        ValidateCurrentQuestion(SpecialFlatCasing)
        ValidateCurrentQuestion(SpecialFlatCasingHead, SourceWrap, oSMG)

        'Show LEFTSIDE Flat Casing Width for Right Side when it's a Bowbay
        If bHasBowwindow = True AndAlso SpecialFlatCasingRight.Visible AndAlso SpecialFlatCasingRight.VisibleAnswerCount > 0 AndAlso SpecialFlatCasingLeft.Visible AndAlso SpecialFlatCasingLeft.VisibleAnswerCount > 0 AndAlso Not SpecialFlatCasingLeft.CurrentAnswer Is Nothing Then
            'Set VISIBLE only the Answer that matches the CurrentAnswer of the complementary QUESTION
            SpecialFlatCasingRight.HideAllAnswers()
            SpecialFlatCasingRight.Answers.SetVisible(True, SpecialFlatCasingLeft.CurrentAnswerBackendName)
        End If

        ValidateCurrentQuestion(SpecialFlatCasingLeft, SourceWrap, oSMG)
        ValidateCurrentQuestion(SpecialFlatCasingRight, SourceWrap, oSMG)
        ValidateCurrentQuestion(SpecialFlatCasingSill, SourceWrap, oSMG)
    End Sub

#End Region

#Region "PRIVATE Validate_SpecialFlatCasingThicknessQuestion"

    ''' <summary>
    ''' Shows the standard-thickness question for either flat-casing option. Per-side special
    ''' thickness questions appear only when standard is "No" and the matching width question has a
    ''' value. It then trims thickness answers for back band, bay angle and head thickness.
    ''' </summary>
    Private Sub Validate_SpecialFlatCasingThicknessQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, _
                                                             ByRef StandardFlatCasingThickness As Question, _
                                                             ByRef SpecialFlatCasingThickness As Question, _
                                                             ByRef SpecialFlatCasingHeadThickness As Question, _
                                                             ByRef SpecialFlatCasingLeftThickness As Question, _
                                                             ByRef SpecialFlatCasingRightThickness As Question, _
                                                             ByRef SpecialFlatCasingSillThickness As Question)

        'If any question is NULL, get out
        If StandardFlatCasingThickness Is Nothing Then Exit Sub
        If SpecialFlatCasingThickness Is Nothing Then Exit Sub
        If SpecialFlatCasingHeadThickness Is Nothing Then Exit Sub
        If SpecialFlatCasingLeftThickness Is Nothing Then Exit Sub
        If SpecialFlatCasingRightThickness Is Nothing Then Exit Sub
        If SpecialFlatCasingSillThickness Is Nothing Then Exit Sub

        Dim oWrap As WeltaRia.VSAWrapping = CType(SourceWrap, VSAWrapping)
        Dim strExteriorCasingAccessories As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrap, _
                                                                                                               "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        Dim strCasing4SidesABV As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrap, _
                                                                                                            "Casing-Jambs-Trim", "Casing All 4 Sides", True)

        Dim bShowHeadOnly As Boolean = False
        Dim bIsDevServer As Boolean = False
        For i As Integer = 0 To oSMG.WIDs.Count - 1
            'Double-Hung - Single-Hung - Patio Door (or a Vivpoile/Sliderite) - Sliding/Picture/"Bay"
            If CSSharedFunctions.CC_IsUserOnDevServer(oSMG.WIDs(i)) Then bIsDevServer = True
            ' Any bay window whose deflection angle is not exactly 90 sets the flag. The
            ' comparison is on a Single, so exact equality is required.
            If CSSharedFunctions.CC_IsBay(oSMG.WIDs(i)) Then
                Dim dblAngleofDeflection As Single = CommonConstants.BB_GetAngleofDeflection(oSMG.WIDs(i).ParentWindowset, False)
                If Not dblAngleofDeflection = 90 Then
                    bShowHeadOnly = True
                End If
            End If
        Next

        ' Both flat-casing options show the standard-thickness question; any other option leaves
        ' its visibility as it came in.
        If strExteriorCasingAccessories = "Special Width Flat Casing" Or strExteriorCasingAccessories = "Specify Flat Casing Width per Side" Then
            StandardFlatCasingThickness.Visible = True
        End If

        ' Validated before its back-end value is read on the next lines.
        ValidateCurrentQuestion(StandardFlatCasingThickness)
        Dim strStandardFlatCasingThickness As String = ""
        strStandardFlatCasingThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Standard Flat Casing Thickness", True)

        Dim strBackBand As String = ""
        Dim strFlatCasingWidth As String = ""
        Dim strFlatCasingWidthLeft As String = ""
        Dim strFlatCasingWidthRight As String = ""
        Dim strFlatCasingWidthSill As String = ""
        strBackBand = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Back Band", True)

        strFlatCasingWidth = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Flat Casing Width", True)
        Dim strFlatCasingWidthForHead As String = ""
        strFlatCasingWidthForHead = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Flat Casing Width for Head", True)

        strFlatCasingWidthLeft = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Flat Casing Width for Left Side", True)
        strFlatCasingWidthRight = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Flat Casing Width for Right Side", True)
        strFlatCasingWidthSill = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Flat Casing Width for Sill", True)

        ' Each special thickness question is paired with its width question: the single width with
        ' the single thickness, head with head, and so on. A thickness question is shown only when
        ' its width has a non-empty current value.
        If strStandardFlatCasingThickness = "No" Then
            If strFlatCasingWidth <> "" Then SpecialFlatCasingThickness.Visible = True
            If strFlatCasingWidthForHead <> "" Then SpecialFlatCasingHeadThickness.Visible = True
            If strFlatCasingWidthLeft <> "" Then SpecialFlatCasingLeftThickness.Visible = True
            If strFlatCasingWidthRight <> "" Then SpecialFlatCasingRightThickness.Visible = True
            If strFlatCasingWidthSill <> "" Then SpecialFlatCasingSillThickness.Visible = True

        End If

        ' With a back band and all-four-sides not "Yes", the 2" answer is hidden on head, left and
        ' right only. The single and sill thickness questions keep it.
        If strBackBand = "Yes" And Not strCasing4SidesABV = "Yes" Then
            SpecialFlatCasingHeadThickness.Answers.SetVisible(False, "2""")
            SpecialFlatCasingLeftThickness.Answers.SetVisible(False, "2""")
            SpecialFlatCasingRightThickness.Answers.SetVisible(False, "2""")
        End If

        'Make sure all window heads are at least 1 1/16
        If bShowHeadOnly = True Then
            If SpecialFlatCasingThickness.Visible = True Then
                For Each oAnswer As Answer In SpecialFlatCasingThickness.Answers
                    If oAnswer.FloatValue < 1.0625 Then
                        oAnswer.Visible = False
                    End If
                Next

                For Each oAnswer As Answer In SpecialFlatCasingHeadThickness.Answers
                    If oAnswer.FloatValue < 1.0625 Then
                        oAnswer.Visible = False
                    End If
                Next

                For Each oAnswer As Answer In SpecialFlatCasingLeftThickness.Answers
                    If oAnswer.FloatValue < 1.0625 Then
                        oAnswer.Visible = False
                    End If
                Next

                For Each oAnswer As Answer In SpecialFlatCasingRightThickness.Answers
                    If oAnswer.FloatValue < 1.0625 Then
                        oAnswer.Visible = False
                    End If
                Next

                For Each oAnswer As Answer In SpecialFlatCasingSillThickness.Answers
                    If oAnswer.FloatValue < 1.0625 Then
                        oAnswer.Visible = False
                    End If
                Next

            End If
        End If


        ' The head is validated first, so its current answer is settled before it is used to cap
        ' the side thicknesses below.
        ValidateCurrentQuestion(SpecialFlatCasingThickness)
        ValidateCurrentQuestion(SpecialFlatCasingHeadThickness, SourceWrap, oSMG)
        If SpecialFlatCasingHeadThickness.Visible = True Then
            If Not SpecialFlatCasingHeadThickness.CurrentAnswer Is Nothing Then
                If SpecialFlatCasingHeadThickness.CurrentAnswer.Visible = True Then
                    ' A side thickness may not exceed the head's chosen thickness. With a head of
                    ' 1.0625, a left or right answer of 1.25 is hidden and 1.0 stays. A zero or
                    ' missing head answer applies no cap.
                    If SpecialFlatCasingHeadThickness.CurrentAnswer.FloatValue > 0 Then
                        If SpecialFlatCasingLeftThickness.Visible = True Then
                            For Each oAnswer As Answer In SpecialFlatCasingLeftThickness.Answers
                                If oAnswer.FloatValue > SpecialFlatCasingHeadThickness.CurrentAnswer.FloatValue Then
                                    oAnswer.Visible = False
                                End If
                            Next
                        End If
                        If SpecialFlatCasingRightThickness.Visible = True Then
                            For Each oAnswer As Answer In SpecialFlatCasingRightThickness.Answers
                                If oAnswer.FloatValue > SpecialFlatCasingHeadThickness.CurrentAnswer.FloatValue Then
                                    oAnswer.Visible = False
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End If

        ' The sides are validated only after the head cap, so each current side answer is checked
        ' against the trimmed list.
        ValidateCurrentQuestion(SpecialFlatCasingLeftThickness, SourceWrap, oSMG)
        ValidateCurrentQuestion(SpecialFlatCasingRightThickness, SourceWrap, oSMG)
        ValidateCurrentQuestion(SpecialFlatCasingSillThickness, SourceWrap, oSMG)
    End Sub

#End Region

#Region "PRIVATE Validate_Casing4SidesQuestion"

    ''' <summary>
    ''' Shows the casing-all-four-sides question only for certain series and exterior casing
    ''' combinations, and never when the group holds doors, round or octagonal units, or the
    ''' excluded models. Later checks can hide the question again or remove its "Yes" answer.
    ''' </summary>
    Private Sub Validate_Casing4SidesQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, _
                                                    ByVal strSeries As String, _
                                                    ByRef Casing4Sides As Question)


        'If any question is NULL, get out
        If Casing4Sides Is Nothing Then Exit Sub

        Dim bHasDoor As Boolean = False
        Dim bOctagon As Boolean = False
        Dim bTiltTurn As Boolean = False

        Dim bComponents As Boolean = False
        Dim bLinealBulk As Boolean = False

        ' Flags are OR-ed across every window, so one door, sidelite or floor-sill unit in the
        ' opening is enough to block the question.
        For Each oCurrentWindow As Window In oSMG.WIDs
            ' ProductType is matched by the text of its name, so any type whose name contains
            ' "Door" or "Sidelite" counts.
            If oCurrentWindow.ProductType.ToString.Contains("Door") Or oCurrentWindow.ProductType.ToString.Contains("Sidelite") Or CSSharedFunctions.CC_IsWindowWithFloorSill(oCurrentWindow) Then bHasDoor = True
            If CSSharedFunctions.CC_IsFullCircleOval(oCurrentWindow) Or CSSharedFunctions.CC_IsOctagon(oCurrentWindow) Then bOctagon = True
            If CSSharedFunctions.CC_IsTiltTurn(oCurrentWindow) Then bTiltTurn = True
            If CSSharedFunctions.CC_IsComponentPartsExtCasing(oCurrentWindow) Then bComponents = True
            If CSSharedFunctions.CC_IsLinealBulkParts(oCurrentWindow) Then bLinealBulk = True
        Next

        'Don't use Casing 4 Sides if doors are in the opening for Heritage and show for windows and all casing types except beaded.
        Dim strModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Model", True)
        Dim oWrap As WeltaRia.VSAWrapping = CType(SourceWrap, VSAWrapping)
        Dim strExteriorCasingAccessories As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrap, _
                                                                                                               "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        Dim strCompleteSet As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Complete Set", True)

        'SHOW Casing 4 Sides question if...
        If ((strSeries = "Heritage Series" And strExteriorCasingAccessories <> "No Casing" And strExteriorCasingAccessories <> "") Or ((strSeries = "Latitude Series" Or strSeries = "Windquest Series" Or strSeries = "Teutonic Series" Or strSeries = "Forgent Series") And _
            (strExteriorCasingAccessories = "2"" Brickmould" Or strExteriorCasingAccessories = "2 1/8"" Brickmould" Or strExteriorCasingAccessories = "3 1/2"" Brickmould" Or strExteriorCasingAccessories = "3 1/2"" Flat Casing" Or strExteriorCasingAccessories = "Exterior Frame Extrusion" Or strExteriorCasingAccessories = "Baltimore Brickmould"))) _
            AndAlso (bHasDoor = False And bOctagon = False And Not (bTiltTurn And (strSeries = "Heritage Series" Or strSeries = "Ultra Series")) And strModel <> "Majesta" And strModel <> "Match Majesta Profile") Then

            Casing4Sides.Visible = True

        End If

        ' The three beaded casings keep the question but lose its "Yes" answer.
        If strExteriorCasingAccessories = "2"" Beaded Casing" Or strExteriorCasingAccessories = "3 1/2"" Beaded Casing" Or strExteriorCasingAccessories = "3 1/2"" Beaded Casing (BU917)" Then
            Casing4Sides.Answers.SetVisible(False, "Yes")
        End If

        ' These checks run after the show step, so they override it. Component parts sold as a
        ' single piece, and any lineal bulk part, hide the whole question.
        If bComponents = True Then
            If strCompleteSet = "No (Single Piece)" Then
                Casing4Sides.Visible = False
            End If
        End If

        If bLinealBulk = True Then
            Casing4Sides.Visible = False
        End If

        ' The extrusion option is in the allowed list above, so the question can be shown, but
        ' here its "Yes" answer is removed.
        If strExteriorCasingAccessories = "Exterior Frame Extrusion" Then
            Casing4Sides.Answers.SetVisible(False, "Yes")
        End If

        ValidateCurrentQuestion(Casing4Sides)

    End Sub

#End Region


End Class
