' Narrows the visible answers of a window's Hinging and Sidelite Operation questions, using the
' product family tests in CSSharedFunctions and the current back-end answers of other questions.
' FilterHinging first reduces the product to a production key. It then shows only the answers that
' attribute table "122" marks True for that key. After that it applies a fixed sequence of
' overrides in which later rules can undo earlier ones, and it ends by passing the question to
' ValidateInternalAnswers and ValidateCurrentQuestion. FilterSideliteOperation reads the Hinging
' question's current back-end value and reshapes the sidelite answers only when that value is
' "SDLT", so its result follows whatever answer Hinging holds when it runs. Both methods change
' the question objects in place and do nothing when given Nothing.
Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary
#Region "Unit Functions"    

    ''' <summary>
    ''' The production key is built in prod from the product family and sQNumberPanels, and it
    ''' drives the per-answer lookup; every rule after the lookup edits the same Answers collection
    ''' in turn. Products that take no hinging hide the whole question and return before the
    ''' validation calls at the bottom.
    ''' </summary>
    Private Sub FilterHinging(ByVal SourceWindow As AWindow, ByVal strSeries As String, ByVal sQNumberPanels As Integer, ByRef Hinging As Question)
        ' Every later step dereferences Hinging, so a missing question stops here before any
        ' back-end value is read.
        If Hinging Is Nothing Then Exit Sub
        'HIDE HINGING FOR SERIES THAT DO NOT NEED IT

        Dim prod As String = ""

        ' Texts gathered here are handed to ValidateInternalAnswers at the end; only the 4500
        ' tilt-turn branch and the multislide Complete Unit / Mull Kit rule add to it.
        Dim hideanswertext As New List(Of String)()


        ' Each answer of another question is read once up front; the rules below compare these
        ' values against literal texts, so a value spelled differently from those literals matches
        ' no branch.
        Dim configfilterModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")

        Dim configfilterPerf = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance")

        Dim configfilterOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation")

        Dim configfilterPocket = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Pocket")
        Dim configfilterthickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness")

        Dim configFilterOpType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")

        Dim configFilterSubType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type")

        'STEP 1: HIDE THE CORRECT HINGING
        'this step has 2 parts
        'part 1: filters based on the number of panels
        'part 2: filters based on attributes
        Dim Is4500 As Boolean = CSSharedFunctions.CC_Is4500(SourceWindow)
        Dim IsForgent As Boolean = CSSharedFunctions.CC_IsForgent(SourceWindow)
        Dim isVivante As Boolean = CSSharedFunctions.CC_IsVivante(SourceWindow)
        Dim IsHeritage As Boolean = CSSharedFunctions.CC_IsHeritage(SourceWindow)
        Dim IsUltra As Boolean = CSSharedFunctions.CC_IsUltra(SourceWindow)
        Dim IsClassic As Boolean = CSSharedFunctions.CC_IsClassic(SourceWindow)
        Dim IsInternal As Boolean = CSSharedFunctions.CC_IsInternal(SourceWindow)
        Dim IsVL As Boolean = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)
        Dim IsVLAL As Boolean = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        Dim IsVLCADirect As Boolean = CSSharedFunctions.CC_IsVistaLuxeCasementAwningDirectSet(SourceWindow)
        Dim IsPivotDoor As Boolean = CSSharedFunctions.CC_IsPivotDoor(SourceWindow)
        Dim IsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        Dim IsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
        Dim IsLiftandSlide As Boolean = CSSharedFunctions.CC_IsLiftandSlide(SourceWindow)
        Dim IsMultiSlide As Boolean = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
        Dim IsCornerSection As Boolean = CSSharedFunctions.CC_IsCornerSection(SourceWindow)
        ' Gates the stationary-astragal rule near the end, so that rule applies only when this
        ' returns True.
        Dim boolIsDevServer As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)

        Dim boolIsComponent As Boolean = CSSharedFunctions.CC_IsComponentPartsGlazingBead(SourceWindow)

        ' The If/ElseIf chain takes the first product family that matches, so order decides the
        ' key: a unit passing two tests only ever gets the earlier one's key. When no branch sets
        ' prod (e.g. a sliding door with 5 panels), the table lookup below is skipped and answer
        ' visibility is left as it came in.
        If IsSlidingDoor Then
            If sQNumberPanels = 1 Then
                prod = "SP1"

                'SDLT
                If Is4500 Then
                    prod = "SDLT"
                End If

            ElseIf sQNumberPanels = 2 Then
                'Latitude series SDLT uses F sequence                        
                If strSeries <> "Latitude Series" Then
                    prod = "SP2"
                Else
                    prod = "SP2F"
                End If

            ElseIf sQNumberPanels = 3 Then

                ' Standard Performance, not Classic and not an Ultra FSC sliding door gives SP3;
                ' otherwise 4500 or Forgent units get 4500-TS3 and every other unit gets SP3A.
                ' E.g. a Classic unit with Standard Performance falls to the Else and becomes
                ' SP3A.
                If configfilterPerf = "Standard Performance" And IsClassic = False And Not (IsUltra And CSSharedFunctions.CC_IsFSCSlidingDoor(SourceWindow)) Then
                    prod = "SP3"
                Else
                    If Is4500 Or IsForgent Then
                        prod = "4500-TS3"
                    Else
                        prod = "SP3A"
                    End If
                End If
            ElseIf sQNumberPanels = 4 Then

                prod = "SP4"

            End If

        ElseIf IsPivotDoor Then
            prod = "ID3"

        ElseIf IsExteriorDoor = True Then

            If sQNumberPanels = 1 Then


                ' Tests run in order, so an Ultra FSC door wins over Classic or shape
                ' Rectangle152, and those win over 4500, Vivante and VLAL.
                If IsUltra And CSSharedFunctions.CC_IsFSCExteriorDoor(SourceWindow) Then
                    'UXD1 = Ultra Exterior Door with 1 Panel                    
                    prod = "FSC-XD1"
                ElseIf (IsClassic Or SourceWindow.Shape = WindowTypes.Rectangle152) Then
                    prod = "XD1B"

                ElseIf Is4500 = True Then
                    prod = "4500-XD1"

                ElseIf isVivante Then
                    prod = "AD1"

                ElseIf IsVLAL Then
                    prod = "VLAL3"

                Else

                    prod = "XD1"

                End If

            ElseIf sQNumberPanels = 2 Then
                ' This If/ElseIf only sets a base key; the four separate Ifs after it overwrite
                ' prod in turn, so the last match wins. A 4500 commercial door ends as CM2, and
                ' any VLAL two-panel door ends as VLAL4.
                If IsUltra And CSSharedFunctions.CC_IsFSCExteriorDoor(SourceWindow) Then
                    prod = "FSC-XD2"
                ElseIf strSeries = "Latitude Series" Or strSeries = "Windquest Series" Then
                    prod = "XD2V"
                Else

                    prod = "XD2"
                End If

                If Is4500 Then
                    prod = "4500-XD2"
                End If

                If IsVL Or isVivante Then
                    prod = "VL1"
                End If

                If CSSharedFunctions.CC_IsCommercialDoor(SourceWindow) Then
                    prod = "CM2"
                End If

                If IsVLAL Then
                    prod = "VLAL4"
                End If

            ElseIf sQNumberPanels = 3 Then

                prod = "XD3"

            ElseIf sQNumberPanels = 4 Then

                prod = "XD4"

            End If

        ElseIf CSSharedFunctions.CC_IsInteriorBifoldDoor(SourceWindow) = True Then
            ' Bifolds other than two-panel hide the whole question and leave before validation.
            If sQNumberPanels = 2 Then
                prod = "ID3"
            Else
                Hinging.Visible = False
                Exit Sub
            End If

        ElseIf CSSharedFunctions.CC_IsInteriorSwingingDoor(SourceWindow) = True Then
            ' Panel counts other than 1 or 2 leave prod empty, so the lookup is skipped.
            If sQNumberPanels = 1 Then
                prod = "ID1"
            ElseIf sQNumberPanels = 2 Then
                prod = "ID2"
            End If
            'SLIDING 1-Panel
        ElseIf CSSharedFunctions.CC_IsSingleSliding(SourceWindow) Then
            prod = "SS1"

        ElseIf CSSharedFunctions.CC_IsDoubleSliding(SourceWindow) Then
            prod = "DS1"

        ElseIf CSSharedFunctions.CC_IsTripleSliding(SourceWindow) Then
            prod = "TS1"

        ElseIf CSSharedFunctions.CC_IsQuadSliding(SourceWindow) Then
            prod = "QS1"

            'FRENCHCASEMENT
        ElseIf CSSharedFunctions.CC_IsFrenchCasement(SourceWindow) = True Then
            If isVivante Then
                prod = "AFC"
            ElseIf configfilterModel.Contains("Push Out") Or IsVLAL Then
                prod = "LR"
            Else
                prod = "FC2"
            End If


            'INTERIOR BYPASS = NO HINGING FOR PRODUCT
        ElseIf CSSharedFunctions.CC_IsInteriorByPassDoor(SourceWindow) Then
            ' These product families hide the whole question and return before the later overrides
            ' and the validation calls.
            Hinging.Visible = False
            Exit Sub


            'FOLDING DOORS = NO HINGING FOR PRODUCT
        ElseIf CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow) = True Then
            Hinging.Visible = False
            Exit Sub

            'OTHER COMP PRODUCT = NO HINGING FOR PRODUCT
        ElseIf CSSharedFunctions.CC_IsComponentPartsOtherComponent(SourceWindow) Then
            Hinging.Visible = False
            Exit Sub

            'CIG SLIDERS - Stationary unit with slider = No hinging
        ElseIf CSSharedFunctions.CC_IsSingleSlider(SourceWindow) = True Or CSSharedFunctions.CC_IsDoubleSlider(SourceWindow) Or _
               CSSharedFunctions.CC_IsTripleSlider(SourceWindow) Or CSSharedFunctions.CC_IsPictureSlider(SourceWindow) Then
            Hinging.Visible = False
            Exit Sub

            'LIFT AND SLIDE
        ElseIf IsLiftandSlide = True Or IsMultiSlide = True Then

            Dim answerpock As String = ""

            ' Maps the pocket answer to a one-letter suffix; any other text leaves answerpock
            ' empty, and then prod stays empty too.
            Select Case configfilterPocket

                Case "No Pocket(s)"
                    answerpock = "N"
                Case "Pocket on Left - ISV", "Pocket on Left - OSV"
                    answerpock = "L"
                Case "Pocket on Right - ISV", "Pocket on Right - OSV"
                    answerpock = "R"
                Case "Pocket on Both Sides"
                    answerpock = "B"
            End Select

            If answerpock <> "" Then

                'unit is LS
                If IsLiftandSlide = True Then
                    'this is for VLAL production
                    If IsVLAL = False Then
                        prod = "LS"
                    Else
                        prod = "VLALLS"
                    End If
                ElseIf IsMultiSlide = True Then
                    'unit is M
                    'this is for VLAL production
                    If CSSharedFunctions.CC_IsCornerSection(SourceWindow) = True Then
                        prod = "MSCS"
                    ElseIf IsVLAL Then
                        prod = "VLALMS"
                    Else
                        prod = "MS"
                    End If
                End If


                ' Worked example: a non-VLAL lift-and-slide with 3 panels and "No Pocket(s)" gives
                ' "LS" & "3" & "-" & "N" = "LS3-N", the key the RSL rule inside the lookup loop
                ' tests for.
                prod = prod & CStr(sQNumberPanels) & "-" & answerpock

            End If


        ElseIf CSSharedFunctions.CC_IsHopper(SourceWindow) = True Then
            prod = "VH"

        ElseIf CSSharedFunctions.CC_IsTiltTurn(SourceWindow) = True Then

            If IsUltra = True Then
                ' Width decides the Ultra key: 48 gives UTT, while 48.5 gives UTT-2.
                If SourceWindow.Width > 48 Then
                    prod = "UTT-2"
                Else
                    prod = "UTT"
                End If
            ElseIf Is4500 = True Then
                prod = "4500-TT"
                ' These two texts reach ValidateInternalAnswers through hideanswertext rather than
                ' being hidden here.
                hideanswertext.Add("SMTNL")
                hideanswertext.Add("SMTNR")
            Else

                If IsVLAL = True Then
                    prod = "VLAL2"
                Else
                    prod = "HTT"
                End If
            End If


        ElseIf CSSharedFunctions.CC_IsTiltSlideDoor(SourceWindow) = True Then
            If sQNumberPanels = 1 Then
                prod = "SP1"

            ElseIf sQNumberPanels = 2 Then
                prod = "SP2"

            ElseIf sQNumberPanels = 3 Then
                prod = "4500-TS3"

            ElseIf sQNumberPanels = 4 Then
                prod = "SP4"

            End If


        ElseIf IsVL = True And CSSharedFunctions.CC_IsCasement(SourceWindow) And _
               (SourceWindow.Shape = WindowTypes.AFrame3 Or _
                SourceWindow.Shape = WindowTypes.AFrame3450 Or _
                SourceWindow.Shape = WindowTypes.AFrame345) Then

            ' Reached only for VistaLuxe casements in one of the three A-frame shapes; other
            ' VistaLuxe casements continue to the VLAL test below.
            prod = "VL2"

        ElseIf IsVLAL = True Then

            If CSSharedFunctions.CC_IsCasement(SourceWindow) Then
                prod = "VLAL1"

            ElseIf CSSharedFunctions.CC_IsAwning(SourceWindow) Then
                ' A VLAL unit that is neither casement nor awning leaves prod empty.
                prod = "V"
            End If
        End If


        ' With a key, every answer is hidden first and then re-shown only where table "122"
        ' returns the exact text "True" for the (prod, back-end name) pair; any other returned
        ' value keeps the answer hidden.
        If prod <> "" Then

            Hinging.HideAllAnswers()
            For Each a As Answer In Hinging.Answers
                Dim vis As String = CommonConstants.PK_LookupAttribute(SourceWindow, "122", prod, a.BackendName, "-")

                If vis = "True" Then
                    a.Visible = True

                    ' For VLAL lift-and-slide, the all-S answers stay hidden even when the table
                    ' returns True for them.
                    If (IsVLAL And IsLiftandSlide) Then
                        Select Case (a.BackendName)
                            Case "SS", "SSS", "SSSS", "SSSSS", "SSSSSS"
                                a.Visible = False

                        End Select
                    End If

                End If

                'FOR LIFT AND SLIDE 3 PANEL
                'WE NEED RSL NOT TO BE VISIBLE - BUT IT CANNOT BE HIDDEN IN PROP FILE
                'BECAUSE OTHERWISES THE INDIVIDUAL LS3-N WINDOWS WON'T DISPLAY HINGING INFO
                'SO WE HAVE TO MAKE THE ANSWER HIDDEN FOR THE GROUP AND MAKE IT VISIBLE FOR DETAIL
                If prod = "LS3-N" And a.BackendName = "RSL" Then
                    ' This sits outside the "True" test, so RSL is shown for LS3-N whatever the
                    ' table returns.
                    a.Visible = True
                End If

            Next
        End If

        'Defect 78699: Remove the Multi - Version 3 display criteria to make Astro available for all version

        If CSSharedFunctions.CC_IsMultiSlide(SourceWindow) And (configFilterOpType = "Complete Unit" Or configFilterOpType = "Mull Kit") Then
            ' Queued for ValidateInternalAnswers, unlike the direct hides below.
            hideanswertext.Add("Specify Other")
        End If


        'only relevant for QXD
        If IsExteriorDoor Then
            'LOGIC FOR PATIO DOOR HINGING
            If IsCornerSection Then
                ' For corner sections everything the table lookup showed is discarded; an
                ' Operation other than Inswing or Outswing leaves no answer visible.
                Hinging.HideAllAnswers()
                'ONLY TWO OPTIONS FOR HINGING 
                'IF INSWING
                '   DISPLAY RIGHT HINGE
                'IF OUTSWING
                '   DISPLAY LEFT HINGE
                If configfilterOperation = "Inswing" Then
                    Hinging.Answers.SetVisible(True, "R")
                ElseIf configfilterOperation = "Outswing" Then
                    Hinging.Answers.SetVisible(True, "L")
                End If

            End If
        End If

        'IF Casement door
        'If Split, hide these quesitons
        If CSSharedFunctions.CC_IsCasement(SourceWindow) And
           IsCornerSection And
           IsForgent Then
            ' Forgent casement corner sections keep only S, whatever was shown before.
            Hinging.HideAllAnswers()
            Hinging.Answers.SetVisible(True, "S")
        End If

        If (configFilterOpType = "Evo Operator Conversion Kit") Then
            ' Applies to every product whose Unit Type is the conversion kit, after the
            ' product-specific rules above.
            Hinging.Answers.SetVisible(False, "S")
        End If

        ' Sash-only or component VistaLuxe casements and awnings lose S.
        If (configFilterOpType = "Sash Only" Or boolIsComponent) And IsVL And (CSSharedFunctions.CC_IsCasement(SourceWindow) Or CSSharedFunctions.CC_IsAwning(SourceWindow)) Then
            Hinging.Answers.SetVisible(False, "S")
        End If

        'Procedure specific for Inswing casement IF we have LR
        If CSSharedFunctions.CC_IsInswingFrenchCasement(SourceWindow) Then
            ' The IsNot Nothing guard lets this run for products whose answer list lacks LR.
            If Hinging.Answers.Item("LR") IsNot Nothing Then Hinging.Answers.Item("LR").Visible = False
        End If

        'IF Multislide door
        'If Astragal Only HIDE these quesitons
        If CSSharedFunctions.CC_IsMultiSlide(SourceWindow) And configFilterOpType = "Astragal Only" Then
            ' Only answers that are already visible are touched, so this can hide answers but
            ' never show one. It keeps "Specify Other" and any back-end name containing "LR": e.g.
            ' "LR" stays visible while "RL" is hidden.
            For Each ans As Answer In Hinging.Answers
                If ans.Visible Then
                    If ans.BackendName <> "Specify Other" AndAlso Not ans.BackendName.Contains("LR") Then
                        ans.Visible = False
                    End If
                End If
            Next
        End If

        ' These Screen Only hides are keyed on the prod computed above, so they follow the product
        ' branch. E.g. a 3-panel exterior door (XD3) loses SSS and the four AS answers.
        If configFilterOpType = "Screen Only" Then

            Select Case prod

                Case "XD1-IPD", "XD1B", "FG1-F", "XD1"
                    If Hinging.Answers.Item("S") IsNot Nothing Then Hinging.Answers.Item("S").Visible = False

                Case "XD2V", "XD2", "XD2-IP4", "XD2-IP"
                    If Hinging.Answers.Item("SS") IsNot Nothing Then Hinging.Answers.Item("SS").Visible = False

                Case "XD3"
                    If Hinging.Answers.Item("SSS") IsNot Nothing Then Hinging.Answers.Item("SSS").Visible = False
                    If Hinging.Answers.Item("ASALL") IsNot Nothing Then Hinging.Answers.Item("ASALL").Visible = False
                    If Hinging.Answers.Item("ASARR") IsNot Nothing Then Hinging.Answers.Item("ASARR").Visible = False
                    If Hinging.Answers.Item("ASALR") IsNot Nothing Then Hinging.Answers.Item("ASALR").Visible = False
                    If Hinging.Answers.Item("ASARL") IsNot Nothing Then Hinging.Answers.Item("ASARL").Visible = False

                Case "XD4"
                    If Hinging.Answers.Item("SSSS") IsNot Nothing Then Hinging.Answers.Item("SSSS").Visible = False
                Case "QS1"
                    ' Only the side-positioned sub types lose SAAS; "Center" and unlisted values
                    ' keep it.
                    Select Case configFilterSubType
                        Case "Center"
                            'nothing to hide
                        Case "Left", "Right", "Left & Right"
                            If Hinging.Answers.Item("SAAS") IsNot Nothing Then Hinging.Answers.Item("SAAS").Visible = False
                        Case Else
                            'nothing to hide
                    End Select
            End Select

            'Procedure specific for Inswing casement IF we have SS
            If CSSharedFunctions.CC_IsInswingFrenchCasement(SourceWindow) Then
                If Hinging.Answers.Item("SS") IsNot Nothing Then Hinging.Answers.Item("SS").Visible = False
            End If
            If CSSharedFunctions.CC_IsInswingCasement(SourceWindow) Then
                If Hinging.Answers.Item("S") IsNot Nothing Then Hinging.Answers.Item("S").Visible = False
            End If

            ' An outswing exterior door drops all earlier filtering and shows only SDLT; for a
            ' VistaLuxe exterior door the next test hides SDLT again.
            If IsExteriorDoor And configfilterOperation = "Outswing" Then
                Hinging.HideAllAnswers()
                Hinging.Answers.SetVisible(True, "SDLT")
            End If
            If IsVL And IsExteriorDoor Then
                Hinging.Answers.SetVisible(False, "SDLT")
            End If

        End If

        ' VB's And binds tighter than Or, so this reads: Screen Only, or (Sash Only and vinyl and
        ' not Forgent). That result is then combined with AndAlso with a one-window window set
        ' holding a casement, awning or tilt-turn. E.g. a Forgent screen-only casement alone in
        ' its set still matches.
        If (configFilterOpType = "Screen Only" Or configFilterOpType = "Sash Only" And CSSharedFunctions.CC_IsVinyl(SourceWindow) And
            IsForgent = False) AndAlso (SourceWindow.ParentWindowset.Windows.Count = 1 And
            (CSSharedFunctions.CC_IsCasement(SourceWindow) Or CSSharedFunctions.CC_IsAwning(SourceWindow) Or CSSharedFunctions.CC_IsTiltTurn(SourceWindow))) _
           Then
            If Hinging.Answers.Item("S") IsNot Nothing Then Hinging.Answers.Item("S").Visible = False
        End If

        'Remove specify other from list in a few windows
        If CSSharedFunctions.CC_IsInteriorSwingingDoor(SourceWindow) And configFilterOpType = "Astragal Only" Then
            ' For Astragal Only interior swinging doors only B is removed; other answers keep
            ' their earlier visibility.
            If Hinging.Answers.Item("B") IsNot Nothing Then Hinging.Answers.Item("B").Visible = False
        End If

        'Defect 99875: 
        If IsExteriorDoor And configFilterOpType = "Astragal Only" Then
            ' Astragal-only exterior doors show AL/AR for 2 panels and the four SAA/AAS answers
            ' for 3; any other panel count leaves nothing visible.
            Hinging.HideAllAnswers()
            If sQNumberPanels = 2 Then
                Hinging.Answers.Item("AL").Visible = True
                Hinging.Answers.Item("AR").Visible = True
            ElseIf sQNumberPanels = 3 Then
                Hinging.Answers.Item("SAAR").Visible = True
                Hinging.Answers.Item("SAAL").Visible = True
                Hinging.Answers.Item("AASL").Visible = True
                Hinging.Answers.Item("AASR").Visible = True
            End If
        End If

        If boolIsDevServer Then
            If IsExteriorDoor And configFilterOpType = "Stationary Astragal Only" Then
                ' Replaces all earlier filtering with a fixed set of five answers for Stationary
                ' Astragal Only exterior doors.
                Hinging.HideAllAnswers()
                Hinging.Answers.Item("ASL").Visible = True
                Hinging.Answers.Item("ASR").Visible = True
                Hinging.Answers.Item("SAL").Visible = True
                Hinging.Answers.Item("SAR").Visible = True
                Hinging.Answers.Item("SS").Visible = True
            End If
        End If

        'Based on 915 requirement
        If Is4500 And
           CSSharedFunctions.CC_IsTiltTurn(SourceWindow) And
           (configfilterPerf.Contains("Impact") Or configfilterPerf.Contains("Hurricane Zone") Or configfilterPerf.Contains("Blast")) Then
            ' Contains matches substrings, so any performance text holding "Impact", "Hurricane
            ' Zone" or "Blast" removes S for 4500 tilt-turns.
            If Hinging.Answers("S") IsNot Nothing Then Hinging.Answers("S").Visible = False
        End If

        'Defect 110612 - Filter RL on Bifolds
        If IsMultiSlide And
           IsVLAL AndAlso
           CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 57) AndAlso
           Hinging.CurrentAnswer IsNot Nothing AndAlso
           Hinging.CurrentAnswerBackendName = "RL" AndAlso
           Hinging.Answers("RL-PL") IsNot Nothing AndAlso
           Hinging.Answers("RL-PL").Visible = True Then
            ' This comes after every visibility rule, so RL-PL's Visible flag already reflects
            ' them; a current answer of RL moves to RL-PL only when QATranslate_IsTranslateAllowed
            ' with 57 also returns True.
            Hinging.CurrentAnswer = Hinging.Answers("RL-PL")
            Hinging.AnsweredBy = AnsweredBy.Default_ForPlan
        End If

        If Hinging IsNot Nothing Then
            ' For myQ units the current answer is set from how the door is hung, not just which
            ' answers are shown.
            If CSSharedFunctions.CC_IsCGImyQ(SourceWindow) Then
                Dim _strLevel1 As String = "myQ Pet Portal Site Verification"
                Dim _strQuestion As String = "Standing INSIDE the home...how is the door hung?"
                Dim _strCDM As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, _strLevel1, _strQuestion)

                ' String.Contains is ordinal and case-sensitive, so only upper-case
                ' LEFT/RIGHT/INSIDE/OUTSIDE match. LEFT with INSIDE, RIGHT with OUTSIDE, an empty
                ' value or "Unanswered" gives L; e.g. "LEFT, viewed from OUTSIDE" gives R.
                If (_strCDM.Contains("LEFT") And _strCDM.Contains("INSIDE")) Or
                    (_strCDM.Contains("RIGHT") And _strCDM.Contains("OUTSIDE")) Or _strCDM = "" Or _strCDM = "Unanswered" Then
                    Hinging.SetCurrentAnswer("L")
                ElseIf (_strCDM.Contains("RIGHT") And _strCDM.Contains("INSIDE")) Or
                       (_strCDM.Contains("LEFT") And _strCDM.Contains("OUTSIDE")) Then
                    Hinging.SetCurrentAnswer("R")
                End If
                ' Set even when the text matched neither pattern and the current answer was left
                ' unchanged.
                Hinging.AnsweredBy = AnsweredBy.Default_ForPlan
            End If
        End If

        ' Only paths that did not exit early get here; hideanswertext holds the texts queued by
        ' the rules above.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, Hinging, hideanswertext)
        ValidateCurrentQuestion(Hinging, SourceWindow)

    End Sub

    ''' <summary>
    ''' The sidelite answers are reshaped only when the Hinging question's current back-end value is
    ''' "SDLT"; for any other hinging value the method goes straight to the two validation calls.
    ''' </summary>
    Private Sub FilterSideliteOperation(SourceWindow As AWindow, ByRef SideliteOperation As Question)
        If SideliteOperation Is Nothing Then Exit Sub
        'PURPOSE: Reset DLT operations of candidate sidelites onto the main window based on the rules of the main product

        'Define the variables needed for filter
        Dim x_PerformanceGr As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance")

        Dim configfilterUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")

        Dim x_Hinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")

        'Define Variables
        'Define booleans
        Dim b_commercialdoor As Boolean
        Dim b_isFSS As Boolean
        Dim b_IsDevServer7 As Boolean
        Dim b_isVivante As Boolean
        Dim b_is4500 As Boolean
        Dim b_isComplementaryProducts As Boolean

        b_IsDevServer7 = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        ' b_isFSS holds the VistaLuxe test and drives both the venting and Direct Set rules below.
        b_isFSS = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)
        b_commercialdoor = CSSharedFunctions.CC_IsCommercialDoor(SourceWindow)
        b_isVivante = CSSharedFunctions.CC_IsVivante(SourceWindow)
        b_is4500 = CSSharedFunctions.CC_Is4500(SourceWindow)
        b_isComplementaryProducts = CSSharedFunctions.CC_IsComplementaryProducts(SourceWindow)

        'define variable of arraylist
        Dim hideAnswerText As New List(Of String)()

        'Start reset the hinging answer on renders
        If x_Hinging = "SDLT" Then
            'Make SideLiteOperation visible
            SideliteOperation.Visible = True
            ' Any VistaLuxe or commercial door, or any performance text without "Standard", hides
            ' both venting answers; non-standard performance also hides Fixed - Direct Set. E.g.
            ' "Impact" performance on a plain door hides all three.
            If b_isFSS Or b_commercialdoor Or Not x_PerformanceGr.Contains("Standard") Then
                SideliteOperation.Answers.SetVisible(False, "Venting - Hinge Left")
                SideliteOperation.Answers.SetVisible(False, "Venting - Hinge Right")

                If Not x_PerformanceGr.Contains("Standard") Then
                    SideliteOperation.Answers.SetVisible(False, "Fixed - Direct Set")
                End If
            End If

            If b_isFSS Then
                ' For VistaLuxe, complementary products hide Direct Set at once; otherwise its
                ' text is queued for ValidateInternalAnswers.
                If b_isComplementaryProducts = True Then
                    SideliteOperation.Answers.SetVisible(False, "Fixed - Direct Set")
                Else
                    hideAnswerText.Add("Fixed - Direct Set")
                End If

            End If

            If b_isVivante = True Then
                ' Vivante keeps only Fixed - Sash Set, dropping every earlier choice.
                SideliteOperation.HideAllAnswers()
                SideliteOperation.Answers.SetVisible(True, "Fixed - Sash Set")
            End If

            If b_is4500 = True Then
                ' Runs after the hides above, so a 4500 unit shows Direct Set even with
                ' non-standard performance.
                SideliteOperation.Answers.SetVisible(True, "Fixed - Direct Set")
            End If

            'Display the ventable hinge for screen only windows
            'Fix defects 44607
            If configfilterUnitType = "Screen Only" Then
                ' Screen Only overrides every earlier rule and leaves exactly the two venting
                ' answers.
                SideliteOperation.HideAllAnswers()
                SideliteOperation.Answers.SetVisible(True, "Venting - Hinge Left")
                SideliteOperation.Answers.SetVisible(True, "Venting - Hinge Right")

            End If
        End If

        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, SideliteOperation, hideAnswerText)
        ' Unlike FilterHinging, no window is passed to ValidateCurrentQuestion here.
        ValidateCurrentQuestion(SideliteOperation, Nothing)
    End Sub

#End Region

End Class
