' Derives two lookup keys from the unit's flags and current answers, one for glass and one for
' spacers, and uses them to choose which answers of the Glass, Glass Spacer and Other Glass
' questions are visible through attribute lookups in tables "97" and "100". The steps run in a
' fixed order: read flags and answers, choose the glass key, optionally map translated glass
' answers, filter Glass, choose the spacer key, filter Glass Spacer, apply whole-question hides
' and overrides, validate, and finally filter Other Glass. One GlassType variable carries both
' keys in turn, so the glass key is saved before the spacer key overwrites it and is restored for
' the Other Glass pass. Later blocks override earlier ones, so moving a block changes which rule
' wins.
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.VSALibrary

Partial Public Class WindowQuestionFiltering_Glass
    Inherits WeltaRia.VSAPKLibrary

#Region "Glass Filtering"

    ''' <summary>
    ''' This works out glass and spacer lookup keys for the unit, filters the Glass, Glass Spacer
    ''' and Other Glass answers from those keys, applies unit-specific hides and corrections, and
    ''' then validates all three. Any of the three questions may be Nothing.
    ''' </summary>
    Private Sub FilterGlassOptions(ByVal SourceWindow As AWindow, ByRef Glass As Question, ByRef GlassSpacer As Question, ByRef OtherGlass As Question)
        ' Most flags and answers are read from the top-level window. A few (4500 fixed, new K door
        ' panels, call dimensions, series, translate and preserve checks, glass pieces) use
        ' SourceWindow itself.
        Dim w As Window = SourceWindow
        ' The loop stops at the first window with no parent, so when SourceWindow has no parent, w
        ' is SourceWindow itself.
        While w.ParentWindow IsNot Nothing
            w = w.ParentWindow
        End While

        ' ExcludedAnswers is later passed to ValidateInternalAnswers with Glass, and
        ' IncludedAnswers with GlassSpacer. IncludedAnswers can hold a name twice, for example
        ' "Champagne" when a unit is both Vivante and Forgent or FSC.
        Dim ExcludedAnswers As New List(Of String)
        Dim IncludedAnswers As New List(Of String)

        Dim IsPocketWindow As Boolean = CC_IsPocketWindow(w)
        Dim IsDoubleHung As Boolean = CC_IsDoubleHung(w)
        Dim IsSingleHung As Boolean = CC_IsSingleHung(w)
        Dim IsDoubleHungBay As Boolean = CC_IsDoubleHungBay(w)
        Dim IsSingleHungBay As Boolean = CC_IsSingleHungBay(w)
        Dim IsSingleSlider As Boolean = CC_IsSingleSlider(w)
        Dim IsInteriorDoor As Boolean = CC_IsInteriorDoor(w)
        Dim IsLiftandSlide As Boolean = CC_IsLiftandSlide(w)
        Dim IsMultiSlide As Boolean = CC_IsMultiSlide(w)
        Dim IsVinyl As Boolean = CC_IsVinyl(w)
        Dim IsVistaLuxe As Boolean = CC_IsVistaLuxe(w)
        Dim IsVistaLuxeAL As Boolean = CC_IsVistaLuxeAL(w)
        Dim Is4500 As Boolean = CC_Is4500(w)
        Dim Is4500Fixed As Boolean = CC_Is4500Fixed(SourceWindow)

        Dim IsLatitude As Boolean = False
        Dim IsWindQuest As Boolean = False
        Dim IsForgent As Boolean = False
        Dim IsAdvantage As Boolean = False
        Dim IsClassic As Boolean = False
        Dim IsExterior As Boolean = CC_IsExteriorDoor(w)
        Dim IsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(w)
        Dim IsSwingDoorTransom As Boolean = CC_IsSwingingDoorTransom(w)
        Dim IsDoor As Boolean = CC_IsDoor(w)
        Dim IsDoubleSingleHungStudio As Boolean = CC_IsDoubleSingleHungStudio(w)
        Dim IsTriple As Boolean = CC_IsTripleGlazed(w)
        Dim IsUltra As Boolean = CC_IsUltra(w)
        Dim IsHeritage As Boolean = CC_IsHeritage(w)
        Dim IsVivante As Boolean = CC_IsVivante(w)
        Dim UnitNotAvailableWithGlass As Boolean = CC_UnitNotAvailableWithGlass(w)
        Dim IsBay As Boolean = CC_IsBay(w)
        Dim IsCustomUnit As Boolean = CC_IsCustomUnit(w)
        Dim IsOtherShape As Boolean = CC_IsOtherShape(w)
        Dim IsStandAloneComponentPartsGlass As Boolean = CC_IsStandAloneComponentPartsGlass(w)
        Dim IsPhase2 As Boolean = CC_IsPhase2(w)
        Dim IsInternal As Boolean = CC_IsInternal(w)
        Dim IsDevUser As Boolean = CC_IsUserOnDevServer(w)
        Dim IsCasement As Boolean = CC_IsCasementProduct(w)
        Dim IsVLDS As Boolean = CC_IsVistaLuxeDirectSet(w)
        Dim IsComponentPartsGlazingBead As Boolean = CC_IsComponentPartsGlazingBead(w)
        Dim IsComponentPartsPDLKit As Boolean = CC_IsComponentPartsPDLKit(w)
        Dim IsComponentPartsStops As Boolean = CC_IsComponentPartsStops(w)
        Dim IsComponentPartsOperatorCover As Boolean = CC_IsComponentPartsOperatorCover(w)
        Dim IsNewKDoorPanels As Boolean = CC_IsNewKDoorPanels(SourceWindow)
        Dim IsComponentPartsSaddle As Boolean = CC_IsComponentPartsSaddle(w)
        Dim IsCornerSection As Boolean = CC_IsCornerSection(w)
        Dim IsFSCExteriorDoor As Boolean = CC_IsFSCExteriorDoor(w)
        Dim IsFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(w)
        Dim IsFSCSwingingDoorTransom As Boolean = CC_IsFSCSwingingDoorTransom(w)
        Dim IsFSCSlidingDoorTransom As Boolean = CC_IsFSCSlidingDoorTransom(w)
        Dim IsFieldService As Boolean = CC_IsFieldService(w)
        Dim IsMiteredCornerWithoutPost As Boolean = CC_IsMiteredCornerWithoutPost(w)
        Dim IsBoxedCornerPost As Boolean = CC_IsBoxedCornerPost(w)
        Dim IsCGImyQ As Boolean = CC_IsCGImyQ(w)
        Dim IsBay4000 As Object = False
        Dim IsImpact As Boolean = False
        Dim GlassType As String = ""
        Dim MyAttributes As String = ""
        ' Each value is the current backend value of a question in the named group on the
        ' top-level window. The trailing flag is False only for Replacement Item and Nominal Size.
        Dim ProductType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Model", True)
        Dim UnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Unit Type", True)
        Dim ReplacementItem As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Replacement Item", False)
        Dim SubUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Sub Unit Type", True)
        Dim PerformanceLevel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Performance", "Performance", True)
        Dim PanelType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Panel Type", True)
        Dim PanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Panel Style", True)
        Dim szNominalSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Nominal Size", False)
        Dim UnitPackage As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Unit Package", True)
        Dim GlassProduct As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Glass", "Glass Thickness", True)
        Dim GlassCurr As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Glass", "Glass", True)
        Dim GlassSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Glass", "Glass Size", True)
        Dim GlassTypeValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Glass", "Glass Type", True)
        Dim PanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Panel Thickness", True)
        Dim SashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Sash Material", True)
        Dim PTACLouver As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "PTAC", "PTAC Louver", True)
        Dim numglass = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Item Information", "Number of Pieces of Glass Required", True)
        ' numGlassvalue is used only by the two visibility rules near the end, where 0 hides Glass
        ' and Glass Spacer for custom or other-shape units.
        Dim numGlassvalue As Single = Frac2Num(numglass)
        Dim FrameStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Frame Style", True)

        ' Field service units use Replacement Item in place of Unit Type for the dropdown-based
        ' rules below.
        Dim UnitTypeDropdown As String = UnitType
        If IsFieldService Then
            UnitTypeDropdown = ReplacementItem
        End If

        ' Call Width and Call Height stay "" when the dimension or its answer is missing. They
        ' matter only in the ALL044 test, where either one being "Custom" sends a "6-6
        ' (Remod)x6-11 (Remod)" vinyl unit to ALL044 instead of ALL050.
        Dim CallWidth As String = ""
        If SourceWindow.Dimensions("Call Width") IsNot Nothing AndAlso SourceWindow.Dimensions("Call Width").CurrentAnswer IsNot Nothing Then
            CallWidth = SourceWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
        End If
        Dim CallHeight As String = ""
        If SourceWindow.Dimensions("Call Height") IsNot Nothing AndAlso SourceWindow.Dimensions("Call Height").CurrentAnswer IsNot Nothing Then
            CallHeight = SourceWindow.Dimensions("Call Height").CurrentAnswer.DisplayName
        End If

        ' An impact unit skips ALL044 and ALL050, can never get the "FS" override, and always ends
        ' with spacer key GS2 unless it has the Mountain Air package.
        If CC_IsImpact(w) Then
            IsImpact = True
        End If
        ' Only the first series matched is flagged. Contains is case-sensitive.
        If SourceWindow.SeriesName.ToString.Contains("Latitude") Then
            IsLatitude = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Windquest") Then
            IsWindQuest = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Forgent") Then
            IsForgent = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Advantage") Then
            IsAdvantage = True
        ElseIf SourceWindow.SeriesName.ToString.Contains("Classic") Then
            IsClassic = True
        End If
        ' VB's And binds tighter than Or, so the Ultra/Heritage, studio and bay tests attach only
        ' to the Sterling term. Or and And here also evaluate every operand. Setting "N/A" makes
        ' every later GlassProduct comparison false, so the glass-type chain below can match only
        ' branches that ignore GlassProduct or accept that value.
        If Not ((ProductType.Contains("Majesta") Or ProductType.Contains("EP Crank Out") Or ProductType.Contains("XL Crank Out") Or ProductType.Contains("Sterling") And (IsUltra Or IsHeritage) And Not IsDoubleSingleHungStudio And Not IsBay) _
      Or ((IsExterior Or IsFoldingDoorOrWindow) And PanelThickness = "2 1/4""" And IsPhase2) _
      Or (Not (IsLatitude And Not IsExterior And IsPhase2) And (UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or UnitType = "Sash Only" Or UnitType = "Glass Only"))) _
      And Not IsCustomUnit And Not IsOtherShape And Not IsStandAloneComponentPartsGlass _
      And Not ((IsDoubleHung Or IsSingleHung) And UnitType = "Frame Only") Then
            ' The outer Not covers only the three bracketed cases, so the value becomes "N/A" when
            ' none of them holds and the unit is not custom, other shape, stand-alone glass or a
            ' hung Frame Only unit. For example, a non-custom Screen Only unit that is neither
            ' Majesta, crank-out nor a matching Sterling, and not a Phase 2 2 1/4" exterior or
            ' folding unit, gets "N/A". A Complete Unit keeps its value unless it is a Latitude
            ' non-exterior Phase 2 unit that neither of the other cases matches.
            GlassProduct = "N/A"
        End If

        ' This applies only to a Traditional hung unit with exactly two pieces of glass, each
        ' exactly 36 wide and 42 high.
        If (SourceWindow.glass).Count = 2 And (IsDoubleHung Or IsSingleHung) And ProductType = "Traditional" Then

            ' Only the first piece's width is read; the second piece is checked for height alone.
            Dim iglassWidth As Single = SourceWindow.glass(0).Width
            Dim iglassHeight1 As Single = SourceWindow.glass(0).Height
            Dim iglassHeight2 As Single = SourceWindow.glass(1).Height
            If iglassWidth = 36 And iglassHeight1 = 42 And iglassHeight2 = 42 Then
                ' True here removes the ALL043 and first ALL046 branches below and makes SGL
                ' reachable whatever GlassProduct is, though earlier branches such as ALL052 for
                ' non-vinyl double glazing still match first.
                IsBay4000 = True
            End If
        End If

        ' The chain keeps the first match, so order decides ties. An Ultra and VistaLuxe corner
        ' multi-slide unit with GlassProduct "" takes CRNDBL, since that branch comes before both
        ' triple corner branches. Any corner section that misses the three multi-slide branches
        ' gets INS.
        If IsMiteredCornerWithoutPost Then
            GlassType = "No Glass"
        ElseIf (IsUltra Or IsVistaLuxe) And IsCornerSection And IsMultiSlide And (GlassProduct = "Double Glazed" Or GlassProduct = "") Then
            GlassType = "CRNDBL"
        ElseIf IsUltra And IsCornerSection And IsMultiSlide And (GlassProduct = "Triple Glazed" Or GlassProduct = "") Then
            GlassType = "CRNTPL"
        ElseIf IsVistaLuxe And IsCornerSection And IsMultiSlide And (GlassProduct = "Triple Glazed" Or GlassProduct = "") Then
            GlassType = "CRNVLTPL"
        ElseIf IsCornerSection Then
            GlassType = "INS"
        ElseIf (IsVLDS Or IsStandAloneComponentPartsGlass) And GlassProduct = "Double Glazed" And CC_Is118ThickDBL(w) Then
            GlassType = "VL118"
        ElseIf IsVistaLuxe And GlassProduct = "Double Glazed" Then
            GlassType = "VL"
        ElseIf IsVistaLuxe And GlassProduct = "Triple Glazed" Then
            GlassType = "VLTPL"
        ElseIf (Not IsVinyl And Not IsClassic And SashMaterial <> "Fiberglass" And Not IsBay4000 And ProductType <> "Craftsman" And Not IsAdvantage And Not IsLiftandSlide And Not IsPocketWindow And Not IsTriple And Not GlassProduct = "Single Glazed" And Not GlassProduct = "No Glass" And Not (GlassProduct = "Double Glazed" And Not IsVinyl) And Not IsCustomUnit And Not IsOtherShape And Not IsStandAloneComponentPartsGlass) Then
            GlassType = "ALL043"
        ElseIf (Not IsVinyl And Not IsClassic And Not IsBay4000 And ProductType <> "Craftsman" And Not IsAdvantage And Not IsLiftandSlide And Not IsPocketWindow And Not GlassProduct = "Triple Glazed" And Not GlassProduct = "Single Glazed" And Not GlassProduct = "No Glass" And Not (GlassProduct = "Double Glazed" And Not IsVinyl) And Not IsCustomUnit And Not IsOtherShape And Not IsStandAloneComponentPartsGlass) Then
            GlassType = "ALL046"
        ElseIf ProductType = "Fiberglass" Or ((IsCustomUnit Or IsOtherShape Or IsStandAloneComponentPartsGlass) And GlassProduct = "Double Glazed") Then
            GlassType = "ALL046"
        ElseIf GlassProduct = "Double Glazed" And Not IsVinyl Then
            GlassType = "ALL052"
        ElseIf IsClassic Then
            GlassType = "ALL045"
        ElseIf IsVinyl And Not Is4500 And (IsExterior Or IsSwingDoorTransom) And Not GlassProduct = "Single Glazed" And Not GlassProduct = "No Glass" Then
            GlassType = "ALL051"
        ElseIf IsVinyl And Not IsImpact And (szNominalSize <> "6-6 (Remod)x6-11 (Remod)" Or CallWidth = "Custom" Or CallHeight = "Custom") And Not GlassProduct = "Triple Glazed" And Not GlassProduct = "Single Glazed" And Not GlassProduct = "No Glass" Then
            GlassType = "ALL044"
        ElseIf IsVinyl And Not IsImpact And szNominalSize = "6-6 (Remod)x6-11 (Remod)" And Not GlassProduct = "Triple Glazed" And Not GlassProduct = "Single Glazed" And Not GlassProduct = "No Glass" Then
            GlassType = "ALL050"
        ElseIf IsVinyl And Not PerformanceLevel.Contains("Energy Performance") And Not GlassProduct = "Triple Glazed" And Not GlassProduct = "Single Glazed" And Not GlassProduct = "No Glass" Then
            GlassType = "ALL048"
        ElseIf IsLiftandSlide And GlassProduct = "Double Glazed" Then
            GlassType = "ALL046"
        ElseIf IsLiftandSlide And GlassProduct = "Triple Glazed" Then
            GlassType = "L&S"
        ElseIf IsPocketWindow Or ProductType = "Craftsman" Then
            GlassType = "ALL049"
        ElseIf IsVinyl And (PerformanceLevel.Contains("Energy Performance") Or GlassProduct = "Triple Glazed") Then
            GlassType = "EP1"
        ElseIf GlassProduct = "Triple Glazed" And Not IsCustomUnit And Not IsOtherShape And Not IsStandAloneComponentPartsGlass Then
            GlassType = "EP2"
        ElseIf GlassProduct = "Triple Glazed" And (IsCustomUnit Or IsOtherShape Or IsStandAloneComponentPartsGlass) Then
            GlassType = "ALLTPL"
        ElseIf GlassProduct = "Double Glazed" Then
            GlassType = "EP4"
        ElseIf IsBay4000 Or (IsInteriorDoor And Not UnitNotAvailableWithGlass) Or GlassProduct = "Single Glazed" Then
            GlassType = "SGL"
        ElseIf GlassProduct = "No Glass" And (ProductType = "EP Crank Out" Or ProductType = "Match EP Crank Out Profile" Or ProductType = "XL Crank Out" Or ProductType = "Match XL Crank Out Profile") Then
            GlassType = "NOVL1"
        ElseIf GlassProduct = "No Glass" And PanelThickness = "2 1/4""" Then
            GlassType = "NO1"
        ElseIf GlassProduct = "No Glass" Then
            GlassType = "NO"
        End If
        ' By precedence this reads ((Forgent or FSC sliding) And Double Glazed) Or FSC exterior Or
        ' FSC swinging transom. It overrides whatever key the chain above chose.
        If Not IsImpact And ((IsForgent Or IsFSCSlidingDoor Or IsFSCSlidingDoorTransom) And GlassProduct = "Double Glazed" Or IsFSCExteriorDoor Or IsFSCSwingingDoorTransom) And Not IsCornerSection Then
            GlassType = "FS"
        End If
        ' Package units override every earlier glass key, including "FS".
        If UnitPackage = "Mountain Air Package" Then
            GlassType = "MTN AIR"
        ElseIf UnitPackage = "Improved Energy Package" Then
            If GlassProduct = "Triple Glazed" Then
                GlassType = "IE-TPL"
            Else
                GlassType = "IE"
            End If
        End If

        Dim GlassCur As String
        ' The target answer's Visible is tested before HideAllAnswers and the table "97" pass
        ' below, so the test sees visibility as left by earlier runs rather than by this call's
        ' filtering.
        If QATranslate_IsTranslateAllowed(SourceWindow, 28) AndAlso (Glass IsNot Nothing AndAlso Glass.CurrentAnswer IsNot Nothing) Then
            ' Each of the four named H-K answers maps to one Solar answer. If that answer is
            ' missing or hidden, the current answer is left unchanged.
            Select Case Glass.CurrentAnswer.BackendName
                Case "H-K LoE 270 surface #2/LoE 180 surface #5"
                    If (Glass.Answers.Item("Solar Low-E") IsNot Nothing AndAlso Glass.Answers("Solar Low-E").Visible = True) Then
                        Glass.CurrentAnswer = Glass.Answers("Solar Low-E")
                        Glass.AnsweredBy = AnsweredBy.System
                    End If
                Case "H-K LoE 366 surface #2/LoE 180 surface #5"
                    If (Glass.Answers.Item("Solar Control Low-E") IsNot Nothing AndAlso Glass.Answers("Solar Control Low-E").Visible = True) Then
                        Glass.CurrentAnswer = Glass.Answers("Solar Control Low-E")
                        Glass.AnsweredBy = AnsweredBy.System
                    End If
                Case "H-K LoE 340 surface #2/LoE 180 surface #5"
                    If (Glass.Answers.Item("Solar Advanced Control Low-E") IsNot Nothing AndAlso Glass.Answers("Solar Advanced Control Low-E").Visible = True) Then
                        Glass.CurrentAnswer = Glass.Answers("Solar Advanced Control Low-E")
                        Glass.AnsweredBy = AnsweredBy.System
                    End If
                Case "H-K LoE 180 surface #2/LoE 180 surface #5"
                    If (Glass.Answers.Item("Solar Gain Low-E") IsNot Nothing AndAlso Glass.Answers("Solar Gain Low-E").Visible = True) Then
                        Glass.CurrentAnswer = Glass.Answers("Solar Gain Low-E")
                        Glass.AnsweredBy = AnsweredBy.System
                    End If
                ' Any other H-K or Non-H-K answer becomes "Other", and the same backend name is
                ' carried into Other Glass when that question offers it.
                Case Else
                    If (Glass.CurrentAnswer.BackendName.StartsWith("H-K") Or Glass.CurrentAnswer.BackendName.StartsWith("Non-H-K")) Then
                        ' The backend name is captured before the current answer is replaced,
                        ' since afterwards it would read "Other".
                        GlassCur = Glass.CurrentAnswer.BackendName
                        If Glass.Answers.Item("Other") IsNot Nothing AndAlso Glass.Answers("Other").Visible = True Then
                            Glass.CurrentAnswer = Glass.Answers("Other")
                            Glass.AnsweredBy = AnsweredBy.System
                            If OtherGlass IsNot Nothing Then
                                OtherGlass.Visible = True
                                If OtherGlass.Answers(GlassCur) IsNot Nothing Then
                                    ' The answer assigned is taken from SourceWindow's Glass group
                                    ' Other Glass question, while the existence test above uses
                                    ' OtherGlass.Answers.
                                    OtherGlass.CurrentAnswer = SourceWindow.QuestionGroups("Glass").Questions("Other Glass").Answers(GlassCur)
                                    OtherGlass.AnsweredBy = AnsweredBy.System
                                End If
                            End If
                        End If
                    End If
            End Select
        End If
        ' GlassType is reused below for the spacer key, so the glass key is kept here and restored
        ' before the Other Glass lookups in table "97".
        Dim SaveGlassType As String = GlassType
        ' When the chain found no key, Glass keeps its visible answers from before this call and
        ' the Other Glass pass at the end is skipped as well.
        If GlassType <> "" And Glass IsNot Nothing Then

            Glass.HideAllAnswers()

            ' This is a first pass over every answer. If any answer is flagged "OtherGlass" in
            ' table "97" for this key, the "Other" answer is shown in the second pass.
            Dim IsOtherGlass As Boolean = False
            ' The flags are gathered in a separate pass because "Other" can appear anywhere in the
            ' answer order, and one pass would miss flags on answers after it.
            For Each Ans As Answer In Glass.Answers
                MyAttributes = CommonConstants.PK_LookupAttribute(SourceWindow, "97", GlassType, Ans.BackendName, "OtherGlass")
                If MyAttributes = "True" Then
                    IsOtherGlass = True
                End If
            Next
            For Each Ans As Answer In Glass.Answers
                MyAttributes = CommonConstants.PK_LookupAttribute(SourceWindow, "97", GlassType, Ans.BackendName, "-")
                ' Visibility is only ever set True here, so an answer not marked True in table
                ' "97" stays hidden after HideAllAnswers.
                If MyAttributes = "True" Or (Ans.BackendName = "Other" AndAlso IsOtherGlass <> False) Then
                    Ans.Visible = True
                End If
            Next
            ' "No Glass" is not hidden here; the name is only added to the list handed to
            ' ValidateInternalAnswers with Glass at the end. For example, a vinyl 4500 unit with
            ' Commercial Performance that is not an FSC sliding door or transom is not listed.
            If (IsVinyl And (Not (Is4500 And PerformanceLevel = "Commercial Performance") Or (Is4500 And (IsFSCSlidingDoor Or IsFSCSlidingDoorTransom)))) Or IsVistaLuxeAL Then
                ExcludedAnswers.Add("No Glass")
            End If
            ' This runs after the table pass, so "No Glass" is shown even when table "97" left it
            ' hidden; the Glass Only rule just below hides it again.
            If (PanelStyle = "Custom Panel Style w/ Glass" And GlassProduct = "Single Glazed") Then
                If Not Glass.Answers.Item("No Glass") Is Nothing Then Glass.Answers.Item("No Glass").Visible = True
            End If

            If UnitTypeDropdown = "Glass Only" AndAlso Glass IsNot Nothing Then
                If Glass.Answers.Item("No Glass - Open for Insulated") IsNot Nothing Then
                    Glass.Answers.Item("No Glass - Open for Insulated").Visible = False
                End If
                If Glass.Answers.Item("No Glass - Open for Single Glazed") IsNot Nothing Then
                    Glass.Answers.Item("No Glass - Open for Single Glazed").Visible = False
                End If
                If Glass.Answers.Item("No Glass") IsNot Nothing Then
                    Glass.Answers.Item("No Glass").Visible = False
                End If
            End If
            ' UnitTypeDropdown is used, so a field service unit is judged by its Replacement Item,
            ' and the answer is hidden only when it was visible after the table pass.
            If (UnitTypeDropdown = "Complete Unit" Or UnitTypeDropdown = "Mull Kit") AndAlso Glass.Answers.Item("H-K LoE 272 Insulated") IsNot Nothing AndAlso Glass.Answers("H-K LoE 272 Insulated").Visible = True Then
                Glass.Answers.Item("H-K LoE 272 Insulated").Visible = False
            End If
            ' Coming after the Glass Only rule, this re-shows "No Glass - Open for Insulated" for
            ' fiberglass Standard or Deluxe panels even on a Glass Only unit.
            If SashMaterial = "Fiberglass" And (PanelType = "Standard" Or PanelType = "Deluxe") Then
                If (Glass.Answers.Item("No Glass - Open for Insulated") IsNot Nothing) Then
                    Glass.Answers.Item("No Glass - Open for Insulated").Visible = True
                End If
            End If
            If IsClassic And (UnitTypeDropdown = "Complete Unit" Or UnitTypeDropdown = "Mull Kit") Then
                Glass.Answers.SetVisible(False, "Insulated")
            End If
            If IsUltra And IsCasement And IsBoxedCornerPost Then
                Glass.Answers.SetVisible(False, "No Glass - Open for Single Glazed")
                Glass.Answers.SetVisible(False, "Single Glazed")
            End If
            ' The four Solar Increased Control answers are hidden for 1/8" double glazing or when
            ' Preserve is not available.
            If CC_Is118ThickDBL(SourceWindow) Or Not CC_IsPreserveAvailable(SourceWindow) Then
                Glass.Answers.SetVisible(False, "Solar Increased Control Low-E")
                Glass.Answers.SetVisible(False, "Solar Increased Control Low-E with Therma Plus")
                Glass.Answers.SetVisible(False, "Solar Increased Control Low-E P1/Insulated P2")
                Glass.Answers.SetVisible(False, "Solar Increased Control Low-E with Therma Plus P1/Insulated P2")
            End If
        End If

        ' The spacer key is chosen by first match. An impact unit that is not triple, Classic or
        ' vinyl exterior matches nothing here and keeps the glass key briefly, but the block below
        ' then replaces it with GS2.
        If IsTriple Then
            GlassType = "TPL"
        ElseIf IsClassic And (UnitTypeDropdown = "Complete Unit" Or UnitTypeDropdown = "Mull Kit") Then
            GlassType = "GS3"
        ElseIf IsVinyl And (IsExterior Or IsSwingDoorTransom) And Not Is4500 Then
            GlassType = "ST"
        ElseIf Not IsImpact Then
            GlassType = "GS1"
        End If

        ' Package, laminated and 1/8" double-glazed cases override the key chosen just above.
        If UnitPackage = "Mountain Air Package" Then
            GlassType = "MAP"
        ElseIf UnitPackage = "Improved Energy Package" Or IsImpact Or GlassTypeValue.StartsWith("Lami") Or CC_Is118ThickDBL(w) Then
            GlassType = "GS2"
        End If

        MyAttributes = ""
        ' By this point GlassType always holds a spacer key, because every unit the chain above
        ' skips is impact and receives GS2, so this test in practice depends on GlassSpacer.
        If GlassType <> "" And GlassSpacer IsNot Nothing Then

            GlassSpacer.HideAllAnswers()

            For Each Ans As Answer In GlassSpacer.Answers
                ' Spacer answers come from table "100", keyed by the spacer key rather than the
                ' glass key.
                MyAttributes = CommonConstants.PK_LookupAttribute(SourceWindow, "100", GlassType, Ans.BackendName, "-")
                If MyAttributes = "True" Then
                    Ans.Visible = True
                    ' Custom stays hidden before Phase 2, though the Mountain Air rule below shows
                    ' it again.
                    If Ans.ToString = "Custom" AndAlso Not IsPhase2 Then
                        Ans.Visible = False
                    End If
                End If
            Next

        End If

        If IsVivante Then
            IncludedAnswers.Add("Mill Finish")
            IncludedAnswers.Add("Champagne")
        End If
        If IsForgent Or IsFSCExteriorDoor Or IsFSCSlidingDoor Or IsFSCSlidingDoorTransom Or IsFSCSwingingDoorTransom Then
            IncludedAnswers.Add("Champagne")
        End If
        If (IsComponentPartsGlazingBead Or IsComponentPartsOperatorCover Or IsComponentPartsStops) And GlassSpacer IsNot Nothing Then
            ' This hides the whole spacer question; its answer visibility from the table pass is
            ' left as it is.
            GlassSpacer.Visible = False
        End If
        If UnitPackage = "Mountain Air Package" And GlassSpacer IsNot Nothing Then
            ' Because this runs after the table "100" pass and the Phase 2 check, "Custom" is
            ' visible for Mountain Air units whatever the table or phase says.
            GlassSpacer.Answers.SetVisible(True, "Custom")
            IncludedAnswers.Add("Custom")
        End If
        If (IsComponentPartsGlazingBead) And IsVinyl AndAlso Glass IsNot Nothing Then
            Glass.Visible = False
        End If
        If (IsComponentPartsPDLKit) AndAlso Glass IsNot Nothing Then
            Glass.Visible = False
        End If

        ' By precedence, "Frame Only" hides Glass only for non-hung, non-pocket units. "Jambliner
        ' Only" hides it only for the w/o Balances sub types. Custom or other-shape units hide it
        ' only when zero pieces of glass are required, and 4500 fixed units only with a Blank-Off
        ' louver.
        If (UnitType = "Screen Only" Or UnitType = "Frame Only" And Not (IsDoubleHung Or IsSingleHung Or IsDoubleHungBay Or IsSingleHungBay Or IsPocketWindow) _
          Or UnitType = "Grille Only" Or UnitType = "Combination Only" _
          Or UnitType = "Astragal Only" Or UnitType = "Stationary Astragal Only" Or (IsAdvantage And (ProductType = "Flush" Or ProductType = "Rustic" Or ProductType = "Basic")) _
          Or UnitType = "Jambliner Only" And (SubUnitType = "All w/o Balances" Or SubUnitType = "Left w/o Balances" Or SubUnitType = "Right w/o Balances") _
          Or (IsCustomUnit Or IsOtherShape) And numGlassvalue = 0 Or Is4500Fixed And PTACLouver.Contains("Blank-Off")) _
          AndAlso Glass IsNot Nothing Then
            Glass.Visible = False
        End If

        ' Unlike the Glass rule above, this uses UnitType rather than UnitTypeDropdown. Here
        ' "Frame Only" and "Jambliner Only" hide the spacer for every unit.
        If (UnitType = "Frame Only" Or UnitType = "Screen Only" _
          Or UnitType = "Grille Only" Or UnitType = "Combination Only" _
          Or UnitType = "Astragal Only" Or UnitType = "Stationary Astragal Only" Or GlassCurr = "Single Glazed" Or GlassCurr.Contains("No Glass") Or UnitType = "Jambliner Only" _
          Or (IsCustomUnit Or IsOtherShape) And numGlassvalue = 0 Or Is4500Fixed And PTACLouver.Contains("Blank-Off")) _
          AndAlso GlassSpacer IsNot Nothing Then
            ' GlassCurr was read from the top-level window at the start of the method, so the
            ' Single Glazed and No Glass tests use the Glass answer as it stood before this method
            ' changed anything.
            GlassSpacer.Visible = False
        End If

        ' This comes after both hide rules above, so it re-shows both questions for these vinyl
        ' Frame Only units on a dev server, but the fiberglass rule below can still hide them.
        If IsDevUser And IsVinyl And UnitType = "Frame Only" AndAlso (IsDoubleHung Or IsSingleHung Or IsSingleSlider Or IsDoubleHungBay) Then
            If Glass IsNot Nothing Then Glass.Visible = True
            If GlassSpacer IsNot Nothing Then GlassSpacer.Visible = True
        End If

        ' Fiberglass new K door or CGImyQ units drop both questions unless Milenix glass or a
        ' custom glass panel style is chosen. A saddle component hides them regardless.
        If SashMaterial = "Fiberglass" And (IsNewKDoorPanels Or IsCGImyQ) AndAlso (Not (GlassSize.Contains("Milenix Glass") Or PanelStyle = "Custom Panel Style w/ Glass") Or IsComponentPartsSaddle) Then
            If Glass IsNot Nothing Then Glass.Visible = False
            If GlassSpacer IsNot Nothing Then GlassSpacer.Visible = False
        End If

        ' Bronze is swapped for Black only when Black exists. AnsweredBy is left unchanged.
        If GlassSpacer IsNot Nothing AndAlso GlassSpacer.CurrentAnswer IsNot Nothing Then
            If GlassSpacer.CurrentAnswerBackendName = "Bronze" AndAlso GlassSpacer.Answers.Item("Black") IsNot Nothing Then
                GlassSpacer.CurrentAnswer = GlassSpacer.Answers.Item("Black")
            End If
        End If

        If Glass IsNot Nothing Then
            ' This forces "Insulated" before validation, so validation still checks it against the
            ' visible answers.
            If CC_IsCGImyQ(SourceWindow) Then
                ' This test reads SourceWindow, while IsCGImyQ above was read from the top-level
                ' window.
                Glass.SetCurrentAnswer("Insulated")
                Glass.AnsweredBy = AnsweredBy.System
            End If
        End If

        ' Validation runs after every visibility change, so it sees the final visible answer set.
        ' Excluded answers apply to Glass and included answers apply to the spacer.
        ValidateInternalAnswers(SourceWindow, Glass, ExcludedAnswers)
        ValidateInternalAnswers(SourceWindow, GlassSpacer, IncludedAnswers)
        ValidateCurrentQuestion(Glass, SourceWindow)
        ValidateCurrentQuestion(GlassSpacer, SourceWindow)

        ' The info link is set on every run, whether or not any filtering took place.
        If SourceWindow.QuestionGroups.Item("Glass") IsNot Nothing Then
            SourceWindow.QuestionGroups.Item("Glass").InfoLinkURL = GetInfoLinkURL("GlassOptions.pdf")
            SourceWindow.QuestionGroups.Item("Glass").InfoLinkToolTipMessage = "Glass Options"
            SourceWindow.QuestionGroups.Item("Glass").InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
        End If

        ' This restores the glass key saved before the spacer key overwrote it, so the Other Glass
        ' lookups use the same table "97" key as the Glass pass.
        GlassType = SaveGlassType
        If GlassType <> "" And OtherGlass IsNot Nothing Then

            ' This is read again here, after the changes above, rather than reusing GlassCurr from
            ' the start of the method.
            Dim GlassCurrent As String = GetQuestionCurrentBackEndValue(w, "Glass", "Glass", True)
            ' When Glass is not "Other", Other Glass keeps its visibility and answers, including
            ' any set by the translate step, and only the validation below touches it.
            If GlassCurrent = "Other" Then
                OtherGlass.Visible = True
                OtherGlass.HideAllAnswers()
                For Each Ans As Answer In OtherGlass.Answers
                    ' This uses the same "OtherGlass" attribute from table "97" that decided
                    ' whether "Other" was offered on Glass.
                    MyAttributes = CommonConstants.PK_LookupAttribute(SourceWindow, "97", GlassType, Ans.BackendName, "OtherGlass")
                    If MyAttributes = "True" Then Ans.Visible = True
                Next
            End If

        End If
        ' This runs even when Other Glass was not filtered, because GlassType was "" or Glass was
        ' not "Other".
        ValidateCurrentQuestion(OtherGlass, SourceWindow)
    End Sub

#End Region

End Class
