' These routines set the visibility and answer lists of a window's exterior head track color,
' exterior coating, coating color, exterior feature, feature color and PTAC louver color
' questions. Each one reads current back-end answers from other pages (Unit, Glass,
' Hardware-Accessories, PTAC, and Casing-Jambs-Trim on the parent wrapping) through
' GetQuestionCurrentBackEndValue and the CC_ predicates. It then runs a fixed sequence of If
' blocks, so a later block that assigns Visible overrides an earlier one. Wherever a color
' question is shown, its answers come from ValidateColorAnswersFromTable with a table key, and
' each routine ends by passing its questions to ValidateCurrentQuestion.
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary

#Region "Validate Questions"
    ''' <summary>
    ''' The head track color is shown only for the three listed finishes. Any other finish leaves
    ''' Visible as this routine found it, since no branch sets it to False.
    ''' </summary>
    Private Sub Validate_ExteriorHeadTrackColorQuestion(ByVal SourceWindow As AWindow, ByRef ExteriorHeadTrackColor As Question)
        ' Returning here also skips the final ValidateCurrentQuestion call.
        If ExteriorHeadTrackColor Is Nothing Then Exit Sub

        Dim SelectedExteriorHeadTrackFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Head Track Finish")

        Select Case SelectedExteriorHeadTrackFinish
            Case "Anodized", "70% Fluoropolymer", "Mica 70% Fluoropolymer"
                ExteriorHeadTrackColor.Visible = True

                ' The selected finish string itself is the table key, so "Mica 70% Fluoropolymer"
                ' loads the color rows stored under that exact finish name.
                Call ValidateColorAnswersFromTable(SourceWindow, SelectedExteriorHeadTrackFinish, ExteriorHeadTrackColor)
        End Select

        ' This runs for every finish, including those outside the Case list.
        Call ValidateCurrentQuestion(ExteriorHeadTrackColor)
    End Sub
    ''' <summary>
    ''' Later blocks must stay below the hiding rules because they re-show the question. For
    ''' example, a Bypass Handle that is also an "other component" ends up visible. A sliding-door
    ''' impact glazing bead kit ends up visible even though the Windquest glazing bead rule hid it.
    ''' </summary>
    Private Sub Validate_ExteriorCoatingQuestion(ByVal SourceWindow As AWindow, ByRef ExteriorCoating As Question)
        If ExteriorCoating Is Nothing Then Exit Sub

        Dim SelectedUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim SelectedGlazingBead As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glazing Bead")
        Dim SelectedGlass As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass")
        Dim SelectedComponentPart As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part")
        ' Series are matched by exact display name.
        Dim IsLatitude As Boolean = (SourceWindow.SeriesName = "Latitude Series")
        Dim IsWindquestSeries As Boolean = (SourceWindow.SeriesName = "Windquest Series")

        ' The kit-type predicates are evaluated once up front. CC_IsExteriorDoor and
        ' CC_IsSwingingDoorTransom are instead called inline in both blocks that use them.
        Dim IsComponentPartsHardware As Boolean = CC_IsComponentPartsHardware(SourceWindow)
        Dim IsComponentPartsWeatherstrip As Boolean = CC_IsComponentPartsWeatherstrip(SourceWindow)
        Dim IsComponentPartsGlazingBead As Boolean = CC_IsComponentPartsGlazingBead(SourceWindow)
        Dim IsComponentPartsExtensionJambs As Boolean = CC_IsComponentPartsExtensionJambs(SourceWindow)
        Dim IsComponentPartsIntCasing As Boolean = CC_IsComponentPartsIntCasing(SourceWindow)

        Dim IsBulkFastenersAdhesives As Boolean = CC_IsBulkFastenersAdhesives(SourceWindow)
        Dim IsBulkPaint As Boolean = CC_IsBulkPaint(SourceWindow)
        Dim IsComponentPartsFrameComponents As Boolean = CC_IsComponentPartsFrameComponents(SourceWindow)
        Dim IsComponentPartsSashComponents As Boolean = CC_IsComponentPartsSashComponents(SourceWindow)


        ' IsSlider comes from the sliding-door predicate, not a window-slider one.
        Dim IsSlider As Boolean = CC_IsSlidingDoor(SourceWindow)
        Dim IsPictureSlider As Boolean = CC_IsPictureSlider(SourceWindow)
        Dim IsSingleSlider As Boolean = CC_IsSingleSlider(SourceWindow)
        Dim IsImpact As Boolean = CC_IsImpact(SourceWindow)

        Dim IsComponentPartsOtherComponent As Boolean = CC_IsComponentPartsOtherComponent(SourceWindow)
        'Coating ON/OFF - Exterior Door does not support exterior coating.
        If CC_IsExteriorDoor(SourceWindow) Or CC_IsSwingingDoorTransom(SourceWindow) Or SelectedGlass = "Single Glazed" Then
            ' Exterior doors, swinging door transoms and single glazed units are limited to the
            ' "No" answer. For the two door cases the next block then hides the whole question, so
            ' only single glazed units keep it visible with "No".
            ExteriorCoating.HideAllAnswers()
            If Not ExteriorCoating.Answers.Item("No") Is Nothing Then ExteriorCoating.Answers.Item("No").Visible = True
        End If

        ' Screen-only units and the listed component and bulk kits have no exterior coating, so
        ' the question is hidden rather than limited to "No".
        If SelectedUnitType = "Screen Only" Or _
               IsComponentPartsHardware Or _
               IsComponentPartsWeatherstrip Or _
               IsComponentPartsExtensionJambs Or _
               IsComponentPartsIntCasing Or _
               IsBulkFastenersAdhesives Or _
               IsBulkPaint Or _
    CC_IsExteriorDoor(SourceWindow) Or CC_IsSwingingDoorTransom(SourceWindow) Then
            'Coating Question is Not Applicable
            ExteriorCoating.Visible = False
        End If

        ' Frame and sash component kits hide the question only on sliding doors and sliders. The
        ' same kits on other products are left alone here.
        If (IsSlider Or IsSingleSlider Or IsPictureSlider) And _
        (IsComponentPartsFrameComponents Or IsComponentPartsSashComponents) Then
            'Coating question is not applicable
            ExteriorCoating.Visible = False
        End If

        ' Glazing bead kits are hidden only for Windquest. Other series' glazing bead kits keep
        ' their current visibility.
        If (SelectedComponentPart = "Balance Cover" Or _
           SelectedComponentPart = "Head Adapter" Or _
           SelectedComponentPart = "Sash Stop" Or _
           SelectedComponentPart = "Meeting Rail Rebar" Or _
           SelectedComponentPart = "Sill Track" Or _
            (IsWindquestSeries And IsComponentPartsGlazingBead)) Then
            ExteriorCoating.Visible = False
        End If

        If IsComponentPartsOtherComponent Then
            ExteriorCoating.Visible = False
        End If

        ' This is placed after all hiding rules so that a Bypass Handle part is visible even if an
        ' earlier block hid it.
        If SelectedComponentPart = "Bypass Handle" Then
            'Update bug 180
            ExteriorCoating.Visible = True
        End If

        ' For Glass Only, Latitude hides the question only when the glazing bead is "Not
        ' Included". Windquest hides it whatever the bead.
        If SelectedUnitType = "Glass Only" Then
            If IsLatitude And SelectedGlazingBead = "Not Included" Then
                ExteriorCoating.Visible = False
            ElseIf IsWindquestSeries Then
                ExteriorCoating.Visible = False
            End If
        End If

        ' This is the last override. A sliding door glazing bead kit with impact glass shows the
        ' question even after the Windquest glazing bead rule hid it.
        If IsSlider And IsComponentPartsGlazingBead And IsImpact Then
            ExteriorCoating.Visible = True
        End If

        Call ValidateCurrentQuestion(ExteriorCoating)
    End Sub
    ''' <summary>
    ''' "Match All Exterior Coating Colors" = "Yes" uses a single combined color question. Otherwise
    ''' separate sash, frame, bar and casing color questions are shown per unit type. Every color
    ''' list is loaded from the "Coated" table.
    ''' </summary>
    Private Sub Validate_ExteriorCoatingColorQuestion(ByVal SourceWindow As AWindow, _
                                             ByRef ExteriorCoatingColor As Question, _
                                             ByRef ExteriorCoatingSashColor As Question, _
                                             ByRef ExteriorCoatingBarColor As Question, _
                                             ByRef ExteriorCoatingFrameColor As Question, _
                                             ByRef ExteriorCoatingCasingColor As Question)
        If ExteriorCoatingColor Is Nothing Then Exit Sub

        Dim SelectedExteriorCoating As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating")
        Dim SelectedMatchExteriorCoatingColors As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Match All Exterior Coating Colors")
        Dim SelectedUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        ' Casing answers are read from the parent wrapping, not from the window itself.
        Dim SelectedExteriorCasingJambTrim As String = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
        Dim SelectedGrilleAppBackEndValue As String = CSSharedFunctions.GetGrilleAppBackEndValue(SourceWindow)

        Dim IsVinylDirectSet As Boolean = CC_IsVinylDirectSet(SourceWindow)

        ' Both coating and matching must be "Yes" for the combined question. Any other pair falls
        ' to the per-part branch, which does nothing unless coating is "Yes".
        If SelectedExteriorCoating = "Yes" And _
           SelectedMatchExteriorCoatingColors = "Yes" Then
            ExteriorCoatingColor.Visible = True
            Call ValidateColorAnswersFromTable(SourceWindow, "Coated", ExteriorCoatingColor)
        Else
            If SelectedExteriorCoating = "Yes" Then
                ' Sash color is shown for a Complete Unit or Mull Kit unless it is a vinyl direct
                ' set, and for Sash Only. For example, a vinyl direct set Complete Unit gets a
                ' frame color but no sash color.
                If (((SelectedUnitType = "Complete Unit" Or SelectedUnitType = "Mull Kit") And Not IsVinylDirectSet) Or (SelectedUnitType = "Sash Only")) Then
                    ExteriorCoatingSashColor.Visible = True
                    Call ValidateColorAnswersFromTable(SourceWindow, "Coated", ExteriorCoatingSashColor)
                End If

                If SelectedUnitType = "Complete Unit" Or SelectedUnitType = "Mull Kit" Or SelectedUnitType = "Frame Only" Then
                    ExteriorCoatingFrameColor.Visible = True
                    Call ValidateColorAnswersFromTable(SourceWindow, "Coated", ExteriorCoatingFrameColor)
                End If

                ' Bar color applies only when the grille application is Performance Divided Lites.
                If SelectedGrilleAppBackEndValue = "Performance Divided Lites" Then
                    ExteriorCoatingBarColor.Visible = True
                    Call ValidateColorAnswersFromTable(SourceWindow, "Coated", ExteriorCoatingBarColor)
                End If

                ' Glass Only and Component Part Kit fall back to the combined question, but no
                ' table load is made for it here.
                If SelectedUnitType = "Glass Only" Or SelectedUnitType = "Component Part Kit" Then
                    ExteriorCoatingColor.Visible = True
                End If

                ' Brickmould and Flat Casing use Contains so that any casing name holding those
                ' words matches. The others must match exactly, where the doubled quotes give the
                ' literal text "J" Channel. A matching casing swaps the combined question for the
                ' casing color.
                If SelectedExteriorCasingJambTrim.Contains("Brickmould") Or _
                   SelectedExteriorCasingJambTrim.Contains("Flat Casing") Or _
                   SelectedExteriorCasingJambTrim = """J"" Channel" Or _
                   SelectedExteriorCasingJambTrim = "Frame Expander" Or _
                   SelectedExteriorCasingJambTrim = "Custom Casing" Then
                    ExteriorCoatingCasingColor.Visible = True
                    Call ValidateColorAnswersFromTable(SourceWindow, "Coated", ExteriorCoatingCasingColor)
                    ExteriorCoatingColor.Visible = False
                End If
                'Update bug 121 Correction
                If SelectedMatchExteriorCoatingColors = "No" Or _
            SelectedUnitType = "Frame Only" Or SelectedUnitType = "Sash Only" Then
                    ExteriorCoatingColor.Visible = False
                End If
            End If
        End If
        ' Only the sash, bar and casing questions are validated with SourceWindow passed along.
        Call ValidateCurrentQuestion(ExteriorCoatingColor)
        Call ValidateCurrentQuestion(ExteriorCoatingFrameColor)
        Call ValidateCurrentQuestion(ExteriorCoatingSashColor, SourceWindow)
        Call ValidateCurrentQuestion(ExteriorCoatingBarColor, SourceWindow)
        Call ValidateCurrentQuestion(ExteriorCoatingCasingColor, SourceWindow)
    End Sub
    ''' <summary>
    ''' The exterior feature question is hidden for unit types and kits that have no exterior
    ''' feature. Its answers are then filtered by ValidateInternalAnswers with an exclusion list,
    ''' even when the question is hidden.
    ''' </summary>
    Private Sub Validate_ExteriorFeatureQuestion(ByVal SourceWindow As AWindow, ByRef ExteriorFeature As Question)
        If ExteriorFeature Is Nothing Then Exit Sub
        'CR48849-Changes
        Dim excluded_interior_answers As New List(Of String)

        Dim SelectedUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim SlectedScreenTrack As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen Track")

        Dim IsFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(SourceWindow)
        Dim IsFSCSlidingDoorTransom As Boolean = CC_IsFSCSlidingDoorTransom(SourceWindow)
        Dim IsInteriorPDLKit As Boolean = CC_IsInteriorPDLKit(SourceWindow)
        Dim IsExteriorPDLKit As Boolean = CC_IsExteriorPDLKit(SourceWindow)
        Dim Is4500 As Boolean = CC_Is4500(SourceWindow)
        Dim IsUserOnDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)

        'CR 48811 changes
        excluded_interior_answers.Add("EXOFOL - Other Colors")
        ' The list holds the two answer names handed to ValidateInternalAnswers below as its
        ' exclusion argument.
        excluded_interior_answers.Add("Aluminum Cladding")

        ' A Screen Only unit keeps the question only when Screen Track is "Yes". An interior PDL
        ' kit hides it only when it is not also an exterior PDL kit.
        If (SelectedUnitType = "Screen Only" And SlectedScreenTrack <> "Yes") Or _
            SelectedUnitType = "Glass Only" Or _
            IsFSCSlidingDoor Or _
            IsFSCSlidingDoorTransom Or _
            (IsInteriorPDLKit And Not IsExteriorPDLKit) Then
            ExteriorFeature.Visible = False
        End If
        ' 4500 windows hide the feature question regardless of unit type.
        If Is4500 Then
            ExteriorFeature.Visible = False

        End If

        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, ExteriorFeature, excluded_interior_answers)

        Call ValidateCurrentQuestion(ExteriorFeature)
    End Sub
    ''' <summary>
    ''' Each EXOFOL choice selects a color table: "Standard Colors" uses "4500 Feature Standard" and
    ''' "Other Colors" uses "4500 Feature Special". Any other non-"None" feature shows no color
    ''' question.
    ''' </summary>
    Private Sub Validate_ExteriorFeatureColorQuestion(ByVal SourceWindow As AWindow, _
                                             ByRef ExteriorFeatureColor As Question, _
                                             ByRef ExteriorFeatureSashColor As Question, _
                                             ByRef ExteriorFeatureFrameColor As Question)
        If ExteriorFeatureColor Is Nothing Then Exit Sub

        Dim SelectedExteriorFeature As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Feature") 'INC0000799 - OLD: "Ext.Feature"
        Dim SelectedMatchExteriorFeatureColors As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Match All Exterior Feature Colors")
        Dim SelectedUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim SelectedScreenTrack As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen Track")


        Dim IsVinylDirectSet As Boolean = CC_IsVinylDirectSet(SourceWindow)
        Dim Is4500Fixed As Boolean = CC_Is4500Fixed(SourceWindow)

        ' A vinyl direct set takes the combined question whatever the match answer. However, the
        ' hiding block below still applies, so a vinyl direct set with matching "No" is shown here
        ' and then hidden.
        If SelectedExteriorFeature <> "None" And (SelectedMatchExteriorFeatureColors = "Yes" Or IsVinylDirectSet) Then
            If SelectedExteriorFeature = "EXOFOL - Standard Colors" Then
                ExteriorFeatureColor.Visible = True
                Call ValidateColorAnswersFromTable(SourceWindow, "4500 Feature Standard", ExteriorFeatureColor)
            ElseIf SelectedExteriorFeature = "EXOFOL - Other Colors" Then
                ExteriorFeatureColor.Visible = True
                Call ValidateColorAnswersFromTable(SourceWindow, "4500 Feature Special", ExteriorFeatureColor)
            End If
        ElseIf SelectedExteriorFeature <> "None" And _
            Not IsVinylDirectSet And _
            SelectedUnitType <> "Screen Only" Then

            ' In the per-part branch, sash color goes to Complete Unit, Mull Kit and Sash Only,
            ' and frame color to Complete Unit, Mull Kit and Frame Only. For example, Frame Only
            ' shows only the frame color.
            If SelectedExteriorFeature = "EXOFOL - Standard Colors" Then
                If ((SelectedUnitType = "Complete Unit" Or SelectedUnitType = "Mull Kit") Or SelectedUnitType = "Sash Only") Then
                    ExteriorFeatureSashColor.Visible = True
                    Call ValidateColorAnswersFromTable(SourceWindow, "4500 Feature Standard", ExteriorFeatureSashColor)
                End If

                If SelectedUnitType = "Complete Unit" Or SelectedUnitType = "Mull Kit" Or SelectedUnitType = "Frame Only" Then
                    ExteriorFeatureFrameColor.Visible = True
                    Call ValidateColorAnswersFromTable(SourceWindow, "4500 Feature Standard", ExteriorFeatureFrameColor)
                End If
            ElseIf SelectedExteriorFeature = "EXOFOL - Other Colors" Then
                If ((SelectedUnitType = "Complete Unit" Or SelectedUnitType = "Mull Kit") Or SelectedUnitType = "Sash Only") Then
                    ExteriorFeatureSashColor.Visible = True
                    Call ValidateColorAnswersFromTable(SourceWindow, "4500 Feature Special", ExteriorFeatureSashColor)
                End If

                If SelectedUnitType = "Complete Unit" Or SelectedUnitType = "Mull Kit" Or SelectedUnitType = "Frame Only" Then
                    ExteriorFeatureFrameColor.Visible = True
                    Call ValidateColorAnswersFromTable(SourceWindow, "4500 Feature Special", ExteriorFeatureFrameColor)
                End If
            End If
            'CR48959 change
        ElseIf SelectedExteriorFeature <> "None" And SelectedUnitType = "Screen Only" And SelectedScreenTrack = "Yes" Then
            ' A Screen Only unit with a screen track reaches here only when matching is not "Yes"
            ' and it is not a vinyl direct set. It gets just a frame color.
            If SelectedExteriorFeature = "EXOFOL - Standard Colors" Then
                ExteriorFeatureFrameColor.Visible = True
                Call ValidateColorAnswersFromTable(SourceWindow, "4500 Feature Standard", ExteriorFeatureFrameColor)
            ElseIf SelectedExteriorFeature = "EXOFOL - Other Colors" Then
                ExteriorFeatureFrameColor.Visible = True
                Call ValidateColorAnswersFromTable(SourceWindow, "4500 Feature Special", ExteriorFeatureFrameColor)
            End If
        End If
        ' This final hide overrides the first branch for these unit types. Frame Only keeps the
        ' combined question only on a 4500 fixed window.
        If SelectedMatchExteriorFeatureColors = "No" Or _
            (SelectedUnitType = "Frame Only" And Not Is4500Fixed) Or _
            SelectedUnitType = "Sash Only" Or _
            SelectedUnitType = "Glass Only" Or _
            SelectedUnitType = "Screen Only" Then
            ExteriorFeatureColor.Visible = False
        End If

        ' A current answer of "Custom" is replaced by "1st Custom Color" when that answer exists.
        ' The same is done for the frame and sash questions below, before they are validated.
        If Not ExteriorFeatureColor.CurrentAnswer Is Nothing Then
            If ExteriorFeatureColor.CurrentAnswerBackendName = "Custom" Then
                If Not ExteriorFeatureColor.Answers.Item("1st Custom Color") Is Nothing Then
                    ExteriorFeatureColor.CurrentAnswer = ExteriorFeatureColor.Answers.Item("1st Custom Color")
                End If
            End If
        End If
        If Not ExteriorFeatureFrameColor.CurrentAnswer Is Nothing Then
            If ExteriorFeatureFrameColor.CurrentAnswerBackendName = "Custom" Then
                If Not ExteriorFeatureFrameColor.Answers.Item("1st Custom Color") Is Nothing Then
                    ExteriorFeatureFrameColor.CurrentAnswer = ExteriorFeatureFrameColor.Answers.Item("1st Custom Color")
                End If
            End If
        End If
        If Not ExteriorFeatureSashColor.CurrentAnswer Is Nothing Then
            If ExteriorFeatureSashColor.CurrentAnswerBackendName = "Custom" Then
                If Not ExteriorFeatureSashColor.Answers.Item("1st Custom Color") Is Nothing Then
                    ExteriorFeatureSashColor.CurrentAnswer = ExteriorFeatureSashColor.Answers.Item("1st Custom Color")
                End If
            End If
        End If

        ' Only the sash question is validated with SourceWindow passed along.
        Call ValidateCurrentQuestion(ExteriorFeatureColor)
        Call ValidateCurrentQuestion(ExteriorFeatureFrameColor)
        Call ValidateCurrentQuestion(ExteriorFeatureSashColor, SourceWindow)
    End Sub
    ''' <summary>
    ''' Both questions must be present or nothing is validated. The louver color appears only on
    ''' 4500 fixed Complete Units or Mull Kits whose louver contains "Blank-Off".
    ''' </summary>
    Private Sub Validate_PTACLouverColorQuestion(ByVal SourceWindow As AWindow, ByRef PTACLouverColor As Question, ByRef CustomPTACLouverColor As Question)
        If PTACLouverColor Is Nothing Then Exit Sub
        If CustomPTACLouverColor Is Nothing Then Exit Sub

        'CR48849
        Dim excluded_interior_answers As New List(Of String)

        Dim SelectedUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim SelectedPTACLouver As String = GetQuestionCurrentBackEndValue(SourceWindow, "PTAC", "PTAC Louver")
        Dim IsWindowIs4500Fixed As Boolean = CC_Is4500Fixed(SourceWindow)
        Dim IsInternalLite As Boolean = CC_IsInternal(SourceWindow)

        If IsWindowIs4500Fixed And _
           (SelectedUnitType = "Complete Unit" Or _
            SelectedUnitType = "Mull Kit") And _
            SelectedPTACLouver.Contains("Blank-Off") Then
            PTACLouverColor.Visible = True
            ' The color is read before the table load, so the "Custom" check below uses the answer
            ' as it stood before ValidateColorAnswersFromTable ran.
            Dim SelectedPTACLouverColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "PTAC Louver Color")

            Call ValidateColorAnswersFromTable(SourceWindow, "PTAC Louver Color", PTACLouverColor)
            ' "1st Custom Color" is excluded only when the louver color is shown. Otherwise the
            ' list passed below stays empty.
            excluded_interior_answers.Add("1st Custom Color")
            ' Choosing "Custom" reveals the separate custom louver color question.
            If SelectedPTACLouverColor = "Custom" Then
                CustomPTACLouverColor.Visible = True
            End If
        End If
        ' This runs whether or not the louver color was shown.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, PTACLouverColor, excluded_interior_answers)
        Call ValidateCurrentQuestion(PTACLouverColor, SourceWindow)
        Call ValidateCurrentQuestion(CustomPTACLouverColor)
    End Sub
#End Region

End Class
