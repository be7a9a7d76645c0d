' Decides which answers of a window's "Unit Type" question are offered, and in a few cases which
' one is selected, from that window's product and configuration flags. It reads every flag, the
' hinging and product back-end values and the panel count once up front. It then runs a fixed
' sequence of rules that hide or show single answers, often by calling HideAllAnswers and
' whitelisting a few names. Every rule writes to the same question, so later rules override
' earlier ones and the order of the blocks decides the final list. Answer names to hide are also
' gathered and handed to the shared validation routine, then the class's own
' ValidateCurrentQuestion runs, and the resulting back-end value decides whether the parent window
' set is stackable.
Imports WeltaRia
Imports TormeVex


Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary
#Region "Private Helper Functions"
    ''' <summary>
    ''' Description : Validates internal component Answers
    ''' </summary>
    ''' <param name="SourceWindow">Window being operated on (ByVal)</param>
    ''' <remarks></remarks>
    Private Sub FilterUnitType(ByVal SourceWindow As AWindow)
        ' Names gathered here are not hidden directly but passed to ValidateInternalAnswers at the
        ' end; slAnswersToValidate is never filled in this method, so it goes through empty.
        Dim slAnswersToHide As New List(Of String)
        Dim slAnswersToValidate As New List(Of String)
        ' The question can be absent, so most rules below check q before touching its answers, and
        ' each answer lookup is checked too, since a given product may not carry that answer.
        Dim q As Question = SourceWindow.QuestionGroups("Unit").Questions("Unit Type")

        'variables for read only and demo mode answer exclusions
        Dim IsUserOnDevOrTestServer As Boolean = (CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow) Or CSSharedFunctions.CC_IsUserOnTestServer(SourceWindow))

        'other general variables used
        Dim IsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        ' All flags are stored in locals before any answer is changed, so every rule below tests
        ' the window as it was when the method started, not as earlier rules left it.
        Dim IsDoubleSlider As Boolean = CSSharedFunctions.CC_IsDoubleSlider(SourceWindow)
        Dim IsTripleSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(SourceWindow)
        Dim IsSingleSliding As Boolean = CSSharedFunctions.CC_IsSingleSliding(SourceWindow)
        Dim IsDoubleSliding As Boolean = CSSharedFunctions.CC_IsDoubleSliding(SourceWindow)
        Dim IsTripleSliding As Boolean = CSSharedFunctions.CC_IsTripleSliding(SourceWindow)
        Dim IsQuadSliding As Boolean = CSSharedFunctions.CC_IsQuadSliding(SourceWindow)
        Dim IsSashKit As Boolean = CSSharedFunctions.CC_IsSashKit(SourceWindow)
        Dim IsRectangle As Boolean = CSSharedFunctions.CC_IsRectangle(SourceWindow)
        Dim IsFoldingDoorOrWindow As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim IsMultiSlide As Boolean = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
        Dim IsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
        Dim IsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        Dim IsCommercialDoor As Boolean = CSSharedFunctions.CC_IsCommercialDoor(SourceWindow)
        Dim IsPivotDoor As Boolean = CSSharedFunctions.CC_IsPivotDoor(SourceWindow)
        Dim IsLinealBulkParts As Boolean = CSSharedFunctions.CC_IsLinealBulkParts(SourceWindow)
        Dim Is4500 As Boolean = CSSharedFunctions.CC_Is4500(SourceWindow)
        Dim IsVistaLuxe As Boolean = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)
        Dim IsVistaLuxeAL As Boolean = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        Dim IsVistaLuxeDirectSet As Boolean = CSSharedFunctions.CC_IsVistaLuxeDirectSet(SourceWindow)
        Dim IsVivanteDirectSet As Boolean = CSSharedFunctions.CC_IsVivanteDirectSet(SourceWindow)
        Dim IsCornerSection As Boolean = CSSharedFunctions.CC_IsCornerSection(SourceWindow)
        Dim IsInteriorCasedOpening As Boolean = CSSharedFunctions.CC_IsInteriorCasedOpening(SourceWindow)
        Dim IsCasement As Boolean = CSSharedFunctions.CC_IsCasement(SourceWindow)
        Dim IsUltra As Boolean = CSSharedFunctions.CC_IsUltra(SourceWindow)
        Dim IsHeritage As Boolean = CSSharedFunctions.CC_IsHeritage(SourceWindow)
        Dim IsClassic As Boolean = CSSharedFunctions.CC_IsClassic(SourceWindow)
        Dim IsForgent As Boolean = CSSharedFunctions.CC_IsForgent(SourceWindow)
        Dim IsVivante As Boolean = CSSharedFunctions.CC_IsVivante(SourceWindow)
        Dim IsAwning As Boolean = CSSharedFunctions.CC_IsAwning(SourceWindow)
        Dim IsCasementAwningPicture As Boolean = CSSharedFunctions.CC_IsCasementAwningPicture(SourceWindow)
        Dim IsCasementAwningTransom As Boolean = CSSharedFunctions.CC_IsCasementAwningTransom(SourceWindow)
        Dim IsFrenchCasement As Boolean = CSSharedFunctions.CC_IsFrenchCasement(SourceWindow)
        Dim IsTeutonicEntranceDoor As Boolean = CSSharedFunctions.CC_IsTeutonicEntranceDoor(SourceWindow)

        'fetch this now because it is currently behind the Unit Type stuff!
        'Hinging
        Dim strWindowHingeOption As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")

        'casing 
        Dim IsFrenchHinged As Boolean = CSSharedFunctions.CC_IsFrenchHinged(SourceWindow)
        ' IsTwoWide feeds only the two-wide exterior door case in the astragal rule below.
        Dim IsTwoWide As Boolean = CSSharedFunctions.CC_IsTwoWide(SourceWindow)
        Dim IsThreeWide As Boolean = CSSharedFunctions.CC_IsThreeWide(SourceWindow)
        Dim IsFourWide As Boolean = CSSharedFunctions.CC_IsFourWide(SourceWindow)

        'Specific boolean checks for doors
        Dim IsDoor As Boolean = CSSharedFunctions.CC_IsDoor(SourceWindow)
        ' These FSC door flags choose between the two branches further down that hide Sash Only
        ' and Grille Only.
        Dim IsFSCSwingingDoorTransom As Boolean = CSSharedFunctions.CC_IsFSCSwingingDoorTransom(SourceWindow)
        Dim IsFSCSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoorTransom(SourceWindow)
        Dim IsFSCExteriorDoor As Boolean = CSSharedFunctions.CC_IsFSCExteriorDoor(SourceWindow)
        Dim IsFSCSlidingDoor As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoor(SourceWindow)


        Dim IsOtherShape As Boolean = CSSharedFunctions.CC_IsOtherShape(SourceWindow)
        Dim IsDoubleSingleHungStudio As Boolean = CSSharedFunctions.CC_IsDoubleSingleHungStudio(SourceWindow)
        Dim IsDoubleSingleHungTransom As Boolean = CSSharedFunctions.CC_IsDoubleSingleHungTransom(SourceWindow)
        Dim IsPocketWindow As Boolean = CSSharedFunctions.CC_IsPocketWindow(SourceWindow)
        Dim IsTiltTurn As Boolean = CSSharedFunctions.CC_IsTiltTurn(SourceWindow)
        Dim IsTiltTurnTransom As Boolean = CSSharedFunctions.CC_IsTiltTurnTransom(SourceWindow)
        Dim IsTiltTurnPicture As Boolean = CSSharedFunctions.CC_IsTiltTurnPicture(SourceWindow)
        Dim IsSwingDoorTransom As Boolean = CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow)
        Dim IsSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsSlidingDoorTransom(SourceWindow)

        'get Product info now (before windows are loaded?)
        Dim strWindowProduct As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Product Selection", "Product")

        'get the number of panels wide info (so we don't have to do it several times)
        Dim numOfPanels As Single = 0
        ' numOfPanels stays 0 when there is no parent window set or it has no "Number of Panels
        ' Wide" layout question, so the four-panel and one-panel tests below are then false.
        If (SourceWindow.ParentWindowset IsNot Nothing) AndAlso (SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing) Then
            numOfPanels = SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
        End If

        '***************************************************************************************************
        ' Window Builder does not allow Casing or Receiving Curbing for certain Multiunit Product groups.
        ' Window Builder or Builder UE does not allow Casing or Receiving Curbing for FSC Exterior Door
        ' Window Builder also does not allows Casing for certain Door product groups
        '****************************************************************************************************
        If IsMultiSlide Or IsFoldingDoorOrWindow Or IsExteriorDoor And IsTwoWide Or IsCommercialDoor AndAlso q IsNot Nothing Then
            ' Because And binds tighter than Or in VB, the test reads as multi-slide, folding, a
            ' two-wide exterior door, or a commercial door; any of these hides Astragal Only.
            If q.Answers("Astragal Only") IsNot Nothing Then
                q.Answers("Astragal Only").Visible = False
            End If
        End If
        'Per CRD changed to allow certain Sliding product to be built as Astragal Only component 
        'when the window unit have four mull sections
        If Not IsVinyl AndAlso IsSlidingDoor AndAlso (numOfPanels = 4) AndAlso q IsNot Nothing Then
            ' Runs after the hide above, so a non-vinyl sliding door with exactly 4 panels gets
            ' Astragal Only back even if it is also multi-slide; with 3 panels it stays as the
            ' earlier rule left it.
            If q.Answers("Astragal Only") IsNot Nothing Then
                q.Answers("Astragal Only").Visible = True
            End If
        End If
        If (IsFoldingDoorOrWindow Or IsCommercialDoor Or IsVistaLuxe Or IsVivante Or IsSlidingDoor Or IsMultiSlide) AndAlso q IsNot Nothing Then
            If q.Answers("Stationary Astragal Only") IsNot Nothing Then
                q.Answers("Stationary Astragal Only").Visible = False
            End If
        End If
        ' Added unconditionally, so Stationary Astragal Only reaches the validation step as an
        ' answer to hide for every window, whatever the visibility rule just above did.
        slAnswersToHide.Add("Stationary Astragal Only")

        'for Vivante
        If IsVivante AndAlso q IsNot Nothing Then
            ' HideAllAnswers followed by named shows acts as a whitelist: for Vivante only these
            ' four answers remain until a later rule changes them.
            q.HideAllAnswers()
            If q.Answers("Complete Unit") IsNot Nothing Then q.Answers("Complete Unit").Visible = True
            If q.Answers("Frame Only") IsNot Nothing Then q.Answers("Frame Only").Visible = True
            If q.Answers("Sash Only") IsNot Nothing Then q.Answers("Sash Only").Visible = True
            If q.Answers("Glass Only") IsNot Nothing Then q.Answers("Glass Only").Visible = True
        End If

        'keep sash from showing up for OX and XO
        If IsVivanteDirectSet AndAlso q IsNot Nothing Then
            ' Placed after the Vivante whitelist so that it removes Sash Only from that list when
            ' the unit is also direct-set.
            If q.Answers("Sash Only") IsNot Nothing Then q.Answers("Sash Only").Visible = False
        End If

        ' Applies only when translation is allowed for the pull area, the unit is a VistaLuxe
        ' casement or awning, and the hinging back-end value is "S"; each link of the chain is
        ' checked for Nothing before the back-end name is read.
        If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, QATranslate_Areas.AreaPull) AndAlso IsVistaLuxe AndAlso (IsCasement Or IsAwning) AndAlso Not SourceWindow.QuestionGroups.Item("Unit").Questions.Item("Hinging") Is Nothing AndAlso Not SourceWindow.QuestionGroups.Item("Unit").Questions.Item("Hinging").CurrentAnswer Is Nothing AndAlso SourceWindow.QuestionGroups.Item("Unit").Questions.Item("Hinging").CurrentAnswerBackendName = "S" Then
            If Not q Is Nothing AndAlso Not q.CurrentAnswer Is Nothing Then
                If q.CurrentAnswerBackendName = "Sash Only" Then
                    If Not q.Answers.Item("Complete Unit") Is Nothing Then
                        ' Changes the selection, not just visibility: a saved Sash Only answer is
                        ' moved to Complete Unit.
                        q.CurrentAnswer = q.Answers.Item("Complete Unit")
                    End If
                End If
            End If
        End If
        'for MOR sliders that are 4/32 or doors 40mm
        If IsFSCSwingingDoorTransom Or IsFSCSlidingDoorTransom Or (Is4500 AndAlso IsSlidingDoor AndAlso numOfPanels = 1) Then

            ' The one-panel test uses numOfPanels, so a 4500 sliding door with no panel count (0)
            ' does not take this branch.
            If q IsNot Nothing Then
                If q.Answers("Sash Only") IsNot Nothing Then q.Answers("Sash Only").Visible = False
                If q.Answers("Grille Only") IsNot Nothing Then q.Answers("Grille Only").Visible = False
            End If
        ElseIf IsFSCExteriorDoor Or IsFSCSlidingDoor Then
            If q IsNot Nothing Then
                ' Because of the ElseIf, FSC exterior and sliding doors lose only Grille Only,
                ' unless they also matched the transom or 4500 case above, which hides Sash Only
                ' as well.
                If q.Answers("Grille Only") IsNot Nothing Then q.Answers("Grille Only").Visible = False
            End If
        End If

        'hide the Parts option (Frame + Sash)
        If IsVistaLuxeDirectSet Or IsForgent Or IsVistaLuxe Then slAnswersToHide.Add("Parts")

        'Recate case
        If IsTripleSliding Or IsTripleSlider Then
            ' A triple sliding unit whose saved answer is Jambliner Only is moved to Head / Sill
            ' Track Only, but only when that answer exists on the question.
            If q IsNot Nothing AndAlso q.CurrentAnswer IsNot Nothing Then
                If q.CurrentAnswerBackendName = "Jambliner Only" AndAlso q.Answers("Head / Sill Track Only") IsNot Nothing Then
                    q.CurrentAnswer = q.Answers("Head / Sill Track Only")
                End If
            End If
        End If
        'Business case example:Sawtooth 3200 Window version:
        '-If we select Jamb Liner Only then we are going to hide all sub-questions and the Jamb liner will be removed from pricing.
        If IsDoubleSlider Or IsTripleSlider Then
            If q IsNot Nothing Then
                ' Double and triple sliders lose Jambliner Only; no whitelist further down names
                ' it, so none of them shows it again.
                If q.Answers("Jambliner Only") IsNot Nothing Then q.Answers("Jambliner Only").Visible = False
            End If
        End If

        'various sliding windows
        If IsSingleSliding Or IsDoubleSliding Or IsTripleSliding Or IsQuadSliding Then
            If q IsNot Nothing Then
                ' Resets every earlier visibility change for sliding units, including the
                ' astragal, Vivante and Grille Only rules above, and leaves these nine answers
                ' visible.
                q.HideAllAnswers()
                If q.Answers("Complete Unit") IsNot Nothing Then q.Answers("Complete Unit").Visible = True
                If q.Answers("Frame Only") IsNot Nothing Then q.Answers("Frame Only").Visible = True
                If q.Answers("Sash Only") IsNot Nothing Then q.Answers("Sash Only").Visible = True
                If q.Answers("Screen Only") IsNot Nothing Then q.Answers("Screen Only").Visible = True
                If q.Answers("Glass Only") IsNot Nothing Then q.Answers("Glass Only").Visible = True
                If q.Answers("Grille Only") IsNot Nothing Then q.Answers("Grille Only").Visible = True
                If q.Answers("Component Part Kit") IsNot Nothing Then q.Answers("Component Part Kit").Visible = True
                If q.Answers("Mull Kit") IsNot Nothing Then q.Answers("Mull Kit").Visible = True
                If q.Answers("Parts") IsNot Nothing Then q.Answers("Parts").Visible = True
            End If
        End If

        'for Sash kit screens
        If IsTeutonicEntranceDoor OrElse IsCommercialDoor OrElse ((Not IsRectangle) AndAlso IsExteriorDoor) Then
            ' Hides Screen Only for Teutonic entrance doors, commercial doors and non-rectangular
            ' exterior doors.
            If q IsNot Nothing AndAlso q.Answers("Screen Only") IsNot Nothing Then q.Answers("Screen Only").Visible = False
        End If

        'for FSC Screen door sash kit screens
        If (Not IsRectangle) AndAlso IsExteriorDoor AndAlso (strWindowProduct = "SDLT") Then
            ' Runs after the hide above, so a non-rectangular exterior door whose product back-end
            ' value is "SDLT" gets Screen Only back.
            If q IsNot Nothing AndAlso q.Answers("Screen Only") IsNot Nothing Then q.Answers("Screen Only").Visible = True
        End If
        ' VistaLuxe AL units lose Frame Only here; a later whitelist that names Frame Only can
        ' still show it again.
        If IsVistaLuxeAL AndAlso q IsNot Nothing AndAlso q.Answers("Frame Only") IsNot Nothing Then q.Answers("Frame Only").Visible = False
        'For 4400 Casement windows, frame and sash
        If Not IsRectangle AndAlso q IsNot Nothing Then
            ' Any non-rectangular unit loses Combination Only.
            If q.Answers("Combination Only") IsNot Nothing Then q.Answers("Combination Only").Visible = False
        End If
        'test visibility against this feature type only
        If IsInteriorCasedOpening OrElse IsCornerSection Then
            If q IsNot Nothing Then
                ' Interior cased openings and corner sections keep only Complete Unit at this
                ' point; later rules for corner exterior doors, mull kits, parts and kits can
                ' still add answers back.
                q.HideAllAnswers()
                If q.Answers("Complete Unit") IsNot Nothing Then q.Answers("Complete Unit").Visible = True
            End If
        End If

        'keep glass from showing up on Hurricane Zone/Impact products 
        If IsVinyl = False Then
            ' The hinging value is matched with String.Contains, which is case-sensitive, so a
            ' value holding "Impact" or "Hurricane Zone" anywhere hides Glass Only for non-vinyl
            ' units.
            If (strWindowHingeOption.Contains("Impact") Or strWindowHingeOption.Contains("Hurricane Zone")) Then
                If q.Answers("Glass Only") IsNot Nothing Then q.Answers("Glass Only").Visible = False
            End If
        End If
        ' The empty Then branch means Ultra, Heritage or Classic units of the casement, awning,
        ' casement-awning picture or transom, or French casement kind keep Spring Screen
        ' Conversion Kit as is; every other unit has it hidden.
        If ((IsUltra Or IsHeritage Or IsClassic)) AndAlso ((IsCasement) OrElse (IsAwning) OrElse (IsCasementAwningPicture) OrElse (IsCasementAwningTransom) OrElse (IsFrenchCasement)) Then
        Else
            'to fix spring screen answer showing for S80/C80 inwards units
            If q IsNot Nothing Then
                If (q.Answers("Spring Screen Conversion Kit") IsNot Nothing) Then
                    q.Answers("Spring Screen Conversion Kit").Visible = False
                End If
            End If
        End If
        'for Evo Products inwards units
        If (IsVistaLuxe) AndAlso ((IsCasement) OrElse (IsAwning)) Then
        Else
            'to fix Evo operator Kit answer showing for Evo products inwards units
            If q IsNot Nothing Then
                ' Same shape as the rule above: only VistaLuxe casement or awning units are left
                ' alone, and all others lose Evo Operator Conversion Kit.
                If (q.Answers("Evo Operator Conversion Kit") IsNot Nothing) Then
                    q.Answers("Evo Operator Conversion Kit").Visible = False
                End If
            End If
        End If

        'just in case the user selects it
        If q IsNot Nothing AndAlso (Not (q.CurrentAnswer Is Nothing)) AndAlso (q.CurrentAnswerBackendName = "Component Parts") Then
            ' A saved back-end value of Component Parts is replaced by the Component Part Kit
            ' answer when that answer exists.
            If q.Answers("Component Part Kit") IsNot Nothing Then q.CurrentAnswer = q.Answers("Component Part Kit")
        End If
        'This condition is added because backend Unit type does not hinding value for Component Part Kits also
        'User selected Component Part Kits item will not be deselected when any questions under Unit tab is updated
        If q IsNot Nothing AndAlso (Not (q.CurrentAnswer Is Nothing)) AndAlso (q.CurrentAnswerBackendName = "Component Part Kits") Then
            ' Same remap for the plural back-end value Component Part Kits.
            If q.Answers("Component Part Kit") IsNot Nothing Then q.CurrentAnswer = q.Answers("Component Part Kit")
        End If

        'leave mull kit off of multiunits
        If Not IsSashKit And Not SourceWindow.ParentCommon Is Nothing Then
            '1. how many MGs there and how many windows?
            '2. find the windowset for the unit and get the count of WINIDs
            '3. if the iCount of windows is <> # of windows in the MG
            '       OR if there are more than one MG, then hide the MK!
            Dim intMGs As Integer = 0
            ' intMGs counts the mull window groups in the parent window group and intWindows the
            ' windows across all of them; both stay 0 when the group list is Nothing.
            Dim intWindows As Integer = 0
            Dim smg As MullHelpers.SubMullGroup = Nothing
            Dim mwg As MullWindowGroups

            If Not SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups Is Nothing Then
                For Each mwg In SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups
                    intMGs += 1
                    For Each w As Window In mwg.Windows
                        intWindows += 1
                    Next
                Next
            End If

            ' Both branches below need a sub-mull group for this window; when none is found, the
            ' counts above are not used.
            smg = MullHelpers.GetSMGFromWindow(SourceWindow)
            If Not smg Is Nothing Then
                ' Example: two mull groups holding 3 windows while the sub-mull group has 2 WIDs
                ' gives False here and leads to the first branch.
                Dim bAllSMGWIDsAreOnUnit As Boolean = (intWindows = smg.WIDs.Count)

                ' More than one mull group whose windows are not all in this sub-mull group leaves
                ' Complete Unit, Frame Only and Mull Kit. Otherwise any case with more than one
                ' window also gets Component Part Kit and Parts: one mull group of 2 windows takes
                ' that second branch, and a single window leaves the answers unchanged.
                If intMGs > 1 And bAllSMGWIDsAreOnUnit = False Then
                    If Not q Is Nothing Then
                        'for Specific Kits that don't require casement
                        q.HideAllAnswers()
                        If q.Answers("Complete Unit") IsNot Nothing Then q.Answers("Complete Unit").Visible = True
                        If q.Answers("Frame Only") IsNot Nothing Then q.Answers("Frame Only").Visible = True
                        If Not q.Answers("Mull Kit") Is Nothing Then q.Answers("Mull Kit").Visible = True
                    End If
                ElseIf intWindows > 1 Then
                    If Not q Is Nothing Then
                        'for Specific Kits that don't require casement
                        q.HideAllAnswers()
                        If q.Answers("Complete Unit") IsNot Nothing Then q.Answers("Complete Unit").Visible = True
                        If q.Answers("Frame Only") IsNot Nothing Then q.Answers("Frame Only").Visible = True
                        If Not q.Answers("Mull Kit") Is Nothing Then q.Answers("Mull Kit").Visible = True
                        If q.Answers("Component Part Kit") IsNot Nothing Then q.Answers("Component Part Kit").Visible = True
                        If q.Answers("Parts") IsNot Nothing Then q.Answers("Parts").Visible = True
                    End If
                End If
            End If
        End If

        If IsSlidingDoorTransom OrElse IsTiltTurnPicture OrElse IsPocketWindow Then
            If q IsNot Nothing AndAlso Not q Is Nothing Then
                ' Sliding door transoms, tilt-turn pictures and pocket windows lose Component Part
                ' Kit.
                If q.Answers("Component Part Kit") IsNot Nothing Then q.Answers("Component Part Kit").Visible = False
            End If
        ElseIf (Not IsVinyl AndAlso Not IsSlidingDoorTransom AndAlso Not IsTiltTurnPicture AndAlso Not IsPocketWindow) Or (IsSlidingDoorTransom Or IsTiltTurnPicture Or IsPocketWindow Or IsVivanteDirectSet) Then
            If Not q Is Nothing Then
                If q.Answers("Component Part Kit") IsNot Nothing Then q.Answers("Component Part Kit").Visible = True
                If q.Answers("Parts") IsNot Nothing Then q.Answers("Parts").Visible = True
            End If
        End If

        If IsLinealBulkParts Then
            If Not q Is Nothing Then
                ' Lineal bulk parts end with no visible answers here unless a later rule, such as
                ' the corner exterior door, other shape or pivot door whitelist, shows some again.
                q.HideAllAnswers()
            End If
        End If

        ' Runs after the block above that can show Parts, so every listed unit kind ends without
        ' Parts unless a later whitelist names it.
        If IsAwning Or IsCasement Or IsSingleSliding Or IsDoubleSliding Or IsDoubleSlider Or IsTripleSliding Or IsTripleSlider Or IsQuadSliding Or IsDoubleSingleHungStudio Or IsDoubleSingleHungTransom Or IsPocketWindow Or IsTiltTurn Or IsTiltTurnPicture Or IsTiltTurnTransom Or IsSwingDoorTransom Or IsSlidingDoorTransom Or IsVivanteDirectSet Then
            If Not q Is Nothing AndAlso Not q.Answers("Parts") Is Nothing Then q.Answers("Parts").Visible = False
        End If

        If IsCornerSection And IsExteriorDoor Then
            If q IsNot Nothing Then
                ' Corner-section exterior doors keep Complete Unit and Sash Only; this overrides
                ' the corner-section whitelist above, which allowed only Complete Unit.
                q.HideAllAnswers()
                If q.Answers("Complete Unit") IsNot Nothing Then q.Answers("Complete Unit").Visible = True
                If q.Answers("Sash Only") IsNot Nothing Then q.Answers("Sash Only").Visible = True
            End If
        End If
        If IsOtherShape Then
            If q IsNot Nothing Then
                ' Other-shape units get their own five-answer whitelist, again replacing
                ' everything set above.
                q.HideAllAnswers()
                If q.Answers("Complete Unit") IsNot Nothing Then q.Answers("Complete Unit").Visible = True
                If q.Answers("Sash Only") IsNot Nothing Then q.Answers("Sash Only").Visible = True
                If q.Answers("Frame Only") IsNot Nothing Then q.Answers("Frame Only").Visible = True
                If q.Answers("Glass Only") IsNot Nothing Then q.Answers("Glass Only").Visible = True
                If q.Answers("Other") IsNot Nothing Then q.Answers("Other").Visible = True
            End If
        End If

        If IsVinyl Then
            ' Vinyl units lose Mull Kit, including when the mull rule above showed it.
            If Not q Is Nothing Then q.Answers.SetVisible(False, "Mull Kit")
        End If
        If IsVistaLuxeDirectSet Then
            Dim ans As Answer
            ' Reads visibility after all rules above, so every answer still visible except
            ' Complete Unit is queued by display name to be hidden at validation.
            For Each ans In q.Answers
                If ans.Visible = True AndAlso ans.DisplayName <> "Complete Unit" Then
                    slAnswersToHide.Add(ans.DisplayName)
                End If
            Next
        End If

        If IsPivotDoor AndAlso Not IsVistaLuxeDirectSet AndAlso Not q Is Nothing Then
            ' Pivot doors get a seven-answer whitelist, except direct-set VistaLuxe units, whose
            ' answers were already queued above.
            q.HideAllAnswers()
            If q.Answers("Complete Unit") IsNot Nothing Then q.Answers("Complete Unit").Visible = True
            If q.Answers("Frame Only") IsNot Nothing Then q.Answers("Frame Only").Visible = True
            If q.Answers("Sash Only") IsNot Nothing Then q.Answers("Sash Only").Visible = True
            If q.Answers("Glass Only") IsNot Nothing Then q.Answers("Glass Only").Visible = True
            If q.Answers("Grille Only") IsNot Nothing Then q.Answers("Grille Only").Visible = True
            If q.Answers("Component Part Kit") IsNot Nothing Then q.Answers("Component Part Kit").Visible = True
            If q.Answers("Parts") IsNot Nothing Then q.Answers("Parts").Visible = True
        End If
        'Per CRD Number 12855 during dimension change need to make 'Complete unit' selection for ImyQ Series windows which don't have attribute 'Panel Only' selected
        'Update ImyQ pricing on dimension change.
        If Not q Is Nothing AndAlso CSSharedFunctions.CC_IsCGImyQ(SourceWindow) Then
            ' For ImyQ units the selection is forced on every call: Complete Unit unless the
            ' panel-only check is true, in which case Sash Only.
            Dim ispanelonly As Boolean = CSSharedFunctions.CC_IsCGImyQPanelOnly(SourceWindow)
            If ispanelonly = False Then
                q.SetCurrentAnswer("Complete Unit")

            Else
                q.SetCurrentAnswer("Sash Only")
            End If

            ' Marks the forced choice as made by the system rather than by the user.
            q.AnsweredBy = AnsweredBy.System
        End If

        ' The hide list goes to shared validation first, then the class's own check of the current
        ' answer; both run before the back-end value is read below.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, q, slAnswersToHide, slAnswersToValidate)
        ValidateCurrentQuestion(q)
        ' Read after validation, so it reflects any answer that was changed above.
        Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        ' Only these six back-end values make the parent window set stackable; any other value,
        ' including none, sets it to False. For example, Frame Only gives True and Sash Only gives
        ' False.
        If (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Frame Only" Or strUnitType = "Parts Only" Or strUnitType = "Component Part Kit" Or strUnitType = "Parts") Then
            SourceWindow.ParentWindowset.Stackable = True
        Else
            SourceWindow.ParentWindowset.Stackable = False
        End If
    End Sub
#End Region

End Class
