' Filters the answers of four casing and trim wrapping questions (installation clips, L clips,
' drip cap and casing stops) for one sub-mull group. Each validator returns at once if its
' question is Nothing. Otherwise it reads back-end answers from the wrapping and from the group's
' windows, often only the first window, WIDs(0). It then shows or hides the question or single
' answers, and may pick a current answer marked as a default. Every validator that gets past the
' Nothing check ends by calling ValidateCurrentQuestion with the same wrapping and group, so that
' call sees the filtered answers.
Option Explicit On

Imports System
Imports WeltaRia.VSAPKLibrary.CommonConstants
Imports WeltaRia.VSAPKLibrary.CSSharedFunctions
Imports TormeVex.ZALDETIAArrayList3

Partial Public Class WrappingQuestionFiltering_Casing
    Inherits WeltaRia.VSAPKLibrary


#Region "Validate Wrapping Questions"

#Region "PK2"

    ''' <summary>
    ''' Builds series and unit-type flags across all windows and finds the deepest jamb depth. These
    ''' decide whether the question is hidden, reduced to "None" only, or given a series-specific
    ''' set of clip answers. A few rules can then replace the current answer.
    ''' </summary>
    Private Sub Validate_InstallationClipsQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef InstallationClips As Paradigmplus.Question)

        If InstallationClips Is Nothing Then
            Exit Sub
        End If

        Dim HeritageTest As Boolean = False
        Dim ClassicTest As Boolean = False
        Dim UltraTest As Boolean = False
        Dim LatitudeTest As Boolean = False
        Dim Forgent2_0Test As Boolean = False
        Dim isForgent2_0 As Boolean = False
        Dim VivanteTest As Boolean = False
        Dim WindquestTest As Boolean = False
        Dim VistaLuxeTest As Boolean = False
        Dim AdvantageTest As Boolean = False
        Dim HistoryTest As Boolean = False
        Dim isClassic As Boolean = False
        Dim isEnergyPerformance As Boolean = False
        Dim isFrenchCasement As Boolean = False
        Dim isAwning As Boolean = False
        Dim isCasement As Boolean = False
        Dim isCasementAwningPicture As Boolean = False
        Dim isCasementAwningTransom As Boolean = False
        Dim isCasementBay As Boolean = False
        Dim isCasementBow As Boolean = False
        Dim isDoubleHungBay As Boolean = False
        Dim isSingleHungBay As Boolean = False
        Dim isSlidingDoor As Boolean = False
        Dim isForgentDirectSet As Boolean = False
        Dim isPocketWindow As Boolean = False
        Dim isLiftandSlide As Boolean = False
        Dim isMultiSlide As Boolean = False
        Dim isLinealBulkParts As Boolean = False
        Dim isComponentParts As Boolean = False
        Dim isComponentPartsSillOnly As Boolean = False
        Dim isForgent1_0 As Boolean = False
        Dim isSteelInstall As Boolean = False

        ' Deepest jamb depth found, as a number from Frac2Num. It stays 0 when no jamb depth is
        ' answered, so every "greater than" depth test below fails for it.
        Dim subSMGMax As Double = 0

        ' ShowClips = False hides the whole question. ShowNoClips = False leaves only the "None"
        ' answer visible.
        Dim ShowClips As Boolean = True
        Dim ShowNoClips As Boolean = True

        Dim strInstloptest As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Installation Prep", True)
        Dim strJDTest As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth", True)
        Dim strJD2Test As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth 2", True)
        Dim strJD3Test As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth 3", True)
        Dim strJDOtherTest As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Other Jamb Depth", True)
        Dim strRepPrepTest As String = GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Replacement Prep", True)

        ' Unit type and model are read only from the first window in the group, not from each
        ' window.
        Dim strClipUnitType As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Unit Type", True)
        Dim strModel As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Model", True)

        ' Takes the largest of Jamb Depth, Jamb Depth 2 and Jamb Depth 3; for example, 4 9/16 and
        ' 5 1/4 give 5.25.
        If strJDTest <> "" Then subSMGMax = Frac2Num(strJDTest)
        'Check for other jamb depths
        If strJD2Test <> "" Then
            Dim secJamb As Double = Frac2Num(strJD2Test)
            If secJamb > subSMGMax Then
                subSMGMax = secJamb
            End If
        End If
        If strJD3Test <> "" Then
            Dim thirdJamb As Double = Frac2Num(strJD3Test)
            If thirdJamb > subSMGMax Then
                subSMGMax = thirdJamb
            End If
        End If
        ' When Jamb Depth is "Other", the Other Jamb Depth value replaces the maximum outright,
        ' even if Jamb Depth 2 or 3 is deeper.
        If strJDTest = "Other" Then
            subSMGMax = Frac2Num(strJDOtherTest)
        End If

        ' Within one window, the ElseIf chain sets at most one series flag: the first name in this
        ' order found in the series name. Mixed windows can still set several flags across the
        ' group.
        For Each w As Window In oSMG.WIDs

            If w.SeriesName.ToString.Contains("Heritage") Then
                HeritageTest = True

            ElseIf w.SeriesName.ToString.Contains("Classic") Then
                ClassicTest = True

            ElseIf w.SeriesName.ToString.Contains("Ultra") Then
                UltraTest = True

            ElseIf w.SeriesName.ToString.Contains("Latitude") Then
                LatitudeTest = True

            ElseIf w.SeriesName.ToString.Contains("Windquest") Then
                WindquestTest = True

            ElseIf w.SeriesName.ToString.Contains("Advantage") Then
                AdvantageTest = True

            ElseIf w.SeriesName.ToString.Contains("Teutonic") Then
                HistoryTest = True

            ElseIf w.SeriesName.ToString.Contains("Vivante") Then
                VivanteTest = True

            ElseIf w.SeriesName.ToString.Contains("Forgent") Then
                Forgent2_0Test = True

            ElseIf w.SeriesName.ToString.Contains("VistaLuxe") Then
                VistaLuxeTest = True

            End If

        Next

        ' Each flag here is true if any window in the group matches; no flag is ever reset to
        ' False.
        For w As Integer = 0 To oSMG.WIDs.Count - 1

            Dim strCladProfile As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(w), "Unit", "Clad Profile", True)
            Dim strPerformance As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(w), "Performance", "Performance", True)
            Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(w), "Unit", "Sash Material", True)

            ' isClassic comes from the Clad Profile answer and is separate from ClassicTest, which
            ' comes from the series name.
            If strCladProfile = "Yes" Then isClassic = True

            If strPerformance.Contains("Energy Performance") Then isEnergyPerformance = True

            If CC_IsCasement(oSMG.WIDs(w)) Then
                isCasement = True
            End If
            If CC_IsAwning(oSMG.WIDs(w)) Then
                isAwning = True
            End If
            If CC_IsCasementAwningPicture(oSMG.WIDs(w)) Then
                isCasementAwningPicture = True
            End If
            If CC_IsCasementAwningTransom(oSMG.WIDs(w)) Then
                isCasementAwningTransom = True
            End If
            If CC_IsForgentDirectSet(oSMG.WIDs(w)) Then
                isForgentDirectSet = True
            End If

            If CC_IsFrenchCasement(oSMG.WIDs(w)) Then
                isFrenchCasement = True
            End If

            If CC_IsPocketWindow(oSMG.WIDs(w)) Then
                isPocketWindow = True
            End If
            If CC_IsLiftandSlide(oSMG.WIDs(w)) Then
                isLiftandSlide = True
            End If
            If CC_IsMultiSlide(oSMG.WIDs(w)) Then
                isMultiSlide = True
            End If

            If CC_IsCasementBay(oSMG.WIDs(w)) Then
                isCasementBay = True
            End If
            If CC_IsCasementBow(oSMG.WIDs(w)) Then
                isCasementBow = True
            End If
            If CC_IsDoubleHungBay(oSMG.WIDs(w)) Then
                isDoubleHungBay = True
            End If
            If CC_IsSingleHungBay(oSMG.WIDs(w)) Then
                isSingleHungBay = True
            End If
            If CC_IsSlidingDoor(oSMG.WIDs(w)) Then
                isSlidingDoor = True
            End If

            If CC_IsLinealBulkParts(oSMG.WIDs(w)) Then
                isLinealBulkParts = True
            End If
            If CC_IsComponentParts(oSMG.WIDs(w)) Then
                isComponentParts = True
            End If
            If CC_IsComponentPartsSillOnly(oSMG.WIDs(w)) Then
                isComponentPartsSillOnly = True
            End If

            If strSashMaterial.Contains("Steel") Then
                isSteelInstall = True
            End If

            If CC_IsForgent2_0(oSMG.WIDs(w)) Then
                isForgent2_0 = True
            End If
            If CC_IsForgent1_0(oSMG.WIDs(w)) Then
                isForgent1_0 = True
            End If

        Next

        ' The checks run in a fixed order. Latitude, Classic or Advantage series hide the question
        ' first, then pocket, lift-and-slide, multi-slide or lineal bulk units, then bays and
        ' bows. The depth limits run only when none of these apply, and they only restrict the
        ' answers to "None".
        If LatitudeTest Or ClassicTest Or AdvantageTest Then
            ShowClips = False
        Else
            If isPocketWindow Or isLiftandSlide Or isMultiSlide Or isLinealBulkParts Then
                ShowClips = False
            Else
                If isCasementBay Or isCasementBow Or isDoubleHungBay Or isSingleHungBay Then
                    ShowClips = False
                Else
                    ' Example: a Heritage window without clad profile and a jamb of 11 1/8
                    ' (11.125) is over 11.0, so only "None" is left visible.
                    If HeritageTest And Not isClassic And subSMGMax > 11.0 Then
                        ShowNoClips = False
                    Else
                        ' When the Heritage test fails, these limits are tried next. Ultra or
                        ' VistaLuxe over 10.75 comes first, then clad profile over 9.9375, then
                        ' any unit over 11.0; a clad-profile jamb of exactly 9.9375 is not over
                        ' and falls to the 11.0 check.
                        If (UltraTest Or VistaLuxeTest) And subSMGMax > 10.75 Then
                            ShowNoClips = False
                        ElseIf isClassic And subSMGMax > 9.9375 Then  'Case 38601 12/20/11:  We want to start hiding the None in favor of 10 1/16% clips once the jamb depth exceeds 9 15/16 inches instead of 10"
                            ShowNoClips = False
                        Else
                            If subSMGMax > 11.0 Then 'Case 18215 11/12/12:  hide this choice for Scenario 4
                                ShowNoClips = False
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Vivante overrides everything above, including a "None only" result, because ShowClips is
        ' tested first below.
        If VivanteTest Then ShowClips = False


        ' Case 30210 7/22/14 hide for Component Parts
        If isComponentParts Or isComponentPartsSillOnly Then
            ' Nothing later sets the question visible again, so this hide stands even though the
            ' answer filtering below still runs.
            InstallationClips.Visible = False
        End If

        ' Case 35928: Hide for parts only quote
        If (Not strClipUnitType = "Complete Unit") And (Not strClipUnitType = "Mull Kit") And (Not strClipUnitType = "Frame Only") And (strClipUnitType = "Parts Only") Then
            InstallationClips.Visible = False
        ElseIf ShowClips = False Then
            InstallationClips.Visible = False
        ElseIf ShowNoClips = False Then
            ' HideAllAnswers first, so only the answers switched back on afterwards remain. Each
            ' answer is checked for Nothing because an answer set may lack it.
            InstallationClips.HideAllAnswers()
            If InstallationClips.Answers.Item("None") IsNot Nothing Then InstallationClips.Answers.Item("None").Visible = True
        Else
            ' Full filtering branch: every answer is hidden, then series and jamb rules switch on
            ' the allowed answers.
            InstallationClips.HideAllAnswers()
            ' Series other than Windquest, Forgent and Teutonic: up to 5.1875 and not steel gives
            ' None, 6 5/16 and 10 1/16. Steel gives None only. Deeper jambs give None and 10 1/16,
            ' so 5.25 drops the 6 5/16 clips.
            If WindquestTest = False And Forgent2_0Test = False And HistoryTest = False Then
                If subSMGMax <= 5.1875 And Not isSteelInstall Then
                    If InstallationClips.Answers.Item("None") IsNot Nothing Then InstallationClips.Answers.Item("None").Visible = True 'Case 18215 11/12/12:  add this choice for Scenario 4
                    If InstallationClips.Answers.Item("6 5/16"" Clips") IsNot Nothing Then InstallationClips.Answers.Item("6 5/16"" Clips").Visible = True
                    If InstallationClips.Answers.Item("10 1/16"" Clips") IsNot Nothing Then InstallationClips.Answers.Item("10 1/16"" Clips").Visible = True
                ElseIf isSteelInstall Then
                    If InstallationClips.Answers.Item("None") IsNot Nothing Then InstallationClips.Answers.Item("None").Visible = True
                Else
                    If InstallationClips.Answers.Item("None") IsNot Nothing Then InstallationClips.Answers.Item("None").Visible = True 'Case 18215 11/12/12:  add this choice for Scenario 4
                    If InstallationClips.Answers.Item("10 1/16"" Clips") IsNot Nothing Then InstallationClips.Answers.Item("10 1/16"" Clips").Visible = True
                End If
            Else
                ' Teutonic is tested before Forgent, so a group that has both gets only the
                ' Teutonic pair.
                If HistoryTest Then
                    If InstallationClips.Answers.Item("None") IsNot Nothing Then InstallationClips.Answers.Item("None").Visible = True
                    If InstallationClips.Answers.Item("5 7/8"" Clips") IsNot Nothing Then InstallationClips.Answers.Item("5 7/8"" Clips").Visible = True
                ElseIf Forgent2_0Test Then 'Case 9761 - [We don't want to hide them anymore since installation is possible]
                    ' Forgent always keeps None and 8" clips. 5 7/8" clips are added if any one of
                    ' the three depth rules below holds.
                    If InstallationClips.Answers.Item("None") IsNot Nothing Then InstallationClips.Answers.Item("None").Visible = True
                    If InstallationClips.Answers.Item("8"" Clips") IsNot Nothing Then InstallationClips.Answers.Item("8"" Clips").Visible = True

                    ' Rule one: jamb up to 4.5625 with no "Remove Fin" installation prep.
                    If subSMGMax <= 4.5625 Then
                        If Not strInstloptest.Contains("Remove Fin") Then
                            If InstallationClips.Answers.Item("5 7/8"" Clips") IsNot Nothing Then InstallationClips.Answers.Item("5 7/8"" Clips").Visible = True
                        End If
                    End If

                    ' Rule two: "Remove Fin" with a jamb under 5.625, when some window is Forgent
                    ' 2.0.
                    If subSMGMax < 5.625 Then
                        If isForgent2_0 AndAlso strInstloptest.Contains("Remove Fin") Then
                            If InstallationClips.Answers.Item("5 7/8"" Clips") IsNot Nothing Then InstallationClips.Answers.Item("5 7/8"" Clips").Visible = True
                        End If
                    End If

                    ' Rule three: "Remove Fin" with a jamb under 5.6875 and a casement, awning,
                    ' direct-set, casement/awning picture or Forgent 1.0 window. For example, a
                    ' casement with a 5.625 jamb fails rule two but passes this one.
                    If strInstloptest.Contains("Remove Fin") Then
                        If subSMGMax < 5.6875 Then
                            If isCasement Or isAwning Or isForgentDirectSet Or isCasementAwningPicture Or isForgent1_0 Then
                                If InstallationClips.Answers.Item("5 7/8"" Clips") IsNot Nothing Then InstallationClips.Answers.Item("5 7/8"" Clips").Visible = True
                            End If
                        End If
                    End If

                Else
                    ' Reached only for Windquest groups. Without Energy Performance, "Yes, Sent
                    ' Loose" and "None" are both shown.
                    If Not isEnergyPerformance Then
                        If InstallationClips.Answers.Item("Yes, Sent Loose") IsNot Nothing Then InstallationClips.Answers.Item("Yes, Sent Loose").Visible = True
                        If InstallationClips.Answers.Item("None") IsNot Nothing Then InstallationClips.Answers.Item("None").Visible = True
                    Else
                        InstallationClips.Answers.Item("None").Visible = True
                        ' With Energy Performance, "None" is always shown. "Yes, Sent Loose" is
                        ' dropped only for this exact Replacement Prep value.
                        If Not strRepPrepTest = "Remove Fin and Drill with Frame-Head Expander" Then
                            If InstallationClips.Answers.Item("Yes, Sent Loose") IsNot Nothing Then InstallationClips.Answers.Item("Yes, Sent Loose").Visible = True
                        End If
                    End If
                End If
            End If

            'Case 29113 7/31/14 QA translation override
            If QATranslate_IsTranslateAllowed(oSMG.WIDs(0), 5) Then
                ' Runs only in the full filtering branch. For a Teutonic sliding door, an existing
                ' "8" Clips" answer is moved to "5 7/8" Clips", but only if that answer is still
                ' visible after the filtering above.
                If HistoryTest And isSlidingDoor Then
                    If Not InstallationClips.CurrentAnswer Is Nothing Then
                        If InstallationClips.CurrentAnswerBackendName = "8"" Clips" Then
                            If Not InstallationClips.Answers("5 7/8"" Clips") Is Nothing Then
                                If InstallationClips.Answers("5 7/8"" Clips").Visible = True Then
                                    InstallationClips.CurrentAnswer = InstallationClips.Answers("5 7/8"" Clips")
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        If Not InstallationClips Is Nothing Then
            ' This default is applied after all filtering, whatever answers the branches left
            ' visible.
            If CC_IsCGImyQ(oSMG.WIDs.Item(0)) Then
                'Case 27275 7/9/14 Default answer to no clips for fin set windows. 
                'Case 28634 7/23/14 Since fin set just uses a strap across the sides and bottom no clips are need.
                InstallationClips.SetCurrentAnswer("None")
                InstallationClips.AnsweredBy = AnsweredBy.DefaultValue
            End If
        End If

        ' Called last, so it works with the final visibility and current answer.
        ValidateCurrentQuestion(InstallationClips, SourceWrap, oSMG)

    End Sub


    ''' <summary>
    ''' Only ever makes the L clips question visible, for a Vivante first window. It never hides it,
    ''' so otherwise the question keeps the visibility it arrived with.
    ''' </summary>
    Private Sub Validate_InstallationLClipsQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef InstallationLClips As Paradigmplus.Question)

        If InstallationLClips Is Nothing Then
            Exit Sub
        End If

        Dim VivanteTest As Boolean = CC_IsVivante(oSMG.WIDs(0))

        If VivanteTest Then
            InstallationLClips.Visible = True
        End If

        ValidateCurrentQuestion(InstallationLClips, SourceWrap, oSMG)

    End Sub


    Private Sub Validate_DripCapQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef DripCap As Paradigmplus.Question)

        If DripCap Is Nothing Then
            Exit Sub
        End If

        ' All unit-type tests use only the first window of the group.
        Dim isForgent As Boolean = CC_IsForgent(oSMG.WIDs(0))
        Dim isFSC_SlidingDoor As Boolean = CC_IsFSCSlidingDoor(oSMG.WIDs(0))
        Dim isFSC_SlidingDoorTransom As Boolean = CC_IsFSCSlidingDoorTransom(oSMG.WIDs(0))
        Dim CornerTest As Boolean = CC_IsCornerSection(oSMG.WIDs(0))

        Dim strModel As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Model", True)
        ' Installation prep and exterior casing are read from the first window's parent wrapping,
        ' not from SourceWrap.
        Dim strInstallPrep As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(0).ParentWrapping, "Casing-Jambs-Trim", "Installation Prep", True)
        Dim strExteriorCasing As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)

        ' In VB And binds tighter than Or. This reads as Forgent, or an FSC sliding door or
        ' transom with the Glastra complementary model, and in either case not a corner section.
        If (isForgent Or (isFSC_SlidingDoor Or isFSC_SlidingDoorTransom) And strModel = "Complementary Forgent - Glastra") And Not CornerTest Then
            DripCap.Visible = True

            ' HeadOnlyTest hides "Yes (Head Only)" and HiddenDripCapTest hides "No"; both can stay
            ' False, and then all answers are left as they are.
            Dim HeadOnlyTest As Boolean = False
            Dim HiddenDripCapTest As Boolean = False

            ' Remove Fin prep, any exterior casing or an ANGLE_SP shape decides the case at once,
            ' before any window counting.
            If strInstallPrep.Contains("Remove Fin") Or strExteriorCasing <> "No Casing" Or oSMG.WIDs(0).Shape = WindowTypes.ANGLE_SP Then
                HeadOnlyTest = True
            Else
                If oSMG.WIDs.Count = 1 Then
                    If CC_IsSlidingDoor(oSMG.WIDs(0)) Then
                        ' The count stays 0 when there is no parent windowset or no "Number of
                        ' Panels Wide" question. Then the door falls to the HiddenDripCapTest
                        ' branch, the same as a multi-panel door.
                        Dim numPanelsWide As Single = 0
                        If oSMG.WIDs(0).ParentWindowset IsNot Nothing Then
                            If oSMG.WIDs(0).ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing Then
                                numPanelsWide = oSMG.WIDs(0).ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
                            End If
                        End If
                        If numPanelsWide = 1 Then
                            HeadOnlyTest = True
                        Else
                            HiddenDripCapTest = True
                        End If
                    ElseIf CC_IsSlidingDoorTransom(oSMG.WIDs(0)) Then
                        HeadOnlyTest = True
                    End If
                Else
                    'Case 9807 - [If all the windows are transoms, hide noncasing]
                    Dim NumWindows As Single = 0
                    Dim transomCount As Single = 0
                    For Each w As Window In oSMG.WIDs
                        If w.TopMulls.Count = 0 Then
                            NumWindows = NumWindows + 1
                            If CC_IsSlidingDoorTransom(w) Then
                                transomCount = transomCount + 1
                            End If
                        End If
                    Next
                    If NumWindows = 1 And transomCount = 1 Then
                        HeadOnlyTest = True
                    ElseIf NumWindows > 1 Then
                        HiddenDripCapTest = True
                    End If
                End If
            End If

            If HeadOnlyTest Then DripCap.Answers.SetVisible(False, "Yes (Head Only)")
            If HiddenDripCapTest Then DripCap.Answers.SetVisible(False, "No")
        End If

        ValidateCurrentQuestion(DripCap, SourceWrap, oSMG)

    End Sub


    ''' <summary>
    ''' Shows the question for the Forgent series, flags unit types across the windows and picks
    ''' help images. It then sets defaults from the first window's "Ship Interior Stops Loose"
    ''' answer and reacts to slider mulls.
    ''' </summary>
    Private Sub Validate_CasingStopsQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef CasingStops As Paradigmplus.Question)

        If CasingStops Is Nothing Then
            Exit Sub
        End If

        If strSeries = "Forgent Series" Then
            CasingStops.Visible = True
        End If

        Dim isRemoveFin As Boolean = False
        Dim isRemoveFinGlastra As Boolean = False
        Dim isCasement As Boolean = False
        Dim isAwningPicture As Boolean = False
        Dim isCasementAwningPicture As Boolean = False
        Dim isDoubleHung As Boolean = False
        Dim isDoubleHungStudio As Boolean = False
        Dim isForgentCasementAwningDirectSet As Boolean = False
        Dim isForgentDoubleHungDirectSet As Boolean = False
        Dim isStudioSliding As Boolean = False

        For w As Integer = 0 To oSMG.WIDs.Count - 1

            ' Model and installation prep come from the first window on every pass, so the two
            ' remove-fin flags depend only on the first window and on strSeries.
            Dim strModel As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Model", True)
            Dim strInstallBlocks As String = GetQuestionCurrentBackEndValue(oSMG.WIDs(0).ParentWrapping, "Casing-Jambs-Trim", "Installation Prep", True)

            If strSeries = "Forgent Series" And strInstallBlocks.Contains("Remove Fin") Then isRemoveFin = True
            If strSeries = "Forgent Series" And strModel = "Glastra/Wood" And strInstallBlocks.Contains("Remove Fin") Then isRemoveFinGlastra = True

            If CC_IsCasement(oSMG.WIDs(w)) Then
                isCasement = True
            End If
            ' Awning windows also set isCasement, so the flag covers both unit types.
            If CC_IsAwning(oSMG.WIDs(w)) Then
                isCasement = True
            End If

            If CC_IsCasementAwningPicture(oSMG.WIDs(w)) Then
                isCasementAwningPicture = True
            End If
            If CC_IsDoubleHung(oSMG.WIDs(w)) Then
                isDoubleHung = True
            End If
            If CC_IsDoubleHungStudio(oSMG.WIDs(w)) Then
                isDoubleHungStudio = True
            End If
            If CC_IsForgentSlidingWindow(oSMG.WIDs(w)) Then
                isStudioSliding = True
            End If
            If CC_IsForgentCasementAwningDirectSet(oSMG.WIDs(w)) Then
                isForgentCasementAwningDirectSet = True
            End If
            If CC_IsForgentDoubleHungDirectSet(oSMG.WIDs(w)) Then
                isForgentDoubleHungDirectSet = True
            End If

        Next

        ' Help images are chosen in this order of precedence: double hung, studio or sliding
        ' first, then casement/awning direct set, then double-hung direct set. Only answers whose
        ' backend name contains "Yes" get an image; others keep theirs.
        For Each ans As Paradigmplus.Answer In CasingStops.Answers
            If isDoubleHung Or isDoubleHungStudio Or isStudioSliding Then
                If ans.BackendName.Contains("Yes") Then ans.HelpImage = "QA\Milenix\Images\Casing\DHCasingStop.jpg"
            ElseIf isForgentCasementAwningDirectSet Then
                If ans.BackendName.Contains("Yes") Then ans.HelpImage = "QA\Milenix\Images\Casing\CSDirectSetCasingStop.jpg"
            ElseIf isForgentDoubleHungDirectSet Then
                If ans.BackendName.Contains("Yes") Then ans.HelpImage = "QA\Milenix\Images\Casing\DHDirectSetCasingStop.jpg"
            End If
        Next

        'Case 31854 7/1/2014 
        If QATranslate_IsTranslateAllowed(oSMG.WIDs(0), 10) Then
            ' For Glastra with remove fin, the Unit question's answer is mapped: "No" gives "Yes,
            ' Applied" and "Yes" gives "Shipped Loose". For all other cases, "No" or an empty
            ' answer gives "None". Nothing changes if that question has no current answer.
            Dim oQG As Paradigmplus.QuestionGroup = oSMG.WIDs(0).QuestionGroups.Item("Unit")
            'Case 35586: Reverse logic for Glastra
            If isRemoveFinGlastra Then
                If Not oQG Is Nothing Then
                    Dim oQ1 As Paradigmplus.Question = oQG.Questions.Item("Ship Interior Stops Loose")
                    If Not oQ1 Is Nothing Then
                        If Not oQ1.CurrentAnswer Is Nothing Then
                            If oQ1.CurrentAnswerBackendName = "No" Then ' Applied to false
                                If Not CasingStops.Answers.Item("Yes, Applied") Is Nothing Then
                                    CasingStops.CurrentAnswer = CasingStops.Answers.Item("Yes, Applied")
                                    CasingStops.AnsweredBy = AnsweredBy.DefaultValue
                                End If
                            ElseIf oQ1.CurrentAnswerBackendName = "Yes" Then 'Loose
                                If Not CasingStops.Answers.Item("Yes, Shipped Loose") Is Nothing Then
                                    CasingStops.CurrentAnswer = CasingStops.Answers.Item("Yes, Shipped Loose")
                                    CasingStops.AnsweredBy = AnsweredBy.DefaultValue
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                If Not oQG Is Nothing Then
                    Dim oQ1 As Paradigmplus.Question = oQG.Questions.Item("Ship Interior Stops Loose")
                    If Not oQ1 Is Nothing Then
                        If Not oQ1.CurrentAnswer Is Nothing Then
                            If oQ1.CurrentAnswerBackendName = "No" Or oQ1.CurrentAnswerBackendName = "" Then
                                If Not CasingStops.Answers.Item("None") Is Nothing Then
                                    CasingStops.CurrentAnswer = CasingStops.Answers.Item("None")
                                    CasingStops.AnsweredBy = AnsweredBy.DefaultValue
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        'Case 25143 4/4/14 hide Casing Stops for quotes with slider mulls
        Dim bContainsSliderMulls As Boolean = False
        ' The scan stops at the first slider mull. One slider is enough to hide "Yes, Applied".
        If Not oSMG.Mulls Is Nothing Then
            If oSMG.Mulls.Count > 0 Then
                For Each oMull As Paradigmplus.Mull In oSMG.Mulls
                    If oMull.MullType = MullTypes.Slider Then
                        bContainsSliderMulls = True
                        Exit For
                    End If
                Next
            End If
        End If
        If bContainsSliderMulls Then
            CasingStops.Answers.SetVisible(False, "Yes, Applied")
        End If
        ' This runs after the slider hide and after the defaults above. Any "Yes, Applied" answer
        ' that ended up hidden, even one just set by the mapping, moves to "Yes, Shipped Loose"
        ' when that answer is visible.
        If Not CasingStops.CurrentAnswer Is Nothing Then
            If Not CasingStops.Answers("Yes, Applied") Is Nothing Then
                If CasingStops.CurrentAnswer Is CasingStops.Answers("Yes, Applied") Then
                    If Not CasingStops.Answers("Yes, Shipped Loose") Is Nothing Then
                        If CasingStops.Answers("Yes, Applied").Visible = False And CasingStops.Answers("Yes, Shipped Loose").Visible = True Then
                            CasingStops.CurrentAnswer = CasingStops.Answers("Yes, Shipped Loose")
                            CasingStops.AnsweredBy = AnsweredBy.DefaultValue
                        End If
                    End If
                End If
            End If
        End If

        ' With this translation allowed, any of the three known answers is re-marked as a default
        ' answer, even if the user chose it.
        If QATranslate_IsTranslateAllowed(oSMG.WIDs(0), 31) Then
            If Not CasingStops.CurrentAnswer Is Nothing Then
                If CasingStops.CurrentAnswerBackendName = "Yes, Shipped Loose" Or CasingStops.CurrentAnswerBackendName = "Yes, Applied" Or CasingStops.CurrentAnswerBackendName = "None" Then
                    CasingStops.AnsweredBy = AnsweredBy.DefaultValue
                End If
            End If
        End If
        ' Called last, so it sees the final answer visibility and current answer.
        ValidateCurrentQuestion(CasingStops, SourceWrap, oSMG)

    End Sub

#End Region

#End Region

End Class
