' Narrows which answers a window's Sash Material and Which Panel Styles questions may show, using
' the product series, many yes/no product checks on the window and answers already given on the
' Unit question. FilterSashMaterial computes all its checks once, hides every answer, then shows
' the allowed ones through one branch per product family: exterior door, sliding door, folding or
' multislide, pivot door, or everything else by series and shape. Overrides for lineal bulk parts,
' saddle parts and commercial doors are applied after that branch, then the current answer may be
' changed, and the shared validation runs last. FilterWhichPanelStyles reads the current Sash
' Material answer, so what it shows follows whatever value the sash material filtering leaves
' current.
Imports TormeVex
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region " Private Methods "
    ''' <summary>
    ''' SashMaterial is changed in place: answer visibility, the current answer, Locked and
    ''' AnsweredBy. sQNumberPanels is only read, as a panel count compared with 1, 2 and 3.
    ''' </summary>
    Private Sub FilterSashMaterial(ByVal SourceWindow As AWindow, ByVal strSeries As String, ByRef SashMaterial As Question, ByRef sQNumberPanels As Single)
#Region "Define  and Initialize Variables"
        ' Returning early lets the rest of the method use SashMaterial without checking it for
        ' Nothing again.
        If SashMaterial Is Nothing Then Exit Sub
        Dim blnExteriorDoor As Boolean
        Dim blnCommercialDoor As Boolean
        Dim blnIsDirectSet As Boolean
        Dim blnFSCExteriorDoor As Boolean
        Dim blnSlidingDoor As Boolean
        Dim blnFSCSlidingDoor As Boolean
        Dim blnIsDoubleHung As Boolean
        Dim blnIsSingleHung As Boolean
        Dim blnDoubleSlider As Boolean
        Dim blnTripleSlider As Boolean
        Dim blnDoubleHungBay As Boolean
        Dim blnIsSingleHungBay As Boolean
        Dim blnDoubleSingleHungStudio As Boolean
        Dim blnDoubleSingleHungTransom As Boolean
        Dim blnSwingingDoorTransom As Boolean
        Dim blnIsPivotDoor As Boolean
        Dim blnIsSashKit As Boolean
        Dim blnCasementRectangle As Boolean
        Dim blnCasementVinyl As Boolean
        Dim blnIsRound As Boolean
        Dim blnIsComponentParts As Boolean
        Dim blnIsComponentPDLKit As Boolean
        Dim blnIsComponentGlazingBead As Boolean
        Dim blnIsComponentSaddle As Boolean
        Dim blnIsVistaLuxe As Boolean
        Dim blnIsVistaLuxeDirectSet As Boolean
        Dim blnIsVistaLuxeCasementAwningDirectSet As Boolean
        Dim blnIsVistaLuxeAL As Boolean
        Dim blnIsComplementaryProducts As Boolean
        Dim blnTiltTurn As Boolean
        Dim blnTiltTurnTransom As Boolean
        Dim blnFoldingDoorOrWindow As Boolean
        Dim blnMultislide As Boolean
        Dim blnPhase2 As Boolean
        Dim blnLinealBulkParts As Boolean
        Dim blnIsUserOnDevServer As Boolean
        Dim blnVentingSidelite As Boolean
        Dim blnFieldRemove As Boolean
        Dim blnIsCGImyQ As Boolean
        Dim blnIsVivanteDirectSet As Boolean
        Dim blnIsUltraCasementT As Boolean

        Dim strUnitType As String
        Dim strHingingType As String
        Dim strSidelite As String
        Dim strUnitModel As String
        Dim strUnitVintage As String
        Dim strPanelStyles As String
        Dim strUnitRound As String
        Dim strGrilleType As String
        Dim aryValidSashMaterial As New List(Of String)

        ' Every check is evaluated once against SourceWindow, and the branches below only combine
        ' these values.
        blnExteriorDoor = CC_IsExteriorDoor(SourceWindow)
        blnCommercialDoor = CC_IsCommercialDoor(SourceWindow)
        blnFSCExteriorDoor = CC_IsFSCExteriorDoor(SourceWindow)
        blnSlidingDoor = CC_IsSlidingDoor(SourceWindow)
        blnFSCSlidingDoor = CC_IsFSCSlidingDoor(SourceWindow)
        blnIsDoubleHung = CC_IsDoubleHung(SourceWindow)
        blnIsSingleHung = CC_IsSingleHung(SourceWindow)
        blnDoubleSlider = CC_IsDoubleSlider(SourceWindow)
        blnTripleSlider = CC_IsTripleSlider(SourceWindow)
        blnDoubleHungBay = CC_IsDoubleHungBay(SourceWindow)
        blnIsSingleHungBay = CC_IsSingleHungBay(SourceWindow)
        blnDoubleSingleHungStudio = CC_IsDoubleSingleHungStudio(SourceWindow)
        blnDoubleSingleHungTransom = CC_IsDoubleSingleHungTransom(SourceWindow)
        blnSwingingDoorTransom = CC_IsSwingingDoorTransom(SourceWindow)
        blnIsPivotDoor = CC_IsPivotDoor(SourceWindow)
        blnIsSashKit = CC_IsSashKit(SourceWindow)
        blnCasementVinyl = CC_IsVinyl(SourceWindow)
        blnIsDirectSet = CC_IsDirectSet(SourceWindow)
        blnCasementRectangle = CC_IsRectangle(SourceWindow)
        blnIsRound = CC_IsRadiusInSquareOut(SourceWindow)
        blnFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(SourceWindow)
        blnMultislide = CC_IsMultiSlide(SourceWindow)
        blnLinealBulkParts = CC_IsLinealBulkParts(SourceWindow)
        blnIsComponentParts = CC_IsComponentParts(SourceWindow)
        blnIsComponentPDLKit = CC_IsComponentPartsPDLKit(SourceWindow)
        blnIsComponentGlazingBead = CC_IsComponentPartsGlazingBead(SourceWindow)
        blnIsComponentSaddle = CC_IsComponentPartsSaddle(SourceWindow)
        blnIsVistaLuxe = CC_IsVistaLuxe(SourceWindow)
        blnIsVistaLuxeDirectSet = CC_IsVistaLuxeDirectSet(SourceWindow)
        blnIsVistaLuxeCasementAwningDirectSet = CC_IsVistaLuxeCasementAwningDirectSet(SourceWindow)
        blnIsVistaLuxeAL = CC_IsVistaLuxeAL(SourceWindow)
        blnIsComplementaryProducts = CC_IsComplementaryProducts(SourceWindow)
        blnTiltTurn = CC_IsTiltTurn(SourceWindow)
        blnTiltTurnTransom = CC_IsTiltTurnTransom(SourceWindow)
        blnPhase2 = CC_IsPhase2(SourceWindow)
        blnIsUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)
        blnVentingSidelite = CC_IsVentingSidelite(SourceWindow)
        blnIsVivanteDirectSet = CC_IsVivanteDirectSet(SourceWindow)
        blnFieldRemove = CC_IsFieldService(SourceWindow)
        blnIsCGImyQ = CC_IsCGImyQ(SourceWindow)
        blnIsUltraCasementT = False
        ' Only an Ultra Series tilt/turn that is not a tilt/turn transom counts; this flag is used
        ' only when the main condition below is false.
        If strSeries = "Ultra Series" And blnTiltTurn And Not blnTiltTurnTransom Then
            blnIsUltraCasementT = True
        End If

        ' These are back-end values, and the code below compares them with exact literals such as
        ' "Complete Unit" or "Pre-#306", so the text must match exactly.
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        strHingingType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")
        strSidelite = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite Operation")
        strUnitModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        strUnitVintage = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage")
        strPanelStyles = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Which Panel Styles")
        strUnitRound = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Radius Blind Stop/Casing")
        Dim GrilleApp As AGrilleApp
        GrilleApp = SourceWindow.Grilleapp
        ' Defaults to an empty string when there is no grille app, so the True Divided Lites
        ' comparison can run without a Nothing check.
        strGrilleType = ""
        If GrilleApp IsNot Nothing Then
            strGrilleType = GrilleApp.DisplayName
        End If

        ' For Vivante the model is forced to "Vivante", so the exterior door and folding door
        ' table lookups use that model key.
        If strSeries = "Vivante Windows and Doors" Then
            strUnitModel = "Vivante"
        End If

#End Region

        ' And binds tighter than Or, so this reads (not Advantage and not vinyl and not direct
        ' set) Or (VistaLuxe and swinging door transom and direct set and not field service
        ' saddle). An Advantage Series window without those VistaLuxe flags fails the test and
        ' goes to the Ultra tilt/turn check or to hiding the question.
        If (strSeries <> "Advantage Series") And (Not blnCasementVinyl) And (Not blnIsDirectSet) _
        Or (blnIsVistaLuxe) And (blnSwingingDoorTransom) And (blnIsDirectSet) And (Not ((blnFieldRemove) And (blnIsComponentSaddle))) Then

            If SashMaterial IsNot Nothing Then
                ' Every answer starts hidden, so each branch below works as a whitelist and only
                ' turns answers on.
                SashMaterial.HideAllAnswers()
            End If

            ' Only the first true flag in this chain applies, so a window flagged as both an
            ' exterior door and a sliding door gets only the exterior door rules.
            If blnExteriorDoor Then
#Region "Is Exterior Door"

                ' A fixed direct-set sidelite looks up under a separate series key, for example
                ' "Ultra Series" becomes "Ultra Series-DS".
                Dim strLookupSeries As String = strSeries
                If strSidelite = "Fixed - Direct Set" Then
                    strLookupSeries += "-DS"
                End If
                ' An answer is shown when table 111 returns "True" for series, model and answer,
                ' or "Phase2" while the phase-2 check is on; any other result leaves it hidden.
                For Each aAnswer As Answer In SashMaterial.Answers
                    Dim strLookup As String = PK_LookupAttribute(SourceWindow, "111", strLookupSeries, strUnitModel, aAnswer.BackendName)
                    If strLookup = "True" Or (blnPhase2 And strLookup = "Phase2") Then aAnswer.Visible = True
                Next
                ' The rules down to the venting sidelite check only hide answers, so their order
                ' among themselves does not change the result.
                If sQNumberPanels = 1 And strUnitType = "Screen Only" Then
                    SashMaterial.Answers.SetVisible(False, "Steel (Fire Rated)")
                End If

                ' A non-rectangular unit or one with three or more panels loses both Fiberglass
                ' and Steel (Fire Rated).
                If blnCasementRectangle = False _
                Or sQNumberPanels >= 3 Then
                    SashMaterial.Answers.SetVisible(False, "Fiberglass")
                    SashMaterial.Answers.SetVisible(False, "Steel (Fire Rated)")
                End If

                If strUnitType <> "Complete Unit" And strUnitType <> "Mull Kit" Then
                    SashMaterial.Answers.SetVisible(False, "Steel (Fire Rated)")
                End If

                ' Steel (Fire Rated) is also removed for SDLT hinging or two or more panels, which
                ' together with the rule above leaves it possible only for single-panel units.
                If strHingingType = "SDLT" Or sQNumberPanels >= 2 Then
                    SashMaterial.Answers.SetVisible(False, "Steel (Fire Rated)")
                End If

                If blnVentingSidelite Then
                    SashMaterial.Answers.SetVisible(False, "Fiberglass")
                End If

                If strUnitType = "Grille Only" Then
                    SashMaterial.Answers.SetVisible(False, "Fiberglass")
                End If

                ' A corner section discards all earlier results and allows only Fiberglass, plus
                ' Wood and Extruded for a complete unit or mull kit when the user is on the dev
                ' server.
                If CC_IsCornerSection(SourceWindow) And blnExteriorDoor Then
                    SashMaterial.HideAllAnswers()
                    SashMaterial.Answers.SetVisible(True, "Fiberglass")
                    If blnIsUserOnDevServer Then
                        If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Then
                            SashMaterial.Answers.SetVisible(True, "Wood")
                            SashMaterial.Answers.SetVisible(True, "Extruded")
                        End If
                    End If
                End If
                ' This runs after the corner section rule, so an Ultra FSC exterior door always
                ' ends with Extruded only, even when it is also a corner section.
                If strSeries = "Ultra Series" And blnFSCExteriorDoor Then
                    SashMaterial.HideAllAnswers()
                    SashMaterial.Answers.SetVisible(True, "Extruded")
                End If
                'Hide Steel Fire Rating when colonial mull is present
                Dim blnColonialMull As Boolean = False
                ' Any left or right mull whose type is not None sets the flag; windows with no
                ' mulls skip both loops and keep it False.
                If SourceWindow.LeftMulls.Count > 0 Then
                    For Each aMull As Mull In SourceWindow.LeftMulls
                        If aMull.MullType <> MullTypes.None Then blnColonialMull = True
                    Next
                End If
                If SourceWindow.RightMulls.Count > 0 Then
                    For Each aMull As Mull In SourceWindow.RightMulls
                        If aMull.MullType <> MullTypes.None Then blnColonialMull = True
                    Next
                End If
                If blnColonialMull Then
                    SashMaterial.Answers.SetVisible(False, "Steel (Fire Rated)")
                End If

                'Hide unsupported material for tzi 
                If blnIsCGImyQ Then
                    SashMaterial.HideAllAnswers()
                    SashMaterial.Answers.SetVisible(True, "Extruded")
                    SashMaterial.Answers.SetVisible(True, "Fiberglass")
                End If
                ' Logic does not reside on Ultra Series Door SDL/Prairie Grid 063014 TFS#53222
#End Region
            ElseIf blnSlidingDoor Then
#Region "Is Sliding Door"
                For Each aAnswer As Answer In SashMaterial.Answers
                    ' Table 112 is keyed by series and answer name, with "-" as the last key;
                    ' Phase2 results are accepted as in the exterior door lookup.
                    Dim strLookup As String = PK_LookupAttribute(SourceWindow, "112", strSeries, aAnswer.BackendName, "-")
                    If strLookup = "True" Or (blnPhase2 And strLookup = "Phase2") Then aAnswer.Visible = True
                Next
                If strSeries = "Ultra Series" And blnFSCSlidingDoor Then
                    SashMaterial.HideAllAnswers()
                    SashMaterial.Answers.SetVisible(True, "Extruded")
                End If

                ' A Pre-#306 Ultra sliding door shows Clad and hides Extruded, even when the table
                ' or the FSC rule just showed Extruded; the current answer rule near the end moves
                ' an Extruded answer to Clad for the same case.
                If strSeries = "Ultra Series" And strUnitVintage = "Pre-#306" Then
                    SashMaterial.Answers.SetVisible(True, "Clad")
                    SashMaterial.Answers.SetVisible(False, "Extruded")
                End If

                ' Logic does not reside on Ultra Series Door SDL/Prairie Grid 063014 TFS#53222
                '044120 CDEV-57625 
#End Region
            ElseIf blnFoldingDoorOrWindow Or blnMultislide Then
#Region "Is Folding Door/Window"
                'Logic moved from Unit_WhichPanelStyles

                For Each aAnswer As Answer In SashMaterial.Answers
                    ' Table 261 is keyed by series, model and answer, and unlike the door lookups
                    ' only "True" counts, with no Phase2 result.
                    Dim strLookup As String = PK_LookupAttribute(SourceWindow, "261", strSeries, strUnitModel, aAnswer.BackendName)
                    If strLookup = "True" Then aAnswer.Visible = True
                Next

#End Region
            ElseIf blnIsPivotDoor AndAlso (Not blnIsVistaLuxeAL) Then

                ' Extruded is always shown; Wood is hidden only when the window is both VistaLuxe
                ' and complementary products, because OrElse needs just one of the two checks to
                ' be False.
                SashMaterial.Answers.SetVisible(True, "Extruded")
                If blnIsVistaLuxe = False OrElse blnIsComplementaryProducts = False Then
                    SashMaterial.Answers.SetVisible(True, "Wood")
                End If

#Region "Is Inward Swinging"
            Else
                'Fiberglass Colonial/Exterior Grille Only
                If strGrilleType = "True Divided Lites" Then
                    ' A True Divided Lites grille allows only Wood, whatever the series.
                    SashMaterial.Answers.SetVisible(True, "Wood")
                Else
                    Select Case strSeries
                        Case "Heritage Series"
                            SashMaterial.Answers.SetVisible(True, "Wood")
                        Case "Classic Series"
                            ' Classic Series shows Extruded for the listed shapes and Clad for
                            ' every other shape, never both.
                            Select Case SourceWindow.ParentWindowset.Shape
                                ' These are the shapes Classic has that Ultra doesn't (or does) have.
                                Case WindowTypes.ASymmetric_LowerLeft, WindowTypes.ASymmetric_LowerLeft_Radius, WindowTypes.ASymmetric_LowerRight, WindowTypes.ASymmetric_LowerRight_Radius,
                                    WindowTypes.ASymmetric_UpperLeft_Radius, WindowTypes.ASymmetric_UpperRight_Radius, WindowTypes.ASymmetric_Tapered,
                                    WindowTypes.SemiCircle, WindowTypes.Round, WindowTypes.Octagon, WindowTypes.Elliptical, WindowTypes.Equal_Sides,
                                    WindowTypes.General, WindowTypes.Box, WindowTypes.BoxBay, WindowTypes.Bow,
                                    WindowTypes.ASymmetric_UpperRight_Chamfer, WindowTypes.ASymmetric_UpperLeft_Chamfer
                                    'The Classic Tapered has regular answers in addition to front/back.
                                    SashMaterial.Answers.SetVisible(True, "Extruded")
                                Case Else
                                    'Classic Case does not have an Extruded selection
                                    SashMaterial.Answers.SetVisible(True, "Clad")
                            End Select
                        Case "Ultra Series"
                            Select Case SourceWindow.ParentWindowset.Shape
                                Case WindowTypes.Rectangle
                                    ' Precedence makes this (double or single hung and not round)
                                    ' Or any of the other flags, so a double slider that is round
                                    ' still takes this branch. Models containing Traditional or
                                    ' Magnum get Clad, all others Extruded.
                                    If (blnIsDoubleHung Or blnIsSingleHung) And blnIsRound = False Or blnDoubleHungBay Or blnIsSingleHungBay Or blnDoubleSingleHungStudio Or blnDoubleSingleHungTransom Or blnDoubleSlider Or blnTripleSlider Or blnIsSashKit Then
                                        If strUnitModel.Contains("Traditional") Or strUnitModel.Contains("Magnum") Then
                                            SashMaterial.Answers.SetVisible(True, "Clad")
                                        Else
                                            SashMaterial.Answers.SetVisible(True, "Extruded")
                                        End If
                                    ElseIf (blnIsDoubleHung Or blnIsSingleHung) And blnIsRound And (strUnitRound = "No" Or strUnitModel.Contains("Traditional") Or strUnitModel.Contains("Magnum")) Then
                                        SashMaterial.HideAllAnswers()
                                        SashMaterial.Answers.SetVisible(True, "Wood")
                                    ElseIf (blnIsDoubleHung Or blnIsSingleHung) And blnIsRound And strUnitRound = "Yes" Then
                                        SashMaterial.HideAllAnswers()
                                        SashMaterial.Answers.SetVisible(True, "Extruded")
                                    ElseIf strUnitVintage = "#106" Or strUnitVintage = "#106 / Pre-#214 Euro Hinge Locations" Or strUnitVintage = "Lock Box" Then
                                        SashMaterial.Answers.SetVisible(True, "Extruded")
                                        SashMaterial.Answers.SetVisible(True, "Clad")
                                        SashMaterial.Locked = False
                                    ElseIf strUnitVintage.Contains("Pre-#106") Or strUnitVintage = "#603" Or strUnitVintage = "Pre-#603" Then
                                        SashMaterial.Answers.SetVisible(True, "Clad")
                                        SashMaterial.Answers.SetVisible(True, "Extruded")
                                        ' Extruded is added to the list passed to
                                        ' ValidateInternalAnswers at the end, and this is the only
                                        ' place in the method that adds to that list.
                                        aryValidSashMaterial.Add("Extruded")
                                    Else
                                        SashMaterial.Answers.SetVisible(True, "Extruded")
                                    End If
                                Case Else
                                    ' Precedence makes this (Traditional and not a double/single
                                    ' hung transom and not a swinging door transom) Or Magnum; a
                                    ' Magnum transom therefore still gets Wood.
                                    If strUnitModel.Contains("Traditional") And blnDoubleSingleHungTransom = False And blnSwingingDoorTransom = False Or strUnitModel.Contains("Magnum") Then
                                        SashMaterial.Answers.SetVisible(True, "Wood")
                                    Else
                                        'All Ultra Series Other Shape
                                        SashMaterial.Answers.SetVisible(True, "Extruded")
                                    End If
                            End Select
                        Case "VistaLuxe Collection"
                            ' A VistaLuxe direct-set, casement/awning direct-set or direct-set
                            ' swinging door transom gets no answer here and keeps all answers
                            ' hidden.
                            If (blnIsVistaLuxeDirectSet = False) And (blnIsVistaLuxeCasementAwningDirectSet = False) And Not (blnSwingingDoorTransom And blnIsDirectSet) Then
                                SashMaterial.Answers.SetVisible(True, "Extruded")
                            End If
                        Case "Vivante Windows and Doors"
                            If blnIsVivanteDirectSet = False Then
                                SashMaterial.Answers.SetVisible(True, "Wood")
                            End If
                    End Select
                End If
#End Region
            End If

        ElseIf blnIsUltraCasementT Then
            'Ultra Casement Tilt/Turn always select Extruded
            'TFS #59750 - 6/26/2014
            SashMaterial.Answers.SetVisible(True, "Extruded")
        Else
            ' Any other unit that fails the main condition hides the whole question instead of
            ' filtering its answers.
            If SashMaterial IsNot Nothing Then
                SashMaterial.Visible = False
            End If
        End If

        ' These overrides apply after whichever branch ran; none of them makes the question
        ' visible again, so a lineal bulk part stays hidden even when the saddle or commercial
        ' rules change its answers.
        If blnLinealBulkParts Then
            SashMaterial.Visible = False
        End If
        If blnIsComponentSaddle Then
            ' A saddle component part allows only Fiberglass, replacing any branch result.
            SashMaterial.HideAllAnswers()
            SashMaterial.Answers.SetVisible(True, "Fiberglass")
        End If
        If blnCommercialDoor Then
            SashMaterial.HideAllAnswers()
            ' The answer indexer is checked for Nothing before use; for a commercial door in any
            ' series other than Heritage or Ultra, no answer stays visible.
            If strSeries = "Heritage Series" AndAlso SashMaterial.Answers("Wood") IsNot Nothing Then
                SashMaterial.Answers("Wood").Visible = True
            End If
            If strSeries = "Ultra Series" AndAlso SashMaterial.Answers("Extruded") IsNot Nothing Then
                SashMaterial.Answers("Extruded").Visible = True
            End If


        End If


        ' Sash material rule to alter current answer
        ' Added QATranslate_IsTranslateAllowed
        If QATranslate_IsTranslateAllowed(SourceWindow, 32) Then
            ' For a Pre-#306 Ultra unit whose current answer is Extruded, the answer moves to Clad
            ' only if Clad exists and is visible, and AnsweredBy is reset to 0.
            If strSeries = "Ultra Series" And strUnitVintage = "Pre-#306" Then
                If SashMaterial.CurrentAnswer IsNot Nothing Then
                    If SashMaterial.CurrentAnswerBackendName = "Extruded" Then
                        If SashMaterial.Answers("Clad") IsNot Nothing Then
                            If SashMaterial.Answers("Clad").Visible Then
                                SashMaterial.CurrentAnswer = SashMaterial.Answers("Clad")
                                SashMaterial.AnsweredBy = 0
                            End If
                        End If
                    End If
                End If
            End If
        End If


        If Not IsNothing(SashMaterial) Then
            If blnIsCGImyQ Then
                ' The myQ Pet Portal panel construction answer drives the current sash material.
                Dim strSashMaterialAns As String =
            GetQuestionCurrentBackEndValue(SourceWindow, "myQ Pet Portal", "Please select a door panel construction")
                Dim blnIsCGImyQPanelOnly As Boolean = CC_IsCGImyQPanelOnly(SourceWindow)

                ' For example, an answer containing "Extruded" gives Extruded; an empty answer
                ' gives Extruded for an Ultra Series that is not panel-only, and Fiberglass
                ' otherwise. Containing "Fiberglass" also gives Fiberglass.
                If strSashMaterialAns.Contains("Extruded") Or ((strSashMaterialAns = "") And (strSeries = "Ultra Series") And (blnIsCGImyQPanelOnly = False)) Then
                    SashMaterial.SetCurrentAnswer("Extruded")
                ElseIf strSashMaterialAns.Contains("Fiberglass") Or (strSashMaterialAns = "") Then
                    SashMaterial.SetCurrentAnswer("Fiberglass")
                End If
                ' AnsweredBy is reset even when the myQ answer matched neither rule and the
                ' current answer was left unchanged.
                SashMaterial.AnsweredBy = 0
            End If
        End If
        ' The valid list is empty unless the Ultra vintage branch added Extruded; validation runs
        ' on the fully filtered question, after the current answer changes above.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, SashMaterial, aryValidSashMaterial)
        ValidateCurrentQuestion(SashMaterial, SourceWindow)

    End Sub

    ''' <summary>
    ''' Panel styles are filtered only when the current sash material is Fiberglass or contains
    ''' Steel; for any other material visibility is left as it was and only the two validations run.
    ''' </summary>
    Private Sub FilterWhichPanelStyles(ByVal SourceWindow As AWindow, ByRef WhichPanelStyles As Question)
        If WhichPanelStyles Is Nothing Then Exit Sub
        Dim blnIsInternal As Boolean
        Dim strSashMaterial As String
        Dim aryValidSashMaterial As New List(Of String)
        Dim blnIsComponentSaddle As Boolean
        Dim blnIsCGImyQ As Boolean

        strSashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")

        blnIsInternal = CC_IsInternal(SourceWindow)
        blnIsComponentSaddle = CC_IsComponentPartsSaddle(SourceWindow)
        blnIsCGImyQ = CC_IsCGImyQ(SourceWindow)

        ' Contains("Steel") matches "Steel (Fire Rated)" as well as any other answer containing
        ' that word.
        If strSashMaterial = "Fiberglass" Or strSashMaterial.Contains("Steel") Then

            WhichPanelStyles.Visible = True
            If Not blnIsCGImyQ Then
                ' Pre-714FG goes into the valid list even when a Steel material or a saddle part
                ' hides it just below; Pet Portal is always hidden for non-myQ units.
                aryValidSashMaterial.Add("Pre-714FG")
                If strSashMaterial.Contains("Steel") Then
                    WhichPanelStyles.Answers.SetVisible(False, "Pre-714FG")
                End If
                If blnIsComponentSaddle Then
                    WhichPanelStyles.Answers.SetVisible(False, "Pre-714FG")
                End If
                WhichPanelStyles.Answers.SetVisible(False, "Pet Portal")
            Else
                ' myQ units get Pet Portal as their only visible panel style.
                WhichPanelStyles.HideAllAnswers()
                WhichPanelStyles.Answers.SetVisible(True, "Pet Portal")
            End If
        End If
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, WhichPanelStyles, aryValidSashMaterial)
        ' Unlike the sash material call, Nothing is passed as the window here.
        ValidateCurrentQuestion(WhichPanelStyles, Nothing)
    End Sub

#End Region

End Class
