' Decides which casing-jamb questions and answers a wrapping shows by walking every unit in a
' sub-mull group, reading each unit's current back-end answers and product checks, and combining
' them with the jamb depth answers read once from the source wrapping. Each method returns at once
' when its question is Nothing. Each then gathers flags over the units and afterwards changes only
' the visibility of the question or of single answers. The kerf and offset jamb methods only ever
' hide things and finish by calling ValidateCurrentQuestion, while the frame extension method only
' ever shows things and calls no validation. The methods share no state and can run in any order.
Option Strict Off
Imports ZALDETIA.Components.CabinetFunctions
Imports System.Data.SqlClient
Imports ZALDETIA.DataLayer
Imports TormeVex
Imports ZALDETIA.CustomCodeLibrary
Imports ZALDETIA.CabinetComponents
Imports ZALDETIA.CabinetComponents.ComponentDCS

Partial Public Class WrappingQuestionFiltering_Casing
    Inherits WeltaRia.VSAPKLibrary

#Region "   FP Async - Validation   "

    ''' <summary>
    ''' Each pass of the loop recomputes bKerfJambsVisible for one unit, and later checks in a pass
    ''' override earlier ones, so the order of the checks is the rule. The flag is not reset between
    ''' units, so a later unit can re-show what an earlier one hid. If oSMG.WIDs is empty the loop
    ''' is skipped and the question is only validated.
    ''' </summary>
    Private Sub Validate_KerfJambsQuestion(ByVal SourceWrap As WeltaRia.AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef KerfJambs As WeltaRia.Question)
        'This function sets the visibility of the Kerf Jambs question
        If KerfJambs Is Nothing Then Exit Sub

        ' All the bHas flags are sticky: once one unit sets a flag, it stays True for every later
        ' pass and keeps applying its show or hide to those units.
        Dim bHasEDEntryAndSill As Boolean = False
        Dim bHasExtDoors As Boolean = False
        Dim bHasExtJambs As Boolean = False
        Dim bHasPocketWin As Boolean = False
        Dim bHasSlidingDoors As Boolean = False
        Dim bHasSlidingDoorsTransoms As Boolean = False
        Dim bHasMultiSlide As Boolean = False
        Dim bHasDoor As Boolean = False
        Dim bHasIntDoors As Boolean = False
        Dim bHasLSDoor As Boolean = False
        Dim bHasVistaLuxe As Boolean = False
        Dim bVinyl As Boolean = False
        Dim bHasUltra As Boolean = False
        Dim bHasTiltTurn As Boolean = False
        ' Starts True and is only acted on after the last pass; a True result leaves the
        ' question's current Visible value untouched.
        Dim bKerfJambsVisible As Boolean = True

        Dim strKerfJambs As String, strOffsetJambs As String

        For i As Integer = 0 To oSMG.WIDs.Count - 1

            Dim strUnitType = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Unit Type", True, "")
            ' Any unit type outside these three hides the question for this pass, but the
            ' extension jamb check just below can re-show it.
            If strUnitType <> "Complete Unit" And strUnitType <> "Mull Kit" And strUnitType <> "Frame Only" Then
                bKerfJambsVisible = False
            End If

            Dim strConstructionType = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Construction Type", True, "")
            If strConstructionType = "Basic Frame" Then
                bKerfJambsVisible = False
            End If

            If CC_IsComponentPartsExtensionJambs(oSMG.WIDs(i)) Then
                bHasExtJambs = True
            End If
            ' Because bHasExtJambs is sticky, once any unit has extension jambs every later pass
            ' re-shows the question here and undoes the unit type and Basic Frame hides.
            If bHasExtJambs = True Then
                bKerfJambsVisible = True
            End If

            ' These answers come from SourceWrap, not from the unit, so they give the same value
            ' on every pass.
            strKerfJambs = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Build-up", True, "")
            strOffsetJambs = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Other Jamb Depth", True, "")
            If CC_IsMultiSlide(oSMG.WIDs(i)) Then
                bHasMultiSlide = True
            End If
            If bHasMultiSlide = True Then
                ' A build-up of "" or "None" skips the test; otherwise a Frac2Num result such as
                ' 0.5 is below 0.75 and hides the question once any multi-slide unit has been
                ' seen.
                If strKerfJambs <> "" And strKerfJambs <> "None" Then
                    If Frac2Num(strKerfJambs) < 0.75 Then bKerfJambsVisible = False
                End If
            End If

            Dim strCurrentFrameThickness = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Frame Thickness", True, "")
            Dim strCurrentJambDepth As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth", True, "")
            Dim strCurrentJambDepth2 As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth 2", True, "")
            Dim strCurrentJambDepth3 As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth 3", True, "")
            Dim strCurrentJambDepthBase As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Base", False, "")

            ' Empty answers leave their value at 0. CurrentJambDepth becomes the largest of the
            ' three depth answers, for example 4.5, 5.25 and an empty third answer give 5.25. The
            ' Jamb Base answer is read with False as the fourth argument, unlike the others.
            Dim CurrentJambDepth As Single = 0.0, CurrentJambDepthBase As Single = 0.0, OffsetJambDepth As Single = 0.0

            If strCurrentJambDepth <> "" Then CurrentJambDepth = CType(Frac2Num(strCurrentJambDepth), Single)
            If strOffsetJambs <> "" Then OffsetJambDepth = CType(Frac2Num(strOffsetJambs), Single)
            If strCurrentJambDepth2 <> "" Then
                Dim intJambDepth2 As Single = CType(Frac2Num(strCurrentJambDepth2), Single)
                If intJambDepth2 > CurrentJambDepth Then CurrentJambDepth = intJambDepth2
            End If
            If strCurrentJambDepth3 <> "" Then
                Dim intJambDepth3 As Single = CType(Frac2Num(strCurrentJambDepth3), Single)
                If intJambDepth3 > CurrentJambDepth Then CurrentJambDepth = intJambDepth3
            End If

            If strCurrentJambDepthBase <> "" Then CurrentJambDepthBase = CType(Frac2Num(strCurrentJambDepthBase), Single)

            'Check if Forgent 
            If CC_IsForgent(oSMG.WIDs(i)) Then bHasIntDoors = True

            ' Net depth is depth minus base, for example 4.5625 - 4 = 0.5625 < 0.75, which hides
            ' the question unless a multi-slide or Forgent unit has been seen.
            If Not (bHasMultiSlide) And Not (bHasIntDoors) And (CurrentJambDepth - CurrentJambDepthBase) < 0.75 Then bKerfJambsVisible = False

            If CC_IsVinyl(oSMG.WIDs(i)) Then bVinyl = True

            If CC_IsFSCSlidingDoor(oSMG.WIDs(i)) Then bHasSlidingDoors = True
            If CC_IsFSCSlidingDoorTransom(oSMG.WIDs(i)) Then bHasSlidingDoorsTransoms = True
            ' Once a Forgent unit is seen, both the main and the other jamb depth must keep a net
            ' depth of at least the branch's limit. The limit is 2.6875 with an offset on Forgent
            ' 2.0, 2.375 with an offset otherwise, and 1.875 with "No Offset". A depth of 0 is
            ' skipped by the > 0 guards. An empty selection counts as an offset, so depth 2.5 with
            ' base 0 hides only in the Forgent 2.0 branch.
            If bHasIntDoors = True Then
                Dim strOffsetJambSelection As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Offset Jambs", True, "")
                Dim bHasComp2_0 As Boolean = CC_IsForgent2_0(oSMG.WIDs(i))
                If strOffsetJambSelection <> "No Offset" And bHasComp2_0 = True Then
                    If ((CurrentJambDepth - CurrentJambDepthBase) < 2.6875 And CurrentJambDepth > 0) Or _
                       ((OffsetJambDepth - CurrentJambDepthBase) < 2.6875 And OffsetJambDepth > 0) Then bKerfJambsVisible = False
                ElseIf strOffsetJambSelection <> "No Offset" Then
                    If ((CurrentJambDepth - CurrentJambDepthBase) < 2.375 And CurrentJambDepth > 0) Or _
                       ((OffsetJambDepth - CurrentJambDepthBase) < 2.375 And OffsetJambDepth > 0) Then bKerfJambsVisible = False
                ElseIf strOffsetJambSelection = "No Offset" Then
                    If ((CurrentJambDepth - CurrentJambDepthBase) < 1.875 And CurrentJambDepth > 0) Or _
                       ((OffsetJambDepth - CurrentJambDepthBase) < 1.875 And OffsetJambDepth > 0) Then bKerfJambsVisible = False
                End If
            End If

            ' This hide comes before the exterior door and Heritage checks, so those can still
            ' re-show the question in the same pass.
            If bHasSlidingDoors = True Or bHasSlidingDoorsTransoms = True Then bKerfJambsVisible = False

            'Show Kerf Jamb question for inswing and outswing exterior doors
            If CC_IsExteriorDoor(oSMG.WIDs(i)) Then bHasExtDoors = True
            ' The frame thickness strings end in a literal inch mark. The equality tests on Single
            ' work because 5.25, 4.5625, 4.75, 4.8125 and 5 are exactly representable in binary.
            Dim strOperation = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Operation", True, "")
            ' This reads as Inswing, or Outswing with either 2 1/4" frame and 5.25 depth or
            ' 1 3/4" frame and 4.5625 depth. It runs after the sliding door
            ' and depth hides, so it can re-show the question. The interior door, pocket window
            ' and lift-and-slide checks further down still win.
            If bHasExtDoors And _
                (strOperation = "Inswing" Or (strOperation = "Outswing" And ((strCurrentFrameThickness = "2 1/4""" And CurrentJambDepth = 5.25) Or _
                (strCurrentFrameThickness = "1 3/4""" And CurrentJambDepth = 4.5625)))) And _
                Not bVinyl Then
                bKerfJambsVisible = True
            End If

            If CC_IsSlidingDoor(oSMG.WIDs(i)) Then bHasLSDoor = True
            ' This reads the series of the first window of SourceWrap on every pass, whichever
            ' unit is current, so SourceWrap.Windows must hold at least one window.
            If bHasLSDoor And Not bVinyl And SourceWrap.Windows(0).SeriesName = "Heritage Series" And _
                (CurrentJambDepth = 4.75 Or CurrentJambDepth = 4.8125 Or CurrentJambDepth = 5) Then
                bKerfJambsVisible = True
            End If

            ' Nothing after these three hides sets the flag back to True within a pass, and the
            ' flags are sticky, so once any unit is an interior door, pocket window or
            ' lift-and-slide the final result is hidden.
            If CC_IsInteriorDoor(oSMG.WIDs(i)) Then bHasDoor = True
            If bHasDoor = True Then bKerfJambsVisible = False
            If CC_IsPocketWindow(oSMG.WIDs(i)) Then bHasPocketWin = True
            If bHasPocketWin = True Then bKerfJambsVisible = False
            If CC_IsLiftandSlide(oSMG.WIDs(i)) Then bHasEDEntryAndSill = True
            If bHasEDEntryAndSill = True Then bKerfJambsVisible = False

            'Remove Ultra Unit criteria
            If CC_IsTiltTurn(oSMG.WIDs(i)) Then bHasTiltTurn = True
            If CC_IsUltra(oSMG.WIDs(i)) Then bHasUltra = True
            ' The tilt-turn and Ultra flags may come from different units, since both are sticky.
            If bHasTiltTurn = True And bHasUltra = True Then
                If strKerfJambs = "4 9/16"" Metal" Or strKerfJambs = "6 9/16"" Metal" Then
                    bKerfJambsVisible = False
                End If
            End If

            'Remove Vista Lux with no frame extension
            If CC_IsVistaLuxe(oSMG.WIDs(i)) Then bHasVistaLuxe = True
            ' CurrentJambDepth is the largest SourceWrap depth, so for example 3.5 < 3.625 hides
            ' the question once any Vista Luxe unit is seen.
            If bHasVistaLuxe = True And CurrentJambDepth < 3.625 Then
                bKerfJambsVisible = False
            End If

            'Remove Kerf Jambs if only sill is specified
            If CC_IsComponentPartsSillOnly(oSMG.WIDs(i)) Then
                bKerfJambsVisible = False
            End If
        Next

        ' Only a False result is applied. Validation of the answers runs whether or not the
        ' question was hidden.
        If bKerfJambsVisible = False Then KerfJambs.Visible = False
        'Validate Answers with visibility conditions
        Me.ValidateCurrentQuestion(KerfJambs, Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Works in two phases: the loop only gathers sticky flags over all units, and the code after
    ''' it decides bKerfJambsOn through an ordered run of overrides. A series and jamb depth chain
    ''' then hides the question or limits its answers, and the final step applies visibility and
    ''' answer filtering.
    ''' </summary>
    Private Sub Validate_OffsetJambsQuestion(ByVal SourceWrap As WeltaRia.AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef OffsetJambs As WeltaRia.Question)
        'This function sets the visibility of the Offset Jambs question and its answers
        If OffsetJambs Is Nothing Then Exit Sub

        Dim bHasCladProfile As Boolean, bHasExtensionJambs As Boolean, bVinyl As Boolean
        Dim bHasForgent As Boolean, bHasForgent2_0 As Boolean, bHasHeritageWS As Boolean, bHasClassic As Boolean
        Dim bHasVistaLuxe As Boolean, bHasUltra As Boolean, bHasComplementaryProducts As Boolean, bHasVivante As Boolean
        Dim bHasCasement As Boolean, bHasCasementBow As Boolean, bHasCasementBay As Boolean, bHasInswing As Boolean
        Dim bHasInswingFrench As Boolean, bFrameOnly As Boolean, bHasOctagon As Boolean
        Dim bKerfJambsOn As Boolean, bHasDoor As Boolean, bHasNoBlind As Boolean, bHasDevServerSillAndSides As Boolean
        Dim bHasRadiusHeadSill As Boolean, bHasOneRadiusHeadSill As Boolean
        Dim bHasRetractableScreen As Boolean, bRecessedHeadYesChoosen As Boolean, bFrameOnlyDrawing As Boolean
        Dim bHasInswingCasement As Boolean, bVerticalSlider As Boolean

        ' Holds answer names that are passed to ValidateInternalAnswers. The only name it can
        ' receive is "Sides And Sill Only Offset".
        Dim hsFilteredAnswers As New List(Of String)

        bVinyl = False
        bHasForgent = False
        bHasForgent2_0 = False
        bHasHeritageWS = False
        bHasClassic = False
        bHasUltra = False
        bHasVistaLuxe = False
        bHasComplementaryProducts = False
        bHasVivante = False
        bHasCasementBow = False
        bHasCasementBay = False
        bHasInswingCasement = False
        bHasInswingFrench = False
        bHasInswing = False
        bVerticalSlider = False
        bHasExtensionJambs = False
        bKerfJambsOn = False
        ' Starts True and is cleared for radius or octagon shapes. While it is False, the partial
        ' offset answers are hidden further down.
        bHasNoBlind = True
        bHasDevServerSillAndSides = False
        bHasRetractableScreen = False
        bRecessedHeadYesChoosen = False
        bHasCasement = False
        bFrameOnlyDrawing = False
        bFrameOnly = False
        bHasRadiusHeadSill = False
        bHasOneRadiusHeadSill = False
        bHasOctagon = False
        bHasCladProfile = False
        bHasDoor = False

        For i As Integer = 0 To oSMG.WIDs.Count - 1

            Dim strCurrentUnitType = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Unit Type", True, "")
            Dim strCurrentWindowType As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Model", True, "")
            Dim strCurrentScreen As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Hardware-Accessories", "Screen", True, "")
            Dim strCladProfile = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Clad Profile", True, "")
            Dim strScreenRecessedHead As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Hardware-Accessories", "Retractable Screen with Recessed Head Location", True, "")

            'Hide if Vinyl
            If CC_IsVinyl(oSMG.WIDs(i)) Then bVinyl = True

            'Check if Forgent
            If CC_IsForgent(oSMG.WIDs(i)) Then bHasForgent = True

            'Check if Forgent 2.0
            If CC_IsForgent2_0(oSMG.WIDs(i)) Then bHasForgent2_0 = True

            'Check if Heritage
            If CC_IsHeritage(oSMG.WIDs(i)) Then bHasHeritageWS = True

            'Check if Classic
            If CC_IsClassic(oSMG.WIDs(i)) Then bHasClassic = True

            If CC_IsUltra(oSMG.WIDs(i)) Then bHasUltra = True

            If CC_IsVistaLuxe(oSMG.WIDs(i)) Then bHasVistaLuxe = True

            'Check if Complementary Products
            If CC_IsComplementaryProducts(oSMG.WIDs(i)) = True Then bHasComplementaryProducts = True

            'Check if Vivante
            If CC_IsVivante(oSMG.WIDs(i)) = True Then bHasVivante = True

            'Check if casement and Hide if Vista Lux
            If (CC_IsCasementProduct(oSMG.WIDs(i)) = True Or strCurrentWindowType.Contains("Crank Out") Or strCurrentWindowType.Contains("Push Out")) _
                         And (CC_IsVistaLuxe(oSMG.WIDs(i)) = True And CC_IsComplementaryProducts(oSMG.WIDs(i)) = False) = False Then bHasCasement = True

            'Check if casement bow and remove casement criteria
            If CC_IsCasementBow(oSMG.WIDs(i)) = True Then bHasCasementBow = True

            'Check if casement bay and remove casement criteria
            If CC_IsCasementBay(oSMG.WIDs(i)) = True Then bHasCasementBay = True

            'Check if inswing casement
            If CC_IsInswingCasement(oSMG.WIDs(i)) = True Then bHasInswingCasement = True

            'Check if inswing French casement
            If CC_IsInswingFrenchCasement(oSMG.WIDs(i)) = True Then bHasInswingFrench = True

            'Check if extension jambs
            If CC_IsComponentPartsExtensionJambs(oSMG.WIDs(i)) Then bHasExtensionJambs = True

            'Check if user is on the development server
            If CC_IsUserOnDevServer(oSMG.WIDs(i)) Then bHasDevServerSillAndSides = True

            'Check for push outs with retractable screens
            If strCurrentWindowType.Contains("Push Out") And strCurrentScreen.Contains("Retractable Screen") Then bHasRetractableScreen = True
            ' Needs all three conditions together: a push-out model, a retractable screen and a
            ' recessed head answer of exactly "Yes".
            If strCurrentWindowType.Contains("Push Out") And strCurrentScreen.Contains("Retractable Screen") And strScreenRecessedHead = "Yes" Then bRecessedHeadYesChoosen = True

            'Check if complete unit, mull kit or frame only
            If strCurrentUnitType = "Complete Unit" Or strCurrentUnitType = "Mull Kit" Then bFrameOnlyDrawing = True
            ' bFrameOnlyDrawing marks Complete Unit or Mull Kit, and bFrameOnly marks Frame Only;
            ' both are tested together later.
            If strCurrentUnitType = "Frame Only" Then bFrameOnly = True

            'Check if radius head
            If CC_IsRadiusHead(oSMG.WIDs(i)) Then bHasRadiusHeadSill = True
            ' Used at the partial offset check: partial offsets are removed when the radius head
            ' check is true and no unit has the Radius shape.
            If oSMG.WIDs(i).Shape = WindowTypes.Radius Then bHasOneRadiusHeadSill = True

            'Hide if Octagon
            If CC_IsOctagon(oSMG.WIDs(i)) Then bHasOctagon = True

            If strCladProfile = "Yes" Then bHasCladProfile = True
            If CC_IsDoor(oSMG.WIDs(i)) Then bHasDoor = True
        Next

        ' Later overrides win. Extension jambs or casement turn it on. Inswing casement or French,
        ' casement bay or bow, and Vivante turn it off. A group with no frame-type unit and no
        ' casement with extension jambs turns it off. Forgent turns it on last.
        If bHasExtensionJambs Then bKerfJambsOn = True
        If bHasCasement Then bKerfJambsOn = True
        'Remove inswing casement and inswing French criteria
        If bHasInswingCasement Or bHasInswingFrench Then bKerfJambsOn = False
        'Remove casement criteria
        If bHasCasementBay Or bHasCasementBow Then bKerfJambsOn = False
        'Remove kerf jambs criteria if vivante slider
        If bHasVivante = True Then bKerfJambsOn = False
        'If not a complete unit, mull kit or frame only and not a casement with extension jambs, don't display offset jamb question
        If Not bFrameOnlyDrawing And Not bFrameOnly And Not (bHasCasement And bHasExtensionJambs) Then bKerfJambsOn = False
        ' Forgent forces it on even after the earlier hides, but the series chain and the
        ' retractable screen check below can still turn it off.
        If bHasForgent = True Then bKerfJambsOn = True
        'Remove partial offset options if radius head or octagon
        If (bHasRadiusHeadSill = True And bHasOneRadiusHeadSill = False) Or bHasOctagon = True Then bHasNoBlind = False

        '---------- Get CURRENT question value ----------
        Dim strJambDepth = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth", True, "")
        ' When Other Jamb Depth is filled in, its value replaces the Jamb Depth value in
        ' intCurrentJambDepth.
        Dim strOtherJambDepth = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Other Jamb Depth", True, "")
        Dim strInstallPrep As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Installation Prep", True, "")
        Dim strPrepInstall As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Prep for Installation", True, "")
        Dim intCurrentJambDepth As Single = 0
        If Not strJambDepth = "" Then intCurrentJambDepth = CType(Frac2Num(strJambDepth), Single)
        If Not strOtherJambDepth = "" Then intCurrentJambDepth = CType(Frac2Num(strOtherJambDepth), Single)

        'Hide Offset Jambs or limit its answers by series and jamb depth
        Dim HideOffsetAnswers = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Casing Stops", True, "")
        ' Only the first matching branch runs. The first five branches switch the question off,
        ' and the Forgent branches leave it on but cut its answers. For example, Classic at depth
        ' 3 is off, and Heritage without a clad profile at 4.25 is off.
        If (bHasClassic Or bHasCladProfile) And intCurrentJambDepth < 3.25 Then
            bKerfJambsOn = False
        ElseIf bHasHeritageWS And intCurrentJambDepth < 4.3125 And bHasCladProfile = False Then
            bKerfJambsOn = False
        ElseIf (bHasUltra Or bHasVistaLuxe And bHasComplementaryProducts) And intCurrentJambDepth < 4.5625 Then
            bKerfJambsOn = False
        ElseIf bHasVistaLuxe And bHasComplementaryProducts = False Then
            bKerfJambsOn = False
        ElseIf bVinyl And bHasForgent = False Then
            bKerfJambsOn = False
        ElseIf (bHasForgent2_0) And (intCurrentJambDepth = 3.75 Or (HideOffsetAnswers.contains("Yes") And intCurrentJambDepth = 4.5625) Or _
            (strInstallPrep.Contains("Remove Fin") And (intCurrentJambDepth = 5.6875 Or intCurrentJambDepth = 4.8125))) Then
            ' Leaves "No Offset" as the only visible answer when the Forgent 2.0 depth matches one
            ' of the exact values for its casing stop or fin removal case.
            OffsetJambs.HideAllAnswers()
            OffsetJambs.Answers.SetVisible(True, "No Offset")
        ElseIf (bHasForgent2_0) And strJambDepth = "Other" And (intCurrentJambDepth < 5.375 Or (strInstallPrep.Contains("Remove Fin") And intCurrentJambDepth < 6.5)) Then
            OffsetJambs.HideAllAnswers()
            OffsetJambs.Answers.SetVisible(True, "No Offset")
        ElseIf (bHasForgent2_0) And (intCurrentJambDepth > 4.5625 Or strJambDepth = "Other") And HideOffsetAnswers = "None" Then
            OffsetJambs.HideAllAnswers()
            OffsetJambs.Answers.SetVisible(True, "No Offset")
            OffsetJambs.Answers.SetVisible(True, "All Sides Offset")
        ElseIf bHasForgent = True And (intCurrentJambDepth = 2.5 Or intCurrentJambDepth = 3 Or (strInstallPrep.Contains("Remove Fin") And (intCurrentJambDepth = 4.5625 Or intCurrentJambDepth = 3.25)) Or (intCurrentJambDepth < 4 And (strPrepInstall.contains("No") Or strInstallPrep = "Drill for Installation Only"))) Then
            OffsetJambs.HideAllAnswers()
            OffsetJambs.Answers.SetVisible(True, "No Offset")
        ElseIf (bHasForgent) And strJambDepth = "Other" And ((strInstallPrep.Contains("Remove Fin") = False And intCurrentJambDepth < 4) Or (strInstallPrep.Contains("Remove Fin") And intCurrentJambDepth < 5.125)) Then
            OffsetJambs.HideAllAnswers()
            OffsetJambs.Answers.SetVisible(True, "No Offset")
        ElseIf (bHasForgent = True) And (intCurrentJambDepth > 3 Or strJambDepth = "Other") And HideOffsetAnswers = "None" Then
            OffsetJambs.HideAllAnswers()
            OffsetJambs.Answers.SetVisible(True, "No Offset")
            OffsetJambs.Answers.SetVisible(True, "All Sides Offset")
        End If

        'Hide Offset Jambs for push outs with retractable screens
        If (bHasRetractableScreen And intCurrentJambDepth < 5) Or bRecessedHeadYesChoosen Then bKerfJambsOn = False

        'Set visibility on offset jambs 
        If bKerfJambsOn = False Then
            OffsetJambs.Visible = False
        ElseIf bHasDoor And bHasCasement Then
            OffsetJambs.HideAllAnswers()
            If OffsetJambs.Answers("All Sides Offset") IsNot Nothing Then OffsetJambs.Answers("All Sides Offset").Visible = True
        ElseIf bHasNoBlind = False Then
            For Each ans As Answer In OffsetJambs.Answers
                If (ans.BackendName.Contains("Head Only Offset") Or ans.BackendName.Contains("Sides Only Offset") Or ans.BackendName.Contains("Sides And Sill Only Offset")) Then ans.Visible = False
            Next
        End If

        'Add sill and sides only offset jamb option if user is on dev server 
        If bHasDevServerSillAndSides = True And bHasInswing And bVerticalSlider = False And bHasNoBlind Then
            ' The answer is shown here and also added to hsFilteredAnswers for the internal answer
            ' check.
            If OffsetJambs.Answers("Sides And Sill Only Offset") IsNot Nothing Then OffsetJambs.Answers("Sides And Sill Only Offset").Visible = True
            hsFilteredAnswers.Add("Sides And Sill Only Offset")
        End If

        ' Uses the first unit only, so oSMG.WIDs must hold at least one unit.
        ValidateInternalAnswers(oSMG.WIDs(0), OffsetJambs, hsFilteredAnswers)
        'Validate Answers With Visibility Conditions
        Me.ValidateCurrentQuestion(OffsetJambs, Nothing, Nothing)

        ' The info link is set after validation and regardless of whether the question ended up
        ' hidden, for non-vinyl casements with a complete unit, mull kit or frame only.
        If bHasCasement = True And (bFrameOnly = True Or bFrameOnlyDrawing = True) Then
            If bVinyl = False Then
                OffsetJambs.InfoLinkURL = GetInfoLinkURL("CSOffsetJamb.pdf")
                OffsetJambs.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
            End If
        End If

    End Sub
    ''' <summary>
    ''' Shows the question when the series is "Teutonic Series" and any unit is a tilt-slide door
    ''' whose model contains "European". It never hides the question, and it does not validate it.
    ''' </summary>
    Private Sub Validate_FrameExtensionQuestion(ByVal SourceWrap As WeltaRia.AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef FrameExtension As WeltaRia.Question)
        'This function shows the Frame Extension question for European tilt slide doors
        If FrameExtension Is Nothing Then Exit Sub

        ' True when the group has any horizontal mull whose type is not None. When True, the "Head
        ' Only" and "Head and Sill" answers are hidden on each matching unit.
        Dim bHasTeutonic As Boolean = False

        For Each Mull As WeltaRia.Mull In oSMG.Mulls
            If Mull.MullType <> MullTypes.None And Mull.MullOrientation = MullOrientations.Horizontal Then bHasTeutonic = True
        Next

        Dim strCurrentWindowType As String

        For i As Integer = 0 To oSMG.WIDs.Count - 1
            strCurrentWindowType = GetQuestionCurrentBackEndValue(oSMG.WIDs(i), "Unit", "Model", True, "")
            ' strSeries is the same on every pass; only the tilt-slide check and the model differ
            ' between units.
            If strSeries = "Teutonic Series" And CC_IsTiltSlideDoor(oSMG.WIDs(i)) And strCurrentWindowType.Contains("European") Then
                FrameExtension.Visible = True

                If bHasTeutonic = True Then
                    If FrameExtension.Answers("Head Only") IsNot Nothing Then FrameExtension.Answers("Head Only").Visible = False
                    If FrameExtension.Answers("Head and Sill") IsNot Nothing Then FrameExtension.Answers("Head and Sill").Visible = False
                End If
            End If
        Next

    End Sub

#End Region

End Class
