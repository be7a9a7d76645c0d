' Decides which fingerjoint questions a window shows, and which of their answers stay offered,
' from answers already given on the window and its parent wrapping and from product-type flags.
' Validate_Fingerjoints first reads those answers and flags into locals, then narrows the main
' Fingerjoints question, which it only ever hides or trims and never makes visible. After the
' stored Fingerjoints answer is read, sub-questions for individual parts (sash, frame, jambs,
' casing, sill nosing and the rest) are switched on, which the method only ever does and never
' undoes. Their answer lists are then cut down, often to No alone. Blocks run top to bottom and
' later ones overwrite answer lists set by earlier ones, so their order decides the result, and
' all fourteen questions go to ValidateCurrentQuestion at the end.
Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Of the question parameters, only Fingerjoints is tested for Nothing up front;
    ''' FingerjointStiles is tested once, before it is made visible, and the rest are used as given.
    ''' None of them is reassigned; only the visibility of the questions and their answers changes.
    ''' </summary>
    Private Sub Validate_Fingerjoints(ByVal SourceWindow As Window, ByRef Fingerjoints As Question, ByRef FingerjointSash As Question, ByRef FingerjointFrame As Question, ByRef FingerjointCasing As Question, ByRef FingerjointStiles As Question, ByRef FingerjointSaddle As Question, ByRef FingerjointHeadJamb As Question, ByRef FingerjointSideJamb As Question, ByRef FingerjointSill As Question, ByRef FingerjointBlindstop As Question, ByRef FingerjointOutsideFiller As Question, ByRef FingerjointSillNosing As Question, ByRef FingerjointExteriorMullCasing As Question, ByRef FingerjointScreenPost As Question)
        ' With no main question the method returns before reading any answers, so no sub-question
        ' is touched and ValidateCurrentQuestion is not called.
        If Fingerjoints Is Nothing Then Exit Sub
        ' Set below for radius-head hung, pocket and sash-kit units; it keeps the head jamb
        ' question closed and, for the visible-parts answer, makes the head jamb the question
        ' whose answers are cleared.
        Dim NoRadiusHeadFingerjoint As Boolean = False
        ' Every answer is read once here as a back-end value and later compared as an exact
        ' string, so the literal texts in the tests below must match those values character for
        ' character.
        Dim FingerjointSashAnswer As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Change Species", True, "")
        Dim FingerjointFrameAnswer As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Change Frame Species", True, "")
        Dim Model As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        Dim Species As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Species", True, "")
        Dim FrameFingerjoints As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Frame Species", True, "")
        Dim SashFingerjoints As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Sash Species", True, "")
        Dim ExteriorCasingAccessoriesSpec As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Casing/Accessories Species", True, "")
        Dim CRDUnit As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim UnitCon As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Construction Type", True, "")
        Dim UnitSash As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
        Dim FrameOperation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
        Dim Hinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        Dim SaddleFrameMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Saddle Material", True, "")
        Dim PanelStyle As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")
        Dim UnitPack As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Package", True, "")
        ' Exterior casing, sill nosing and the four-sides setting come from the window's
        ' ParentWrapping, not from the window itself; Casing4Sides is later compared with the text
        ' "True", not with a Boolean.
        Dim ExteriorCasing As String = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
        Dim SillNosingOption As String = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True, "")
        Dim ExteriorFrameFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish", True, "")
        Dim Casing4Sides As String = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Casing All 4 Sides", True, "")
        Dim Screen As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True, "")
        Dim WhichPiece As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Which Piece", True, "")
        Dim FSCCapable As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "FSC Unit", True, "")
        ' Product-type flags are computed once here; radius head, other shape and complementary
        ' products are instead asked inline where they are used.
        Dim CC_IsVivante As Boolean = CSSharedFunctions.CC_IsVivante(SourceWindow)
        Dim CC_IsUltra As Boolean = CSSharedFunctions.CC_IsUltra(SourceWindow)
        Dim CC_IsHeritage As Boolean = CSSharedFunctions.CC_IsHeritage(SourceWindow)
        Dim CC_IsDirectSet As Boolean = CSSharedFunctions.CC_IsDirectSet(SourceWindow)
        Dim CC_IsVistaLuxe As Boolean = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)
        Dim CC_IsVistaLuxeWoodCore As Boolean = CSSharedFunctions.CC_IsVistaLuxeWoodCore(SourceWindow)
        Dim CC_IsVistaLuxeCasementAwningDirectSet As Boolean = CSSharedFunctions.CC_IsVistaLuxeCasementAwningDirectSet(SourceWindow)
        Dim CC_IsCasement As Boolean = CSSharedFunctions.CC_IsCasement(SourceWindow)
        Dim CC_IsAwning As Boolean = CSSharedFunctions.CC_IsAwning(SourceWindow)
        Dim CC_IsCasementAwningPicture As Boolean = CSSharedFunctions.CC_IsCasementAwningPicture(SourceWindow)
        Dim CC_IsCasementAwningTransom As Boolean = CSSharedFunctions.CC_IsCasementAwningTransom(SourceWindow)
        Dim CC_IsCasementBay As Boolean = CSSharedFunctions.CC_IsCasementBay(SourceWindow)
        Dim CC_IsCasementBow As Boolean = CSSharedFunctions.CC_IsCasementBow(SourceWindow)
        Dim CC_IsInswingCasement As Boolean = CSSharedFunctions.CC_IsInswingCasement(SourceWindow)
        Dim CC_IsFrenchCasement As Boolean = CSSharedFunctions.CC_IsFrenchCasement(SourceWindow)
        Dim CC_IsInswingFrenchCasement As Boolean = CSSharedFunctions.CC_IsInswingFrenchCasement(SourceWindow)
        Dim CC_IsTiltTurn As Boolean = CSSharedFunctions.CC_IsTiltTurn(SourceWindow)
        Dim CC_IsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
        Dim CC_IsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
        Dim CC_IsDoubleSingleHungStudio As Boolean = CSSharedFunctions.CC_IsDoubleSingleHungStudio(SourceWindow)
        Dim CC_IsDoubleSingleHungTransom As Boolean = CSSharedFunctions.CC_IsDoubleSingleHungTransom(SourceWindow)
        Dim CC_IsPocketWindow As Boolean = CSSharedFunctions.CC_IsPocketWindow(SourceWindow)
        Dim CC_IsSashKit As Boolean = CSSharedFunctions.CC_IsSashKit(SourceWindow)
        Dim CC_IsDoubleHungBay As Boolean = CSSharedFunctions.CC_IsDoubleHungBay(SourceWindow)
        Dim CC_IsSingleHungBay As Boolean = CSSharedFunctions.CC_IsSingleHungBay(SourceWindow)
        Dim CC_IsTripleSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(SourceWindow)
        Dim CC_IsDoubleSlider As Boolean = CSSharedFunctions.CC_IsDoubleSlider(SourceWindow)
        Dim CC_IsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        Dim CC_IsFSCExteriorDoor As Boolean = CSSharedFunctions.CC_IsFSCExteriorDoor(SourceWindow)
        Dim CC_IsFoldingDoorOrWindow As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim CC_IsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
        Dim CC_IsFSCSlidingDoor As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoor(SourceWindow)
        Dim CC_IsLiftandSlide As Boolean = CSSharedFunctions.CC_IsLiftandSlide(SourceWindow)
        Dim CC_IsMultiSlide As Boolean = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
        Dim CC_IsSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsSlidingDoorTransom(SourceWindow)
        Dim CC_IsSwingingDoorTransom As Boolean = CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow)
        Dim CC_IsFSCSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsFSCSlidingDoorTransom(SourceWindow)
        Dim CC_IsFSCSwingingDoorTransom As Boolean = CSSharedFunctions.CC_IsFSCSwingingDoorTransom(SourceWindow)
        Dim CC_IsPivotDoor As Boolean = CSSharedFunctions.CC_IsPivotDoor(SourceWindow)
        Dim CC_IsVistaLuxeAL As Boolean = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        Dim CC_IsComponentParts As Boolean = CSSharedFunctions.CC_IsComponentParts(SourceWindow)
        Dim CC_IsComponentPartsExtCasing As Boolean = CSSharedFunctions.CC_IsComponentPartsExtCasing(SourceWindow)
        Dim CC_IsConnectedToNonVisualMull As Boolean = CSSharedFunctions.CC_IsConnectedToNonVisualMull(SourceWindow)
        Dim CC_Old2011PricingUser As Boolean = CSSharedFunctions.CC_Old2011PricingUser(SourceWindow)
        'NEW FOR COMPLETE PACKAGE AND STUDIO TO HANDLE FINGERJOINTS
        If (CC_IsDoubleHung Or CC_IsSingleHung Or CC_IsDoubleSingleHungStudio Or CC_IsPocketWindow Or CC_IsSashKit) And CC_IsRadiusHead(SourceWindow) Then
            ' Example: a double hung with a radius head sets the flag, while the same unit with a
            ' flat head leaves it False, so its head jamb question can still open further down.
            NoRadiusHeadFingerjoint = True
        End If
        ' Stays 0 when there is no parent windowset or it has no Number of Panels Wide question,
        ' so the three-panel mull-casing test further down cannot pass for such a unit.
        Dim numHorizontalParts As Single
        If SourceWindow.ParentWindowset IsNot Nothing AndAlso SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            numHorizontalParts = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If
        'SPF
        If ((CC_IsSashKit) _
        Or (CC_IsUltra And CC_IsDirectSet) _
        Or (CC_IsExteriorDoor Or CC_IsFoldingDoorOrWindow) And (UnitSash = "Fiberglass" Or UnitSash.Contains("Steel")) _
        Or FingerjointSashAnswer = "Visible Interior and Exterior" And SashFingerjoints <> "Pine" _
        Or FingerjointSashAnswer = "Visible Interior" And UnitPack = "Sash Only" And SashFingerjoints <> "Pine") Then
            ' And binds tighter than Or, so the test is five alternatives: sash kit; Ultra direct
            ' set; exterior or folding door with a fiberglass or steel sash; visible interior and
            ' exterior with a non-pine sash species; or visible interior on a sash-only package
            ' with a non-pine sash species. Example: an Ultra direct-set unit hides the question
            ' whatever its species.
            Fingerjoints.Visible = False
        ElseIf CC_IsUltra And UnitCon = "Frame/Screen Combo" Then
            Fingerjoints.Visible = False
        ElseIf (CC_IsDoubleHung Or CC_IsSingleHung Or CC_IsDoubleSingleHungStudio Or CC_IsPocketWindow) And CC_IsUltra Then
            ' Reached only for Ultra hung and pocket units that matched no earlier branch; the
            ' question is hidden only for the listed shape codes, and other shapes leave it as it
            ' was.
            Select Case SourceWindow.Shape
                Case WeltaRia.WindowTypes.LA, WeltaRia.WindowTypes.FFA, WeltaRia.WindowTypes.SA, WeltaRia.WindowTypes.UA, WeltaRia.WindowTypes.FSA, WeltaRia.WindowTypes.SDL, WeltaRia.WindowTypes.FFSA, WeltaRia.WindowTypes.USA, WeltaRia.WindowTypes.LSA, WeltaRia.WindowTypes.DLR, WeltaRia.WindowTypes.FDA, WeltaRia.WindowTypes.TDL, WeltaRia.WindowTypes.TDA, WeltaRia.WindowTypes.VSA, WeltaRia.WindowTypes.FFSSA, WeltaRia.WindowTypes.FTDL, WeltaRia.WindowTypes.VDL
                    Fingerjoints.Visible = False
            End Select
        ElseIf SourceWindow.Shape = WindowTypes.TRAPEZOID Or SourceWindow.Shape = WindowTypes.DOGGIE_DOOR Then
            ' Trapezoid and doggie-door shapes hide the question only when no branch above
            ' matched; the independent checks below can still hide it for any unit.
            Fingerjoints.Visible = False
        End If
        ' From here each If stands alone rather than joining the chain above, so any one of them
        ' can hide the main question even after the chain left it alone, and none of them shows it
        ' again.
        If CC_IsUltra And Model = "Mountain Air Package" Then Fingerjoints.Visible = False
        If (CC_IsExteriorDoor Or CC_IsSlidingDoor Or CC_IsFoldingDoorOrWindow) And CC_IsUltra _
       And FingerjointSashAnswer = "Visible Interior" And SashFingerjoints <> "Pine" Then
            Fingerjoints.Visible = False
        End If


        ' Craftsman units need a Pine frame species: a non-pine frame hides the question on every
        ' Ultra unit, and on other units only when the frame answer is visible interior and
        ' exterior.
        If CRDUnit = "Craftsman" And ((FingerjointFrameAnswer = "Visible Interior and Exterior" And FrameFingerjoints <> "Pine") Or (CC_IsUltra And FrameFingerjoints <> "Pine")) Then
            Fingerjoints.Visible = False
        End If
        ' Packages that deliver a single loose item (screen, grille, combination, glass, astragal
        ' or jambliner) hide the question outright.
        If UnitPack = "Screen Only" Or UnitPack = "Grille Only" Or UnitPack = "Combination Only" Or UnitPack = "Glass Only" Or UnitPack = "Astragal Only" Or UnitPack = "Jambliner Only" Then
            Fingerjoints.Visible = False
        End If
        If FingerjointFrameAnswer = "Visible and Non Visible" Or (CC_IsUltra And FingerjointFrameAnswer = "Visible Interior") Then
            Fingerjoints.Visible = False
        End If

        If CC_IsOtherShape(SourceWindow) Then
            Fingerjoints.Visible = False
        End If
        ' For component parts only exterior-casing parts with a Pine frame species keep the
        ' question, and then just the visible-parts answer is hidden. Example: exterior casing
        ' with FrameFingerjoints "Pine" fails the first two branches and reaches the third.
        If CC_IsComponentParts Then
            If Not CC_IsComponentPartsExtCasing Then
                Fingerjoints.Visible = False
            ElseIf CC_IsComponentPartsExtCasing And FrameFingerjoints <> "Pine" Then
                Fingerjoints.Visible = False
            ElseIf CC_IsComponentPartsExtCasing AndAlso Fingerjoints.Answers("Entire Unit No Fingerjoints (visible parts)") IsNot Nothing Then
                Fingerjoints.Answers("Entire Unit No Fingerjoints (visible parts)").Visible = False
            End If
        End If
        ' Each Answers lookup is tested for Nothing before use, so a question whose answer list
        ' lacks this entry is left unchanged; all the tests here are And-level and read left to
        ' right.
        If (CC_IsDoubleHung Or CC_IsSingleHung) And CRDUnit = "Sterling" And CC_IsUltra AndAlso Fingerjoints.Answers("Entire Unit No Fingerjoints (visible parts)") IsNot Nothing Then
            Fingerjoints.Answers("Entire Unit No Fingerjoints (visible parts)").Visible = False
        End If
        ' Ultra casement, awning, transom, studio, French, multi-slide and tilt-turn units lose
        ' the visible-parts answer without the question itself being hidden.
        If CC_IsUltra _
        And (CC_IsCasement Or CC_IsAwning Or CC_IsCasementAwningPicture Or CC_IsCasementAwningTransom Or CC_IsCasementBay Or CC_IsCasementBow Or CC_IsDoubleSingleHungStudio Or CC_IsDoubleSingleHungTransom Or CC_IsSwingingDoorTransom Or CC_IsSlidingDoorTransom Or CC_IsFrenchCasement Or CC_IsMultiSlide Or CC_IsTiltTurn) _
        AndAlso Fingerjoints.Answers("Entire Unit No Fingerjoints (visible parts)") IsNot Nothing Then
            Fingerjoints.Answers("Entire Unit No Fingerjoints (visible parts)").Visible = False
        End If
        If CRDUnit = "Viewport" Then
            Fingerjoints.Answers.SetVisible(False, "Entire Unit No Fingerjoints (visible parts)")
            Fingerjoints.Answers.SetVisible(False, "Specify Fingerjoint Options")
        End If
        ' VistaLuxe units have HideAllAnswers called and then get back only the answers their
        ' sub-type allows; the first matching sub-type wins and, when none matches, the whole
        ' question is hidden. Example: a casement-awning direct set that is neither wood core nor
        ' complementary, with sash answer Leave All Pine, keeps only the visible-parts answer.
        If CC_IsVistaLuxe Then
            Fingerjoints.HideAllAnswers()
            If CC_IsVistaLuxeWoodCore Then
                Fingerjoints.Answers.SetVisible(True, "Standard Fingerjoints")
                Fingerjoints.Answers.SetVisible(True, "Entire Unit No Fingerjoints (visible parts)")
            ElseIf CC_IsComplementaryProducts(SourceWindow) Then
                Fingerjoints.Answers.SetVisible(True, "Standard Fingerjoints")
                Fingerjoints.Answers.SetVisible(True, "Entire Unit No Fingerjoints")
            ElseIf CC_IsVistaLuxeCasementAwningDirectSet And FingerjointSashAnswer = "Leave All Pine" Then
                Fingerjoints.Answers.SetVisible(True, "Entire Unit No Fingerjoints (visible parts)")
            ElseIf FingerjointSashAnswer = "Leave All Pine" Then
                Fingerjoints.Answers.SetVisible(True, "Entire Unit No Fingerjoints")
            Else
                Fingerjoints.Visible = False
            End If
        End If
        ' This block and the next reset the answer list after the VistaLuxe block, so the last one
        ' that applies wins: an Ultra sliding door that is FSC 100% with Leave All Pine ends with
        ' only Standard Fingerjoints.
        If (FSCCapable = "FSC 100%" Or FSCCapable = "FSC MIX CREDIT") And FingerjointSashAnswer = "Leave All Pine" Then
            Fingerjoints.HideAllAnswers()
            Fingerjoints.Answers.SetVisible(True, "Entire Unit No Fingerjoints")
        End If
        If CC_IsUltra And (CC_IsExteriorDoor Or CC_IsSlidingDoor Or CC_IsFoldingDoorOrWindow Or CC_IsLiftandSlide) Then
            Fingerjoints.HideAllAnswers()
            Fingerjoints.Answers.SetVisible(True, "Standard Fingerjoints")
        End If
        ' Every block below keys on this stored answer, chiefly on the specify answer and on the
        ' visible-parts answer.
        Dim FingerjointAnswer As String = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Fingerjoints", True, "")

        'IF FINGERJOINTS = SPECIFY
        If FingerjointAnswer = "Specify Fingerjoint Options" Then

            ' Sash sub-question: opened only for the four piece kinds that include a sash and
            ' never for direct-set units; both branches below do the same thing and differ only in
            ' the unit families they list.
            If (WhichPiece = "Complete Unit" Or WhichPiece = "Mull Kit" Or WhichPiece = "Sash Only" Or WhichPiece = "Parts Only") _
            And Not CC_IsDirectSet Then

                If (CC_IsCasement Or CC_IsAwning Or CC_IsCasementAwningPicture Or CC_IsCasementAwningTransom Or (CC_IsUltra And CC_IsTiltTurn)) Then
                    FingerjointSash.Visible = True
                ElseIf (CC_IsDoubleSingleHungStudio Or CC_IsDoubleSingleHungTransom Or ((CC_IsSwingingDoorTransom Or CC_IsSlidingDoorTransom) And CC_IsHeritage) Or CC_IsFrenchCasement Or CC_IsInswingFrenchCasement Or CC_IsInswingCasement Or CC_IsCasementBow Or CC_IsCasementBay Or CC_IsDoubleHung) Then
                    FingerjointSash.Visible = True
                End If
            End If
            ' Stiles open for door-type units in the same four piece kinds unless the sash is
            ' fiberglass or steel or the unit is Craftsman; with the Nothing test, a missing
            ' stiles question is simply skipped.
            If (WhichPiece = "Complete Unit" Or WhichPiece = "Mull Kit" Or WhichPiece = "Sash Only" Or WhichPiece = "Parts Only") _
            And (CC_IsExteriorDoor Or CC_IsSlidingDoor Or CC_IsFoldingDoorOrWindow Or CC_IsMultiSlide Or (CC_IsPivotDoor And Not CC_IsVistaLuxeAL)) _
            And Not (UnitSash = "Fiberglass" Or UnitSash.Contains("Steel") Or CRDUnit = "Craftsman") _
            And FingerjointStiles IsNot Nothing Then
                FingerjointStiles.Visible = True
            End If
        End If

        ' Frame sub-question: the specify answer or a fiberglass sash can open it, but a Basic
        ' Frame answer or a sash-only piece keeps it closed. Example: a fiberglass-sash casement
        ' with WhichPiece Frame Only and a frame answer other than Basic Frame opens it even
        ' without the specify answer.
        If (FingerjointAnswer = "Specify Fingerjoint Options" Or UnitSash = "Fiberglass") _
        And FingerjointFrameAnswer <> "Basic Frame" _
        AndAlso (WhichPiece = "Complete Unit" Or WhichPiece = "Mull Kit" Or WhichPiece = "Frame Only" Or WhichPiece = "Parts Only") Then
            'SPF FINGERJOINTS FRAME
            If (CC_IsHeritage And CC_IsTiltTurn) Or CC_IsExteriorDoor Or CC_IsFoldingDoorOrWindow Or CC_IsCasement Or CC_IsAwning Or CC_IsCasementAwningPicture Or CC_IsCasementAwningTransom Or CC_IsFrenchCasement Or CC_IsCasementBay Or CC_IsCasementBow Or CC_IsDoubleSingleHungTransom Or CC_IsSwingingDoorTransom Or CC_IsSlidingDoorTransom Or CC_IsDoubleSingleHungStudio Or CC_IsTiltTurn Or CC_IsSlidingDoor Then
                FingerjointFrame.Visible = True
            ElseIf (CC_IsExteriorDoor Or CC_IsFoldingDoorOrWindow) _
            And Not (CC_IsUltra And FrameOperation = "Outswing") _
            And Not (UnitSash = "Fiberglass") Then
                FingerjointFrame.Visible = True
            ElseIf CC_IsPivotDoor And Not CC_IsVistaLuxeAL Then
                FingerjointFrame.Visible = True
            End If
        End If
        ' Independent of the piece kind: a fiberglass sash with Leave All Pine or Visible Interior
        ' opens the frame question.
        If UnitSash = "Fiberglass" And (FingerjointSashAnswer = "Leave All Pine" Or FingerjointSashAnswer = "Visible Interior") Then
            FingerjointFrame.Visible = True
        End If
        ' A Pine saddle opens the saddle question with only No offered, unless the panel style
        ' contains FEW, FW or FLW; Contains is a substring test, so any style text holding one of
        ' those sequences blocks it.
        If SaddleFrameMaterial = "Pine" And Not (PanelStyle.Contains("FEW") Or PanelStyle.Contains("FW") Or PanelStyle.Contains("FLW")) Then
            FingerjointSaddle.Visible = True
            Call FingerjointSaddle.HideAllAnswers()
            FingerjointSaddle.Answers("No").Visible = True
        End If

        ' Head jamb needs the specify answer, a frame-bearing piece kind, a slider, hung or pocket
        ' unit, a model other than Old World Classic and no radius head. Example: a pocket window
        ' with a radius head fails the last test and stays closed.
        If FingerjointAnswer = "Specify Fingerjoint Options" _
            AndAlso ((WhichPiece = "Complete Unit" Or WhichPiece = "Mull Kit" Or WhichPiece = "Frame Only" Or WhichPiece = "Parts Only") _
            AndAlso (CC_IsDoubleSlider Or CC_IsTripleSlider Or CC_IsDoubleHung Or CC_IsSingleHung Or CC_IsDoubleSingleHungStudio Or CC_IsDoubleHungBay Or CC_IsSingleHungBay Or CC_IsPocketWindow)) _
            AndAlso Model <> "Old World Classic" _
            AndAlso Not NoRadiusHeadFingerjoint Then
            FingerjointHeadJamb.Visible = True

        End If
        ' Side jamb and sill always open together, with the same piece kinds and Old World Classic
        ' exclusion as the head jamb, but for folding, sliding-door, casement and double-hung
        ' units.
        If FingerjointAnswer = "Specify Fingerjoint Options" _
        AndAlso ((WhichPiece = "Complete Unit" Or WhichPiece = "Mull Kit" Or WhichPiece = "Frame Only" Or WhichPiece = "Parts Only") _
        AndAlso (CC_IsFoldingDoorOrWindow Or CC_IsSlidingDoor Or CC_IsCasement Or CC_IsDoubleHung)) _
        AndAlso Model <> "Old World Classic" Then
            FingerjointSideJamb.Visible = True
            FingerjointSill.Visible = True
        End If
        If FingerjointAnswer = "Specify Fingerjoint Options" _
        AndAlso ((WhichPiece = "Complete Unit" Or WhichPiece = "Mull Kit" Or WhichPiece = "Frame Only" Or WhichPiece = "Parts Only") _
        AndAlso (CC_IsDoubleHung Or CC_IsSingleHung Or CC_IsDoubleSingleHungStudio Or CC_IsDoubleSingleHungTransom Or CC_IsPocketWindow Or CC_IsFoldingDoorOrWindow Or CC_IsSlidingDoor) _
        AndAlso Not CC_IsUltra) Then
            ' Blindstop is limited to non-Ultra hung, studio, transom, pocket, folding and
            ' sliding-door units.
            FingerjointBlindstop.Visible = True
        End If
        ' Unlike the neighbouring blocks, Mull Kit is not among the piece kinds here, so a mull
        ' kit never opens the outside filler question.
        If FingerjointAnswer = "Specify Fingerjoint Options" _
       AndAlso (WhichPiece = "Complete Unit" Or WhichPiece = "Frame Only" Or WhichPiece = "Parts Only") _
       AndAlso (CC_IsDoubleSingleHungTransom And Not CC_IsUltra) Then

            FingerjointOutsideFiller.Visible = True
        End If
        ' And binds tighter than Or, so the first test reads: specify answer, or a fiberglass sash
        ' whose sash answer is anything but visible interior and exterior. The casing must also be
        ' named (not none, custom or empty), the unit must be component parts and its shape must
        ' not be one of those listed.
        If (FingerjointAnswer = "Specify Fingerjoint Options" Or _
            UnitSash = "Fiberglass" And FingerjointSashAnswer <> "Visible Interior and Exterior") _
            AndAlso (WhichPiece = "Complete Unit" Or WhichPiece = "Mull Kit" Or WhichPiece = "Frame Only" Or WhichPiece = "Parts Only") _
            AndAlso ExteriorCasing <> "No Casing" And ExteriorCasing <> "Custom Casing" And ExteriorCasing <> "" _
            AndAlso CC_IsComponentParts And Not (SourceWindow.Shape = WindowTypes.TBD Or SourceWindow.Shape = WindowTypes.TRAPEZOID Or SourceWindow.Shape = WindowTypes.RECTANGLE Or SourceWindow.Shape = WindowTypes.PA Or SourceWindow.Shape = WindowTypes.ASYMMETRICAL Or SourceWindow.Shape = WindowTypes.FSA) Then
            FingerjointCasing.Visible = True
        End If
        ' Second path to the casing question, for exterior-casing component parts. Example:
        ' WhichPiece "Sill" with Casing4Sides "True" opens it here; "Sill" with any other
        ' Casing4Sides value does not and falls to the sill nosing check below, which tests the
        ' opposite condition.
        If FingerjointAnswer = "Specify Fingerjoint Options" Then
            If CC_IsComponentPartsExtCasing AndAlso (WhichPiece <> "Sill" Or WhichPiece = "Sill" And Casing4Sides = "True") _
            AndAlso (ExteriorCasing <> "No Casing" And ExteriorCasing <> "Custom Casing" And ExteriorCasing <> "") _
            And CC_IsComponentParts Then
                FingerjointCasing.Visible = True
            End If
        End If
        ' Sill nosing follows the casing pattern: a named nosing option on a frame-bearing piece,
        ' or, for exterior-casing parts, a Sill or Complete Set piece whose casing does not run on
        ' all four sides.
        If FingerjointAnswer = "Specify Fingerjoint Options" Then
            If (WhichPiece = "Complete Unit" Or WhichPiece = "Mull Kit" Or WhichPiece = "Frame Only" Or WhichPiece = "Parts Only") _
            AndAlso (SillNosingOption <> "No Sill Nosing" And SillNosingOption <> "Custom Sill Nosing" And SillNosingOption <> "") _
            AndAlso CC_IsComponentParts Then
                FingerjointSillNosing.Visible = True
            End If
            If FingerjointAnswer = "Specify Fingerjoint Options" Then
                If CC_IsComponentPartsExtCasing AndAlso ((WhichPiece = "Sill" Or WhichPiece = "Complete Set") And Casing4Sides <> "True") _
                AndAlso (SillNosingOption <> "No Sill Nosing" And SillNosingOption <> "Custom Sill Nosing" And SillNosingOption <> "") _
                AndAlso CC_IsComponentParts Then
                    FingerjointSillNosing.Visible = True
                End If
            End If

            ' A K-Kron2 or Painted exterior finish cuts sill nosing down to No unless the old
            ' pricing flag is set, whether or not the nosing question was opened just above.
            If (ExteriorFrameFinish = "K-Kron2" Or ExteriorFrameFinish = "Painted") And Not CC_Old2011PricingUser Then
                If FingerjointSillNosing.Answers("No") IsNot Nothing Then
                    Call FingerjointSillNosing.HideAllAnswers()
                    FingerjointSillNosing.Answers("No").Visible = True
                End If
            End If
        End If
        ' Exterior mull casing opens for component parts joined to a non-visual mull, outside the
        ' transom, bay and double-hung bay types, and only when a ParentCommon exists; a
        ' component-parts sliding door with a panels-wide value of 3 that is not lift and slide
        ' also opens it.
        If FingerjointAnswer = "Specify Fingerjoint Options" Then
            If SourceWindow.ParentCommon IsNot Nothing Then
                If CC_IsConnectedToNonVisualMull And CC_IsComponentParts And Not (CC_IsCasementAwningTransom Or CC_IsCasementBay Or CC_IsDoubleHungBay) Then
                    FingerjointExteriorMullCasing.Visible = True
                End If
            End If
            If CC_IsSlidingDoor And numHorizontalParts = 3 And Not CC_IsLiftandSlide And CC_IsComponentParts Then
                FingerjointExteriorMullCasing.Visible = True
            End If
        End If
        ' Screen post is for triple sliders only and stays closed when the screen answer is No
        ' Screen - No Prep.
        If FingerjointAnswer = "Specify Fingerjoint Options" Then
            If (WhichPiece = "Complete Unit" Or WhichPiece = "Mull Kit" Or WhichPiece = "Frame Only" Or WhichPiece = "Parts Only") _
            AndAlso CC_IsTripleSlider AndAlso Screen <> "No Screen - No Prep" Then
                FingerjointScreenPost.Visible = True
            End If
        End If
        ' Visible-parts answer: this is one ElseIf chain, so only the first matching unit family
        ' acts; it calls HideAllAnswers on one sub-question and also hides that question's No
        ' answer, after confirming No exists. Families listed in several branches are handled only
        ' by the first.
        If FingerjointAnswer = "Entire Unit No Fingerjoints (visible parts)" Then
            ' And binds tighter than Or, so the Extruded sash test applies only to the casement
            ' and awning group; the studio, transom, French, inswing, bay, bow and non-direct-set
            ' tilt-turn units match whatever their sash.
            If (CC_IsCasement Or CC_IsAwning Or CC_IsCasementAwningPicture Or CC_IsCasementAwningTransom) And UnitSash <> "Extruded" Or CC_IsDoubleSingleHungStudio Or CC_IsDoubleSingleHungTransom Or CC_IsSwingingDoorTransom Or CC_IsSlidingDoorTransom Or CC_IsFrenchCasement Or CC_IsInswingCasement Or CC_IsInswingFrenchCasement Or CC_IsDoubleHungBay Or CC_IsCasementBay Or CC_IsCasementBow Or (CC_IsTiltTurn And Not CC_IsDirectSet) Then
                If FingerjointSash.Answers("No") IsNot Nothing Then
                    Call FingerjointSash.HideAllAnswers()
                    FingerjointSash.Answers("No").Visible = False
                End If
            ElseIf (CC_IsCasement Or CC_IsAwning Or CC_IsCasementAwningPicture Or CC_IsCasementAwningTransom Or CC_IsCasementBay Or CC_IsCasementBow) And CC_IsHeritage Or CC_IsSlidingDoor And Not CC_IsUltra Or CC_IsDoubleSingleHungStudio Or (CC_IsFrenchCasement Or CC_IsInswingCasement Or CC_IsInswingFrenchCasement) And CC_IsHeritage Or CC_IsSlidingDoorTransom Or CC_IsSwingingDoorTransom Or CC_IsTiltTurn Then
                If FingerjointFrame.Answers("No") IsNot Nothing Then
                    Call FingerjointFrame.HideAllAnswers()
                    FingerjointFrame.Answers("No").Visible = False
                End If
            ElseIf (CC_IsExteriorDoor Or CC_IsFoldingDoorOrWindow) _
            AndAlso Not (CC_IsUltra And FrameOperation = "Outswing") Then
                If FingerjointFrame.Answers("No") IsNot Nothing Then
                    Call FingerjointFrame.HideAllAnswers()
                    FingerjointFrame.Answers("No").Visible = False
                End If
            ElseIf CC_IsDoubleHung Or CC_IsSingleHung Or CC_IsDoubleSingleHungStudio Or CC_IsTripleSlider Or CC_IsPivotDoor Or CC_IsPocketWindow Then
                ' Within hung, slider, pivot and pocket units a radius head clears the head jamb
                ' answers and a non-Ultra unit clears the side jamb answers; an Ultra unit without
                ' a radius head falls to the later branches.
                If NoRadiusHeadFingerjoint Then
                    If FingerjointHeadJamb.Answers("No") IsNot Nothing Then
                        Call FingerjointHeadJamb.HideAllAnswers()
                        FingerjointHeadJamb.Answers("No").Visible = False
                    End If
                ElseIf Not CC_IsUltra Then
                    If FingerjointSideJamb.Answers("No") IsNot Nothing Then
                        Call FingerjointSideJamb.HideAllAnswers()
                        FingerjointSideJamb.Answers("No").Visible = False
                    End If
                ElseIf (CC_IsDoubleHung Or CC_IsSingleHung Or CC_IsDoubleSingleHungStudio Or CC_IsTripleSlider Or CC_IsPivotDoor Or CC_IsPocketWindow) _
                AndAlso Not CC_IsUltra Then
                    If FingerjointSill.Answers("No") IsNot Nothing Then
                        FingerjointSill.Answers("No").Visible = False
                    End If
                ElseIf CC_IsDoubleSingleHungTransom AndAlso (CC_IsDoubleHung Or CC_IsSingleHung) Then
                    If FingerjointFrame.Answers("No") IsNot Nothing Then
                        Call FingerjointFrame.HideAllAnswers()
                        FingerjointFrame.Answers("No").Visible = False
                    End If
                End If
            ElseIf ((CC_IsDoubleSingleHungStudio Or CC_IsDoubleSingleHungTransom) Or (CC_IsDoubleHung Or CC_IsSingleHung) Or CC_IsTripleSlider Or CC_IsDoubleSlider) _
            And Not CC_IsUltra Then
                If FingerjointBlindstop.Answers("No") IsNot Nothing Then
                    Call FingerjointBlindstop.HideAllAnswers()
                    FingerjointBlindstop.Answers("No").Visible = False
                End If
            ElseIf CC_IsDoubleSingleHungTransom AndAlso Not CC_IsUltra Then
                If FingerjointOutsideFiller.Answers("No") IsNot Nothing Then
                    Call FingerjointOutsideFiller.HideAllAnswers()
                    FingerjointOutsideFiller.Answers("No").Visible = False
                End If
            ElseIf CC_IsExteriorDoor Or CC_IsSlidingDoor Or CC_IsFoldingDoorOrWindow Then
                If FingerjointStiles.Answers("No") IsNot Nothing Then
                    Call FingerjointStiles.HideAllAnswers()
                    FingerjointStiles.Answers("No").Visible = False
                End If
            ElseIf ExteriorCasing <> "No Casing" And ExteriorCasing <> "Custom Casing" _
            AndAlso CC_IsComponentParts Then  'if exterior casing is specified = standard
                If FingerjointCasing.Answers("No") IsNot Nothing Then
                    Call FingerjointCasing.HideAllAnswers()
                    FingerjointCasing.Answers("No").Visible = False
                End If
            ElseIf SillNosingOption <> "No Sill Nosing" And SillNosingOption <> "Custom Sill Nosing" _
            AndAlso CC_IsComponentParts Then
                If FingerjointSillNosing.Answers("No") IsNot Nothing Then
                    Call FingerjointSillNosing.HideAllAnswers()
                    FingerjointSillNosing.Answers("No").Visible = False
                End If
            ElseIf CC_IsComponentParts AndAlso (Not CC_IsCasementAwningTransom And Not CC_IsCasementBay And Not CC_IsDoubleHungBay) _
                AndAlso Not (SourceWindow.ParentCommon Is Nothing) Then

                ' Mull casing is cleared only for component parts with a ParentCommon that are
                ' connected to a non-visual mull, matching the test that opens that question
                ' above.
                If CC_IsConnectedToNonVisualMull Then
                    If FingerjointExteriorMullCasing.Answers("No") IsNot Nothing Then
                        Call FingerjointExteriorMullCasing.HideAllAnswers()
                        FingerjointExteriorMullCasing.Answers("No").Visible = False
                    End If
                End If
            End If
        End If

        ' A Specify sash answer together with the specify main answer lets each species check
        ' below replace a sub-question's answers with No alone; these run last, so they override
        ' any answer list set above.
        If FingerjointSashAnswer = "Specify" And FingerjointAnswer = "Specify Fingerjoint Options" Then
            ' Contains is a substring test, so a species such as "Pine Exterior" counts as pine
            ' and keeps the sash answers; exterior doors are exempt.
            If Not SashFingerjoints.Contains("Pine") AndAlso Not CC_IsExteriorDoor Then
                'STILL SHOULD BE SPF
                Call FingerjointSash.HideAllAnswers()
                FingerjointSash.Answers.SetVisible(True, "No")
            End If
            ' Stiles depend on hinging. Example: species "Pine Exterior" leaves outswing stiles
            ' alone but limits inswing stiles to No; plain "Pine" leaves both alone; a species
            ' without Pine limits both; any other hinging value leaves them alone.
            If Not SashFingerjoints.Contains("Pine Exterior") _
            And SashFingerjoints <> "Pine" _
            And Hinging = "Outswing" Then
                'STILL SHOULD BE SPF
                Call FingerjointStiles.HideAllAnswers()
                FingerjointStiles.Answers.SetVisible(True, "No")
            End If
            If (Not SashFingerjoints.Contains("Pine") Or SashFingerjoints.Contains("Pine Exterior")) _
            And Hinging = "Inswing" Then
                'STILL SHOULD BE SPF
                Call FingerjointStiles.HideAllAnswers()
                FingerjointStiles.Answers.SetVisible(True, "No")
            End If

            ' Frame answers drop to No only when the frame species contains no Pine at all.
            If Not FrameFingerjoints.Contains("Pine") Then
                Call FingerjointFrame.HideAllAnswers()
                FingerjointFrame.Answers.SetVisible(True, "No")
            End If

            ' For component parts, an exterior casing and accessories species without Pine limits
            ' casing, mull casing and sill nosing to No together.
            If CC_IsComponentParts AndAlso Not ExteriorCasingAccessoriesSpec.Contains("Pine") Then
                Call FingerjointCasing.HideAllAnswers()
                FingerjointCasing.Answers.SetVisible(True, "No")
                Call FingerjointExteriorMullCasing.HideAllAnswers()
                FingerjointExteriorMullCasing.Answers.SetVisible(True, "No")
                Call FingerjointSillNosing.HideAllAnswers()
                FingerjointSillNosing.Answers.SetVisible(True, "No")
            End If

        End If



        ' Each of the fourteen question parameters is validated once, after every visibility and
        ' answer change above has been made, with the main question first.
        ValidateCurrentQuestion(Fingerjoints, Nothing)
        ValidateCurrentQuestion(FingerjointFrame, Nothing)
        ValidateCurrentQuestion(FingerjointSash, Nothing)
        ValidateCurrentQuestion(FingerjointCasing, Nothing)
        ValidateCurrentQuestion(FingerjointStiles, Nothing)
        ValidateCurrentQuestion(FingerjointSaddle, Nothing)
        ValidateCurrentQuestion(FingerjointHeadJamb, Nothing)
        ValidateCurrentQuestion(FingerjointSideJamb, Nothing)
        ValidateCurrentQuestion(FingerjointSill, Nothing)
        ValidateCurrentQuestion(FingerjointBlindstop, Nothing)
        ValidateCurrentQuestion(FingerjointOutsideFiller, Nothing)
        ValidateCurrentQuestion(FingerjointSillNosing, Nothing)
        ValidateCurrentQuestion(FingerjointExteriorMullCasing, Nothing)
        ValidateCurrentQuestion(FingerjointScreenPost, Nothing)
    End Sub


End Class
