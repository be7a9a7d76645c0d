Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary

#Region "Weather Locking Color 225 ZALDETIA50639"
    ''' <summary>
    ''' Picks a piece category from the product flags and the Unit Type answer. The question is
    ''' shown only when there is a category, and its answers are filtered through attribute
    ''' table 225. Returns without change when the question is Nothing.
    ''' </summary>
    Private Sub Validate_WeatherstripColorQuestion(ByVal SourceWindow As Window, ByRef WeatherstripColor As Question)
        ' This procedure enforces the business rules for validating the new Question called "Weatherstrip Color" to be implemented in a later iteration.  The actual question creation may or may not be a part of this current iteration.
        ' The following logic will be called only through the Superstore option.
        If WeatherstripColor Is Nothing Then Exit Sub
        Dim isDoHu As Boolean
        Dim isCasement As Boolean
        Dim isDoHuBay As Boolean
        Dim isSingleHungBay As Boolean             '/3.5.78.34
        Dim isSingleHung As Boolean                '/3.5.78.34
        Dim isExtDoor As Boolean
        Dim isTransom As Boolean
        Dim isFoldingDoor As Boolean
        Dim setPieceCategory As String = ""
        Dim isVinyl As Boolean
        Dim isVistaLuxe As Boolean
        Dim isLuxeOrUltra As Boolean
        Dim sashNumberCurrentBEValue, unitTypeValue, subunitTypeValue, hingingCurrentValue, unitModelValue, unitOperationValue, unitSashMaterial, astragalQuestionAnswer As String
        Dim isInswingCasement, isInswingFrenchCasement As Boolean
        Dim isFrenchHinged As Boolean
        Dim isAllStatUnit As Boolean
        Dim isPhase2 As Boolean
        Dim isCornerSectionUnit As Boolean

        ' WeatherstripColor frame color from CatalogCatalog_10_18_2016.xlsm  as part of ZALDETIA50639“Weathstripping Color”
        ' Set the backend values of the current sash question.
        sashNumberCurrentBEValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        subunitTypeValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
        hingingCurrentValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        ' unitTypeValue holds the Frame Type answer, not Unit Type, and only the VistaLuxe
        ' transom Sash Set rule reads it. The Unit Type answer is in sashNumberCurrentBEValue.
        unitTypeValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type", True, "")
        unitModelValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        unitSashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
        unitOperationValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
        astragalQuestionAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "With Astragal", True, "")

        isDoHu = CC_IsDoubleHung(SourceWindow)
        isSingleHung = CC_IsSingleHung(SourceWindow)                                  '/3.5.78.34
        isDoHuBay = CC_IsDoubleHungBay(SourceWindow)
        isSingleHungBay = CC_IsSingleHungBay(SourceWindow)                            '/3.5.78.34
        isCasement = CC_IsCasementProduct(SourceWindow)
        isInswingCasement = CC_IsInswingCasement(SourceWindow)
        isInswingFrenchCasement = CC_IsInswingFrenchCasement(SourceWindow)
        isExtDoor = CC_IsExteriorDoor(SourceWindow)
        isTransom = CC_IsSwingingDoorTransom(SourceWindow)
        isFoldingDoor = CC_IsFoldingDoorOrWindow(SourceWindow)
        isVinyl = CC_IsVinyl(SourceWindow)
        isVistaLuxe = CC_IsVistaLuxe(SourceWindow)
        ' isLuxeOrUltra holds CC_IsVivante here and only drives the XDARI override below.
        isLuxeOrUltra = CC_IsVivante(SourceWindow)
        isFrenchHinged = CC_IsFrenchHinged(SourceWindow)
        isAllStatUnit = CC_IsAllStat(SourceWindow)
        isPhase2 = CC_IsPhase2(SourceWindow)
        isCornerSectionUnit = CC_IsCornerSection(SourceWindow) '/3.5.78.83                  

        ' This section sets the visibility of the Weatherstrip Color question so that it is outside of the local answer string assignments.
        WeatherstripColor.Visible = True

        ' 3.5.106.207 changed operands "or" to "bitwise or" 
        If (isInswingCasement Or isInswingFrenchCasement) And (sashNumberCurrentBEValue = "Complete Unit" Or sashNumberCurrentBEValue = "Frame Only" Or sashNumberCurrentBEValue = "Parts Only" Or (sashNumberCurrentBEValue = "Sash Only" And (subunitTypeValue = "All" Or (subunitTypeValue = "Left" And hingingCurrentValue = "LR-R") Or (subunitTypeValue = "Right" And hingingCurrentValue = "LR-L"))) Or sashNumberCurrentBEValue = "Astragal Only") Then           '/3.6.152.2 add hinging logic to sash only condition        '/3.5.78.34
            ' The branches are tried in order and the first match wins, so a unit that
            ' qualifies here never reaches the DH1 or CS1 branches.
            setPieceCategory = "XD1B"
        ElseIf Not isVinyl And (isDoHu Or isSingleHung Or isDoHuBay Or isSingleHungBay) And unitModelValue <> "Majesta" And (sashNumberCurrentBEValue = "Complete Unit" Or sashNumberCurrentBEValue = "Mull Kit" Or sashNumberCurrentBEValue = "Sash Only" Or sashNumberCurrentBEValue = "Parts Only") And isPhase2 Then             '/3.5.78.34      '/3.5.78.83
            ' DH1 and CS1 both need isPhase2 and a non-vinyl unit. Without them these units
            ' get a category only if a later branch matches, and otherwise the question is
            ' hidden.
            setPieceCategory = "DH1"
        ElseIf Not isVinyl And isCasement And (sashNumberCurrentBEValue = "Complete Unit" Or sashNumberCurrentBEValue = "Mull Kit" Or sashNumberCurrentBEValue = "Sash Only" Or sashNumberCurrentBEValue = "Parts Only") And isPhase2 Then             '/3.5.78.83
            setPieceCategory = "CS1"
        ElseIf isFoldingDoor And (sashNumberCurrentBEValue = "Complete Unit" Or sashNumberCurrentBEValue = "Mull Kit" Or sashNumberCurrentBEValue = "Frame Only" Or sashNumberCurrentBEValue = "Parts Only" Or sashNumberCurrentBEValue = "Sash Only" Or sashNumberCurrentBEValue = "Astragal Only") Then
            ' Folding units get XD1B for every Unit Type listed, with no material or vinyl
            ' check.
            setPieceCategory = "XD1B"
        ElseIf Not isVinyl And (isExtDoor Or (isTransom And unitModelValue = "Match Inswing Door Profile")) And Not unitSashMaterial.Contains("Steel") And (sashNumberCurrentBEValue = "Complete Unit" Or sashNumberCurrentBEValue = "Mull Kit" Or sashNumberCurrentBEValue = "Frame Only" Or sashNumberCurrentBEValue = "Parts Only" Or sashNumberCurrentBEValue = "Sash Only" Or (sashNumberCurrentBEValue = "Astragal Only" And isFrenchHinged)) Then
            ' In this branch VistaLuxe gives XD2 and everything else gives XD1B. Astragal Only
            ' reaches this branch only for French hinged units.
            If (isVistaLuxe) And (isTransom Or isExtDoor) Then
                setPieceCategory = "XD2"
            Else
                setPieceCategory = "XD1B"
            End If
            ' This runs after the XD2/XD1B choice, so an exterior door for which CC_IsVivante
            ' is true gets XDARI even when it is also VistaLuxe.
            If isLuxeOrUltra And isExtDoor Then
                setPieceCategory = "XDARI"
            End If
        ElseIf isExtDoor And unitSashMaterial.Contains("Steel") And (sashNumberCurrentBEValue = "Complete Unit" Or sashNumberCurrentBEValue = "Mull Kit" Or sashNumberCurrentBEValue = "Frame Only") Then 'ZALDETIA50639
            ' Steel exterior doors get ST1 only for Complete Unit, Mull Kit or Frame Only. Any
            ' other Unit Type on a steel door leaves the category empty.
            setPieceCategory = "ST1"
        ElseIf isVistaLuxe And isTransom And unitTypeValue = "Sash Set" Then          '/3.5.78.51
            ' Reached only when no earlier branch matched.
            setPieceCategory = "XD2"
        End If
        ' Hides the question when there is no category, for outswing all-stat exterior doors
        ' other than VistaLuxe, and for other shapes. setPieceCategory is not cleared in the
        ' last two cases, so the answers are still filtered below while the question stays
        ' hidden.
        If (setPieceCategory = "" Or (Not isVistaLuxe And isExtDoor And unitOperationValue = "Outswing" And isAllStatUnit) Or CC_IsOtherShape(SourceWindow)) Then       '/3.5.78.47   '/3.5.78.49        '/3.5.80.1   change OR to AND
            WeatherstripColor.Visible = False
        End If
        ' This runs after the check above, so a corner section exterior door sold as Sash Only
        ' stays hidden whatever its category.
        If isExtDoor And isCornerSectionUnit And sashNumberCurrentBEValue = "Sash Only" Then
            WeatherstripColor.Visible = False
        End If

        ' This section limits the color answer picklist values.
        If Not setPieceCategory = "" And Not WeatherstripColor Is Nothing Then
            ' Every answer is hidden first, and an answer comes back only when the lookup
            ' returns exactly "True". With no category the answers keep the visibility they
            ' already had.
            WeatherstripColor.HideAllAnswers()
            Dim qAnswer As Answer
            Dim AttributeValue As String = ""
            For Each qAnswer In WeatherstripColor.Answers
                AttributeValue = PK_LookupAttribute(SourceWindow, "225", setPieceCategory, qAnswer.BackendName, "-")
                If AttributeValue = "True" Then
                    qAnswer.Visible = True
                End If
            Next
        End If
        ' A Bronze choice on an exterior or folding door is replaced by Rustic. Each Answers
        ' lookup is checked for Nothing before use, and the swap runs after the filtering
        ' above.
        If Not WeatherstripColor.CurrentAnswer Is Nothing And (isExtDoor Or isFoldingDoor) AndAlso Not WeatherstripColor.Answers("Bronze") Is Nothing AndAlso WeatherstripColor.CurrentAnswer Is WeatherstripColor.Answers("Bronze") AndAlso Not WeatherstripColor.Answers("Rustic") Is Nothing Then
            WeatherstripColor.CurrentAnswer = WeatherstripColor.Answers("Rustic")
        End If


        ' Kept last so it sees the final visibility, the filtered answers and any
        ' Bronze-to-Rustic swap.
        ValidateCurrentQuestion(WeatherstripColor, SourceWindow)

    End Sub                  ' end 225
#End Region

#Region "Vertical Weatherstrip Color 390"
    ''' <summary>
    ''' Only ever sets Visible to True, so when the rule fails the question keeps the visibility
    ''' it already had. The model must equal Sterling or XL Sterling exactly, unlike the
    ''' extrusion rules, which accept any model containing "Sterling". Here unitTypeValue holds
    ''' the Unit Type answer.
    ''' </summary>
    Private Sub Validate_VerticalWeatherstripColor(ByVal SourceWindow As AWindow, ByRef VerticalWeatherstripColor As Question)
        ' This procedure enforces the business rules for validating the new Question called "Weatherstrip Color" to be implemented in a later iteration.  The actual question creation may or may not be a part of this current iteration.
        ' The following logic will be called only through the Superstore option.
        If VerticalWeatherstripColor Is Nothing Then Exit Sub

        Dim unitTypeValue, currentModelValue As String
        Dim isPocketWindow, isDoublehung, isDoublehungBay, isSingleHung, isSingleHungBay, isDevServer As Boolean      '/3.5.78.34

        ' Set the backend values of the current sash question.
        unitTypeValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        currentModelValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")


        isPocketWindow = CC_IsPocketWindow(SourceWindow)
        isDoublehung = CC_IsDoubleHung(SourceWindow)
        isDoublehungBay = CC_IsDoubleHungBay(SourceWindow)
        isSingleHung = CC_IsSingleHung(SourceWindow)                              '/3.5.78.34
        isSingleHungBay = CC_IsSingleHungBay(SourceWindow)                        '/3.5.78.34
        isDevServer = CC_IsUserOnDevServer(SourceWindow)


        ' This section sets the visibility of the Vertical Weatherstrip Color question so that it is outside of the local answer string assignments.
        If (isDoublehung Or isSingleHung Or isDoublehungBay Or isSingleHungBay) And (currentModelValue = "Sterling" Or currentModelValue = "XL Sterling") And (unitTypeValue = "Complete Unit" Or unitTypeValue = "Mull Kit" Or unitTypeValue = "Frame Only" Or unitTypeValue = "Jambliner Only") Then
            VerticalWeatherstripColor.Visible = True
        End If
        ValidateCurrentQuestion(VerticalWeatherstripColor, SourceWindow)
    End Sub                  ' end 390
#End Region

#Region "Interlock and Weatherstrip Color 245"
    ''' <summary>
    ''' Each rule only turns the question on, showing Black and hiding Beige. Nothing here hides
    ''' the question, so it keeps its earlier visibility when no rule matches. Returns when the
    ''' question is Nothing.
    ''' </summary>
    Private Sub Validate_InterlockandWeatherstripColorQuestion(ByVal SourceWindow As Window, ByRef InterlockandWeatherstripColor As Question)
        If InterlockandWeatherstripColor Is Nothing Then Exit Sub

        Dim unitTypeValue, currentVintageValue, componentPart As String
        Dim isClassicUnit, isDevServer, isUltra, isLuxeOrUltra, isSlidingDoor, isMultiSlideSD, isHeritage As Boolean
        ' panelQty stays 0 without a parent windowset or a Number of Panels Wide layout
        ' question. In that case only the Interlock component kit rule can show the question.
        Dim panelQty As Single

        ' Set the backend values of the current unit type question.
        unitTypeValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        currentVintageValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True, "")
        'set backend values of current component part question  
        componentPart = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True, "")

        'Setting the Booean Values
        isHeritage = CC_IsHeritage(SourceWindow)
        isClassicUnit = CC_IsClassic(SourceWindow)
        isUltra = CC_IsUltra(SourceWindow)
        ' Here isLuxeOrUltra holds CC_IsVistaLuxe, not CC_IsVivante as in the weatherstrip
        ' rule.
        isLuxeOrUltra = CC_IsVistaLuxe(SourceWindow)
        isSlidingDoor = CC_IsSlidingDoor(SourceWindow)
        isMultiSlideSD = CC_IsMultiSlide(SourceWindow)
        isDevServer = CC_IsUserOnDevServer(SourceWindow)
        If Not SourceWindow.ParentWindowset Is Nothing Then
            If Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                panelQty = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If


        ' Needs a panel count of 2 or more, so a single-panel door (1) never qualifies through
        ' the sliding door rules.
        If (isUltra Or isHeritage Or isClassicUnit Or isLuxeOrUltra) And isSlidingDoor And panelQty >= 2 And (unitTypeValue = "Complete Unit" Or unitTypeValue = "Mull Kit" Or unitTypeValue = "Sash Only" Or unitTypeValue = "Frame Only") Then
            InterlockandWeatherstripColor.Visible = True
            InterlockandWeatherstripColor.Answers.SetVisible(True, "Black")
            InterlockandWeatherstripColor.Answers.SetVisible(False, "Beige")
        End If
        If (isUltra Or isLuxeOrUltra) And isMultiSlideSD And panelQty >= 2 And (unitTypeValue = "Complete Unit" Or unitTypeValue = "Mull Kit" Or unitTypeValue = "Sash Only" Or unitTypeValue = "Frame Only") Then
            InterlockandWeatherstripColor.Visible = True
            InterlockandWeatherstripColor.Answers.SetVisible(True, "Black")
            InterlockandWeatherstripColor.Answers.SetVisible(False, "Beige")
        End If
        'show answer based on component part Interlock Kit
        If unitTypeValue = "Component Part Kit" And componentPart = "Interlock" Then
            ' This rule has no product or panel check and applies to any Component Part Kit
            ' whose part is Interlock.
            InterlockandWeatherstripColor.Visible = True
            InterlockandWeatherstripColor.Answers.SetVisible(True, "Black")
            InterlockandWeatherstripColor.Answers.SetVisible(False, "Beige")
        End If
        ' For Ultra and Heritage units, the listed vintages and an empty Vintage answer do not
        ' qualify. Classic units qualify at any vintage.
        If (isUltra Or isHeritage Or isClassicUnit) And isSlidingDoor And panelQty >= 2 And (unitTypeValue = "Complete Unit" Or unitTypeValue = "Mull Kit" Or unitTypeValue = "Sash Only" Or unitTypeValue = "Frame Only") And ((currentVintageValue <> "#407" And currentVintageValue <> "" And currentVintageValue <> "#217" And currentVintageValue <> "#218 Lock Location" And currentVintageValue <> "#418" And currentVintageValue <> "#918" And currentVintageValue <> "#220" And currentVintageValue <> "Pre-#220") Or isClassicUnit) Then
            InterlockandWeatherstripColor.Visible = True
            InterlockandWeatherstripColor.Answers.SetVisible(True, "Black")
            InterlockandWeatherstripColor.Answers.SetVisible(False, "Beige")
        End If

        ValidateCurrentQuestion(InterlockandWeatherstripColor, SourceWindow)
    End Sub                  ' end 245
#End Region

#Region "Exterior Sterling Extrusion Finish 239 & 242 ZALDETIA70510"
    ''' <param name="SourceWindow">The current Window being configured.</param>
    ''' <param name="ExteriorSterlingFrameExtrusionFinish">This refers to the Frame Extrusion Finish Question.</param>
    ''' <param name="ExteriorSterlingSashExtrusionFinish">This refers to the Sash Extrusion Finish.</param>
    Private Sub Validate_ExteriorSterlingExtrusionFinishQuestion(ByVal SourceWindow As Window, ByRef ExteriorSterlingFrameExtrusionFinish As Question, ByRef ExteriorSterlingSashExtrusionFinish As Question)     ' 4.1.4.5 changed from VSADDLibrary.AQuestion type to Question Type
        ' This procedure enforces the business rules for validating the new Question called "Exterior Sterling Extrusion Finish" to be implemented in a later iteration.  The actual question creation may or may not be a part of this current iteration.
        ' The following logic will be called only through the Superstore option.
        If ExteriorSterlingFrameExtrusionFinish Is Nothing Then Exit Sub
        ' Both questions must exist, and if either is Nothing neither one is touched.
        If ExteriorSterlingSashExtrusionFinish Is Nothing Then Exit Sub

        '4.1.4.5 declare as local variables
        Dim exteriorSterlingFrameExtrusionFinishAnswerString As New List(Of String)
        ' Each list gets the two extrusion finishes only when its rule passes. Otherwise it
        ' stays empty and is still passed to ValidateInternalAnswers.
        Dim exteriorSterlingSashExtrusionFinishAnswerString As New List(Of String)
        Dim unitTypeBackEndValue, subunitTypeValue, isExteriorFrameFinish, isExteriorSashFinish, UnitModelBackEnddValue As String
        Dim isDoubleHung, isDoHuGroup, isSingleHungGroup, isDevServer As Boolean

        ' Set the backend values of the current sash question.
        unitTypeBackEndValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        subunitTypeValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
        UnitModelBackEnddValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        ' Despite the "is" prefix, these hold the backend answer strings of the exterior
        ' finish questions.
        isExteriorFrameFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish", True, "")      ' 4.1.4.5 Use code from enhancement to current question instead of old obsoleted PK1540
        isExteriorSashFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")       ' 4.1.4.5 Use code from enhancement to current question instead of old obsoleted PK1540

        ' This section sets the visibility of the Exterior Sterling Extrusion Finish question so that it is outside of the local answer string assignments.
        isDoubleHung = CC_IsHeritage(SourceWindow)
        ' The rules below need isDoubleHung, which holds CC_IsHeritage, together with either
        ' the DH or the SH group.
        isDoHuGroup = CC_IsDHGroup(SourceWindow)
        isSingleHungGroup = CC_IsSHGroup(SourceWindow)
        isDevServer = CC_IsUserOnDevServer(SourceWindow)

        ' Contains("Sterling") lets any model whose name includes Sterling qualify, for
        ' example XL Sterling. The frame rule accepts Frame Only but not Sash Only.
        If (unitTypeBackEndValue = "Complete Unit" Or unitTypeBackEndValue = "Mull Kit" Or unitTypeBackEndValue = "Frame Only") And isDoubleHung And (isDoHuGroup Or isSingleHungGroup) And UnitModelBackEnddValue.Contains("Sterling") = True Then
            If isExteriorFrameFinish = "Unfinished" Or isExteriorFrameFinish = "Primed Latex" Or isExteriorFrameFinish = "KP2 Primed" Or isExteriorFrameFinish = "Double Coat Clear" Or isExteriorFrameFinish = "Stain with Double Coat Sealer" Then      ' 4.1.4.5 Use code from enhancement to current question instead of old obsoleted PK1540
                ExteriorSterlingFrameExtrusionFinish.Visible = True
                exteriorSterlingFrameExtrusionFinishAnswerString.Add("Mica 70% Fluoropolymer")
                exteriorSterlingFrameExtrusionFinishAnswerString.Add("Anodized")

            End If
        End If
        ' And binds tighter than Or, so the Sub Unit Type test applies only to Sash Only.
        ' Complete Unit and Mull Kit qualify at any sub unit, and Sash Only qualifies only
        ' with All or Top. Frame Only never qualifies for the sash question.
        If (unitTypeBackEndValue = "Complete Unit" Or unitTypeBackEndValue = "Mull Kit" Or unitTypeBackEndValue = "Sash Only" And (subunitTypeValue = "All" Or subunitTypeValue = "Top")) And isDoubleHung And (isDoHuGroup Or isSingleHungGroup) And UnitModelBackEnddValue.Contains("Sterling") = True Then
            If isExteriorSashFinish = "Unfinished" Or isExteriorSashFinish = "Primed Latex" Or isExteriorSashFinish = "KP2 Primed" Or isExteriorSashFinish = "Double Coat Clear" Or isExteriorSashFinish = "Stain with Double Coat Sealer" Then      ' 4.1.4.5 Use code from enhancement to current question instead of old obsoleted PK1540
                ExteriorSterlingSashExtrusionFinish.Visible = True
                exteriorSterlingSashExtrusionFinishAnswerString.Add("Mica 70% Fluoropolymer")
                exteriorSterlingSashExtrusionFinishAnswerString.Add("Anodized")
            End If
        End If
        '4.1.4.5 Use code from enhancement (PK1540) to current question
        ' This section limits the color answer picklist values.

        ValidateInternalAnswers(SourceWindow, ExteriorSterlingFrameExtrusionFinish, exteriorSterlingFrameExtrusionFinishAnswerString)
        ValidateInternalAnswers(SourceWindow, ExteriorSterlingSashExtrusionFinish, exteriorSterlingSashExtrusionFinishAnswerString)
        ValidateCurrentQuestion(ExteriorSterlingFrameExtrusionFinish, Nothing)
        ValidateCurrentQuestion(ExteriorSterlingSashExtrusionFinish, SourceWindow)


    End Sub
    ''' <param name="ExteriorSterlingFrameExtrusionColor">It refers to the current Frame Extrusion Color Question</param>
    ''' <param name="ExteriorSterlingSashExtrusionColor">It refers to the currrent Sash Extrusion Color Question</param>
    Private Sub Validate_ExteriorSterlingExtrusionColorQuestion(ByVal SourceWindow As Window, ByRef ExteriorSterlingFrameExtrusionColor As Question, ByRef ExteriorSterlingSashExtrusionColor As Question)   ' 4.1.4.5 changed question type

        ' Both questions must exist. Each color is shown only under the same unit and exterior
        ' finish rules as its extrusion finish, and only when that extrusion finish is not
        ' Primed. The extrusion finish answers are read as they currently stand.
        If ExteriorSterlingFrameExtrusionColor Is Nothing Then Exit Sub
        If ExteriorSterlingSashExtrusionColor Is Nothing Then Exit Sub
        Dim unitTypeBackEndValue, modelBackendValue, exteriorFrameFinish, exteriorSashFinish, exteriorSterlingFrameExtrusionFinishBE, exteriorSterlingSashExtrusionFinishBE As String
        Dim isDoubleHung, isDoHuGroup, isSingleHungGroup, isDevServer As Boolean

        ' Set the backend values of the current sash question.
        unitTypeBackEndValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        modelBackendValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        exteriorFrameFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish", True, "")
        exteriorSashFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")
        exteriorSterlingFrameExtrusionFinishBE = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sterling Frame Extrusion Finish", True, "")      ' 4.1.4.5 use code from enhancement to current question instead of obsoleted PK1540 has been taken from VSA003
        exteriorSterlingSashExtrusionFinishBE = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sterling Sash Extrusion Finish", True, "")      ' 4.1.4.5 use code from enhancement to current question instead of obsoleted PK1540 has been taken from VSA003

        ' This section sets the visibility of the Exterior Sterling Frame Extrusion Color question.
        isDoubleHung = CC_IsHeritage(SourceWindow)
        isDoHuGroup = CC_IsDHGroup(SourceWindow)
        isSingleHungGroup = CC_IsSHGroup(SourceWindow)
        isDevServer = CC_IsUserOnDevServer(SourceWindow)

        ' This mirrors the frame extrusion finish rule, with the extra Primed check below.
        If (unitTypeBackEndValue = "Complete Unit" Or unitTypeBackEndValue = "Mull Kit" Or unitTypeBackEndValue = "Frame Only") And isDoubleHung And (isDoHuGroup Or isSingleHungGroup) And modelBackendValue.Contains("Sterling") = True Then
            If exteriorFrameFinish = "Unfinished" Or exteriorFrameFinish = "Primed Latex" Or exteriorFrameFinish = "KP2 Primed" Or exteriorFrameFinish = "Double Coat Clear" Or exteriorFrameFinish = "Stain with Double Coat Sealer" Then
                If Not exteriorSterlingFrameExtrusionFinishBE = "Primed" Then
                    ExteriorSterlingFrameExtrusionColor.Visible = True
                    ' The color list is keyed by the chosen extrusion finish, so changing that
                    ' finish changes which colors are offered.
                    ValidateColorAnswersFromTable(SourceWindow, exteriorSterlingFrameExtrusionFinishBE, ExteriorSterlingFrameExtrusionColor)        '/3.5.77.0
                End If
            End If
        End If

        ' This section sets the visibility of the Exterior Sterling Sash Extrusion Color question.
        If (unitTypeBackEndValue = "Complete Unit" Or unitTypeBackEndValue = "Mull Kit" Or unitTypeBackEndValue = "Sash Only") And isDoubleHung And (isDoHuGroup Or isSingleHungGroup) And modelBackendValue.Contains("Sterling") = True Then
            ' Unlike the sash extrusion finish rule, Sash Only qualifies here at any Sub Unit
            ' Type.
            If exteriorSashFinish = "Unfinished" Or exteriorSashFinish = "Primed Latex" Or exteriorSashFinish = "KP2 Primed" Or exteriorSashFinish = "Double Coat Clear" Or exteriorSashFinish = "Stain with Double Coat Sealer" Then
                If Not exteriorSterlingSashExtrusionFinishBE = "Primed" Then
                    ExteriorSterlingSashExtrusionColor.Visible = True
                    ValidateColorAnswersFromTable(SourceWindow, exteriorSterlingSashExtrusionFinishBE, ExteriorSterlingSashExtrusionColor)        '/3.5.77.0
                End If
            End If
        End If

        ValidateCurrentQuestion(ExteriorSterlingFrameExtrusionColor, Nothing)
        ValidateCurrentQuestion(ExteriorSterlingSashExtrusionColor, SourceWindow)
    End Sub
#End Region

End Class
