' Decides, for one window, whether three colour questions (Euro hinge colour, astragal and
' margin-cover colour, and grids-in-airspace colour) are shown, and which answers they may take.
' Each validator reads other questions' current back-end values through
' GetQuestionCurrentBackEndValue and the CC_ predicates, and turns the question's Visible flag on
' when one of its rules matches. It then narrows the answers, either from a hard-coded list or
' through ValidateColorAnswersFromTable keyed by a finish or bar-size string. Each validator ends
' with ValidateCurrentQuestion, so that call sees every change made before it. No method here sets
' Visible to False, so a question keeps its incoming visibility unless a rule turns it on.
#Region "Imports"

Imports TormeVex
Imports WeltaRia

#End Region

Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary

#Region "Validation_EuroHingeColorQuestion"

    ''' <summary>
    ''' Shows the Euro hinge colour question when the window's series, unit type and hardware rules
    ''' match, and builds the list of allowed colour back-end names. That list goes to
    ''' ValidateInternalAnswers.
    ''' </summary>
    Private Sub Validate_EuroHingeColorQuestion(ByVal SourceWindow As Window, ByRef EuroHingeColor As Question)

        ' A missing question ends the method before either closing validation call runs.
        If EuroHingeColor Is Nothing Then Exit Sub

        Dim blnIsCasement, blnIsFrenchCasement, blnIsAwning, blnIsAllStat, blnIsGeometric, blnIsRadiusHead As Boolean
        Dim blnIsUltra As Boolean
        Dim strUnit, strPerformanceClass, strUnitType, strHardwareAccessories, strApplyHardware As String
        Dim strValidAnswers As New List(Of String)
        Dim anAnswer As Answer
        Dim blnSeriesQualifies As Boolean = False

        ' Every rule below compares these strings exactly, so a renamed back-end value quietly
        ' stops a rule from matching.
        strUnit = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        strHardwareAccessories = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware", True, "")
        strPerformanceClass = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True, "")
        strApplyHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Apply Hardware", True, "")

        blnIsCasement = CC_IsCasement(SourceWindow)
        blnIsFrenchCasement = CC_IsFrenchCasement(SourceWindow)
        blnIsAwning = CC_IsAwning(SourceWindow)
        blnIsRadiusHead = CC_IsRadiusHead(SourceWindow)
        blnIsGeometric = CC_IsGeometric(SourceWindow)
        blnIsAllStat = CC_IsAllStat(SourceWindow)
        blnIsUltra = CC_IsUltra(SourceWindow)

        ' The series test uses the literal SeriesName, while later rules use CC_IsUltra; the two
        ' are separate checks.
        If SourceWindow.SeriesName = "Heritage Series" Or _
            SourceWindow.SeriesName = "Ultra Series" Or _
            SourceWindow.SeriesName = "Classic Series" Then
            blnSeriesQualifies = True
        End If

        ' Outer gate: complete units and mull kits always pass, sash-only units pass only when
        ' hardware is applied, and all-stat windows never pass. When the gate fails,
        ' strValidAnswers stays empty and no rule shows the question.
        If (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or _
            (strUnitType = "Sash Only" And strApplyHardware = "Yes")) And blnSeriesQualifies And _
            Not blnIsAllStat Then
            ' And binds tighter than Or in VB, so this reads RadiusHead Or (Geometric And Euro
            ' Hinges). A radius-head casement therefore shows the question even when Euro Hinges
            ' is not among the chosen hardware.
            If (blnIsCasement Or blnIsAwning) And _
            (blnIsRadiusHead Or blnIsGeometric And strHardwareAccessories.Contains("Euro Hinges")) Then EuroHingeColor.Visible = True

            ' Heritage casements and awnings with an impact or hurricane-zone performance class
            ' show the question whatever hardware is chosen.
            If SourceWindow.SeriesName = "Heritage Series" And (blnIsCasement Or blnIsAwning) And _
                (strPerformanceClass.Contains("Impact") Or strPerformanceClass.Contains("Hurricane Zone")) Then
                EuroHingeColor.Visible = True
            End If

            If SourceWindow.SeriesName = "Heritage Series" And blnIsCasement And strHardwareAccessories.Contains("Euro Hinges") Then EuroHingeColor.Visible = True
            If SourceWindow.SeriesName = "Heritage Series" And blnIsAwning And strUnit = "Crank Out" And strHardwareAccessories.Contains("Euro Hinges") Then EuroHingeColor.Visible = True

            ' The rules from here on are independent Ifs that only ever set True, so their order
            ' does not matter. Example: a non-awning Classic Series window whose hardware contains
            ' Euro Hinges passes this first test.
            If Not blnIsAwning And Not SourceWindow.SeriesName = "Ultra Series" And strHardwareAccessories.Contains("Euro Hinges") Then EuroHingeColor.Visible = True
            If blnIsAwning And Not blnIsUltra And strHardwareAccessories.Contains("Euro Hinges") Then EuroHingeColor.Visible = True

            If Not blnIsAwning And Not blnIsUltra And strHardwareAccessories.Contains("Euro Hinges") Then EuroHingeColor.Visible = True
            If blnIsFrenchCasement And (blnIsRadiusHead Or (Not blnIsUltra)) And strHardwareAccessories.Contains("Euro Hinges") And _
                strUnit = "Crank Out" Then _
                EuroHingeColor.Visible = True

            ' Collects the whitelisted back-end names and gives each a help image. Answers that
            ' match no Case stay out of strValidAnswers, and their HelpImage is left unchanged.
            For Each anAnswer In EuroHingeColor.Answers
                Select Case anAnswer.BackendName
                    ' The three Case groups are handled the same way; only the image path set for
                    ' each name differs.
                    Case "Auburn", "Light Bronze", "Medium Bronze"
                        strValidAnswers.Add(anAnswer.BackendName)

                        If anAnswer.BackendName = "Auburn" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-AAU.gif"
                        ElseIf anAnswer.BackendName = "Light Bronze" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-ALB.gif"
                        ElseIf anAnswer.BackendName = "Medium Bronze" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-AMB.gif"
                        End If

                    Case "Autumn Spice", "Cafe Noir", "Cashmere Pearl", "Driftwood", "Espresso", _
                         "Golden Harvest", "Hazelnut", "Pearlescent White", "Pesto"
                        strValidAnswers.Add(anAnswer.BackendName)

                        If anAnswer.BackendName = "Autumn Spice" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MAS.gif"
                        ElseIf anAnswer.BackendName = "Cafe Noir" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MCN.gif"
                        ElseIf anAnswer.BackendName = "Cashmere Pearl" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MCP.gif"
                        ElseIf anAnswer.BackendName = "Driftwood" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MDW.gif"
                        ElseIf anAnswer.BackendName = "Espresso" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MES.gif"
                        ElseIf anAnswer.BackendName = "Golden Harvest" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MGH.gif"
                        ElseIf anAnswer.BackendName = "Hazelnut" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MHZ.gif"
                        ElseIf anAnswer.BackendName = "Pearlescent White" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MPW.gif"
                        ElseIf anAnswer.BackendName = "Pesto" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MPT.gif"
                        End If

                    Case "Antique Red", "Bay Leaf", "Butterscotch", "Cape Cod", "Frosted Jade", "Kiwi", _
                    "Manchester", "Merlot", "Patriotic Blue", "Pumpkin Spice", "Sand", "Waterford"
                        strValidAnswers.Add(anAnswer.BackendName)

                        If anAnswer.BackendName = "Antique Red" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-AR.gif"
                        ElseIf anAnswer.BackendName = "Bay Leaf" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-BL.gif"
                        ElseIf anAnswer.BackendName = "Butterscotch" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-BS.gif"
                        ElseIf anAnswer.BackendName = "Cape Cod" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-CC.gif"
                        ElseIf anAnswer.BackendName = "Frosted Jade" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-FJ.gif"
                        ElseIf anAnswer.BackendName = "Kiwi" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-KI.gif"
                        ElseIf anAnswer.BackendName = "Manchester" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MN.gif"
                        ElseIf anAnswer.BackendName = "Merlot" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-ML.gif"
                        ElseIf anAnswer.BackendName = "Patriotic Blue" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-PB.gif"
                        ElseIf anAnswer.BackendName = "Pumpkin Spice" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-PS.gif"
                        ElseIf anAnswer.BackendName = "Sand" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-SN.gif"
                        ElseIf anAnswer.BackendName = "Waterford" Then
                            anAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-WF.gif"
                        End If
                End Select
            Next anAnswer

            ' AndAlso short-circuits, so CurrentAnswer is dereferenced only after the null check.
            ' The answer is marked as system-chosen only when it is visible and on the whitelist.
            If (Not (EuroHingeColor.CurrentAnswer Is Nothing)) AndAlso EuroHingeColor.CurrentAnswer.Visible AndAlso _
            strValidAnswers.Contains(EuroHingeColor.CurrentAnswerBackendName) Then
                EuroHingeColor.AnsweredBy = AnsweredBy.System
            End If

        End If

        ' Runs whether or not the gate passed; when the gate failed, the list it receives is
        ' empty.
        ValidateInternalAnswers(SourceWindow, EuroHingeColor, strValidAnswers)
        ValidateCurrentQuestion(EuroHingeColor, SourceWindow)

    End Sub
#End Region

#Region "Validation_AstragalColor"
    ''' <summary>
    ''' Shows and filters the astragal colour and exterior margin-cover colour questions. The finish
    ''' string passed to ValidateColorAnswersFromTable selects the colour set for each question.
    ''' </summary>
    Private Sub Validate_AstragalColor(ByVal SourceWindow As AWindow, ByRef AstragalColor As Question, ByRef ExteriorMarginCoverColor As Question)

        ' Both questions are required: if either is missing, neither is validated.
        If AstragalColor Is Nothing Then Exit Sub
        If ExteriorMarginCoverColor Is Nothing Then Exit Sub

        Dim sngPanelsWide As Single
        Dim strAstragalType, strExteriorMarginCoverType, strSashMaterial, strPanelGrain, strExteriorSashFinish, strExteriorSashColor, strExteriorFrameFinish, strExteriorMarginCoverFinish, strUnitType, strMarginCoverMatch As String
        Dim blnIsHeritage, blnIsUltra, blnIsVistaLuxe, blnIsPhase2, blnIsUserOnDevServer, blnIsInternal, blnIsFSCExteriorDoor, blnIsSlidingDoor As Boolean
        Dim strValidAnswers As New List(Of String)

        strAstragalType = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Astragal Type", True, "")
        strExteriorMarginCoverType = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Astragal Margin Cover", True, "")
        strSashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
        strPanelGrain = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Grain", True, "")
        strExteriorSashFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")
        strExteriorSashColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Color", True, "")
        strExteriorFrameFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish", True, "")
        strExteriorMarginCoverFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Margin Cover Finish", True, "")
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        strMarginCoverMatch = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Match All Exterior Colors", True, "")

        blnIsHeritage = CC_IsHeritage(SourceWindow)
        blnIsUltra = CC_IsUltra(SourceWindow)
        blnIsVistaLuxe = CC_IsVistaLuxe(SourceWindow)
        blnIsPhase2 = CC_IsPhase2(SourceWindow)
        blnIsUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)
        blnIsInternal = CC_IsInternal(SourceWindow)
        blnIsFSCExteriorDoor = CC_IsFSCExteriorDoor(SourceWindow)
        blnIsSlidingDoor = CC_IsSlidingDoor(SourceWindow)

        ' The panel count is read only when the window belongs to a windowset that has the layout
        ' question; otherwise sngPanelsWide keeps its default of zero.
        If Not (SourceWindow.ParentWindowset Is Nothing) Then
            If Not (SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing) Then
                sngPanelsWide = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        ' Astragal colour is considered only when an astragal type is chosen and
        ' CC_IsUserOnDevServer is true.
        If Not strAstragalType = "" And blnIsUserOnDevServer Then
            ' By VB precedence this reads: (Extruded And ((Complete Unit Or Mull Kit) And Match
            ' No, Or Sash Only)) Or Astragal Only. So an "Astragal Only" unit shows the question
            ' for any sash material, while an extruded complete unit needs Match All Exterior
            ' Colors set to "No".
            If strSashMaterial = "Extruded" And ((strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") And strMarginCoverMatch = "No" Or strUnitType = "Sash Only") Or _
                strUnitType = "Astragal Only" Then
                AstragalColor.Visible = True
                ValidateColorAnswersFromTable(SourceWindow, strExteriorSashFinish, AstragalColor)
            ElseIf strUnitType = "Frame Only" And Not strExteriorSashFinish = "Unfinished" And Not strExteriorSashFinish = "KP2 Primed" And Not strExteriorSashFinish = "Primed Latex" And Not strExteriorSashFinish = "Double Coat Clear" Then
                AstragalColor.Visible = True
                ValidateColorAnswersFromTable(SourceWindow, strExteriorSashFinish, AstragalColor)
            End If
        End If

        ' Margin-cover colour applies only when the margin cover question answers "Yes"; the
        ' branches below are exclusive, and the first match wins.
        If strExteriorMarginCoverType = "Yes" Then
            ' Example: sash and cover finish both "Anodized" with match "Yes" fails this branch,
            ' because the cover would follow the sash colour. It then falls through to the
            ' material-based branches.
            If (strExteriorMarginCoverFinish = "70% Fluoropolymer" Or strExteriorMarginCoverFinish = "Mica 70% Fluoropolymer" Or strExteriorMarginCoverFinish = "Anodized") _
                    And (strMarginCoverMatch = "No" Or strMarginCoverMatch = "" Or Not strExteriorSashFinish = strExteriorMarginCoverFinish) Then
                ExteriorMarginCoverColor.Visible = True
                ValidateColorAnswersFromTable(SourceWindow, strExteriorMarginCoverFinish, ExteriorMarginCoverColor)
            ElseIf (strSashMaterial = "Wood" Or strSashMaterial = "Fiberglass") And strExteriorSashFinish = "K-Kron2" _
                    And (strMarginCoverMatch = "No" Or strMarginCoverMatch = "") Then
                ExteriorMarginCoverColor.Visible = True
                ValidateColorAnswersFromTable(SourceWindow, strExteriorSashFinish, ExteriorMarginCoverColor)
            ElseIf strSashMaterial = "Fiberglass" And strExteriorSashFinish = "Stained" Then
                ExteriorMarginCoverColor.Visible = True
                ValidateColorAnswersFromTable(SourceWindow, strExteriorMarginCoverFinish, ExteriorMarginCoverColor)
            End If
        End If

        ' Both questions are validated even when neither was made visible above.
        ValidateCurrentQuestion(AstragalColor, SourceWindow)
        ValidateCurrentQuestion(ExteriorMarginCoverColor, SourceWindow)

    End Sub

#End Region

#Region "Grids in Airspace Color Validation"
    ''' <summary>
    ''' Shows the airspace grille colour question for grids-in-airspace units without an SDL panel
    ''' style. It builds a bar-size key, with series-specific suffixes, for the colour table.
    ''' </summary>
    Private Sub Validate_GridsInAirspaceColorQuestion(ByVal SourceWindow As AWindow, ByVal strSeries As String, ByRef AirspaceGrilleColor As Question)

        If AirspaceGrilleColor Is Nothing Then Exit Sub

        Dim strSDLPanelStyle, strGlassThickness As String
        Dim strSerpentGrilleSize, strCurrentAnswerBackendName As String
        Dim aGlass As Glass
        Dim aHubTypequestion As Question
        strSDLPanelStyle = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")
        strGlassThickness = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Thickness", True, "")
        ' The bar size is read from the grille application rather than a named section. This
        ' string is then the lookup key, so every suffix appended below changes which colours are
        ' offered.
        strSerpentGrilleSize = GetQuestionCurrentBackEndValue(SourceWindow.Grilleapp, "Bar Size", True, "")

        If (GetGrilleAppBackEndValue(SourceWindow) = "Grids In Airspace" And Not strSDLPanelStyle.Contains("SDL")) Then

            AirspaceGrilleColor.Visible = True
            If strSeries = "Latitude Series" Or strSeries = "Windquest Series" Or strSeries = "Teutonic Series" Then
                ' Example: a bar size "X" in one of these series becomes "X-V", and becomes
                ' "X-V-S" when any visible glass pane has Solid Hub chosen.
                strSerpentGrilleSize = strSerpentGrilleSize + "-V"
                For Each aGlass In SourceWindow.glass
                    aHubTypequestion = aGlass.Questions.Item("Hub Type")
                    If Not aHubTypequestion Is Nothing Then
                        If Not aHubTypequestion.CurrentAnswer Is Nothing Then
                            strCurrentAnswerBackendName = aHubTypequestion.CurrentAnswerBackendName
                            If aHubTypequestion.Visible = True AndAlso aHubTypequestion.CurrentAnswerBackendName = "Solid Hub" Then
                                ' With several solid-hub panes, the EndsWith test keeps "-S" from
                                ' being appended more than once.
                                If strSerpentGrilleSize.EndsWith("-S") = False Then
                                    strSerpentGrilleSize = strSerpentGrilleSize + "-S"
                                End If
                            End If
                        End If
                    End If
                Next aGlass
            ElseIf strSeries = "Forgent Series" And strGlassThickness = "Triple Glazed" Then
                ' Only triple-glazed Forgent Series units get the "-FT" key; other Forgent units
                ' keep the plain bar size.
                strSerpentGrilleSize = strSerpentGrilleSize + "-FT"
            End If
            ValidateColorAnswersFromTable(SourceWindow, strSerpentGrilleSize, AirspaceGrilleColor)
        End If
        ' This block runs whether or not the grids block above ran. Because it compares against
        ' the literal unsuffixed size, it can match only when no suffix was appended.
        If (QATranslate_IsTranslateAllowed(SourceWindow, QATranslate.Airspace) = True) Then
            If Not (AirspaceGrilleColor.CurrentAnswer Is Nothing) Then
                If AirspaceGrilleColor.CurrentAnswerBackendName = "Beige Exterior w/ Cherry Interior" Then
                    If strSerpentGrilleSize = "5/8"" Flat Bi-Color" Then
                        ' Switches to the "Custom" answer only when the question offers one;
                        ' otherwise the current answer stays as it is.
                        If Not (AirspaceGrilleColor.Answers("Custom") Is Nothing) Then
                            AirspaceGrilleColor.CurrentAnswer = AirspaceGrilleColor.Answers("Custom")
                            AirspaceGrilleColor.AnsweredBy = AnsweredBy.System
                        End If
                    End If
                End If
            End If
        End If
        ' Runs after any switch to "Custom", so validation sees the final answer.
        ValidateCurrentQuestion(AirspaceGrilleColor, SourceWindow)
    End Sub


#End Region

End Class
