' Builds the frame section of a door's multilevel bill of materials. It reads the unit, wrapping
' and layout answers into locals once, then walks every frame segment in rotated order. For each
' segment it adds jambs, adapters, stops, nosings, casing, cladding, fillers, weatherstrip, screen
' channel and extension jambs, with part numbers and cut lengths chosen by swing, sill, frame
' thickness and series flags. Exterior-door sill segments go to separate sill builders instead.
' Every part call shares the instruction list al_GeoBomInstructions, and each geometric part takes
' settings that CreatePartGeoBOM_GetCompSettings writes into oCompSettings just before it. After
' the loop, optional operator cover fillers are added, geometric parts are combined and the part
' list is sorted.
Imports WeltaRia
Imports TormeVex
Imports HelperFunctions

Partial Public Class BillOfMaterials_Frame_Sash : Inherits VSAPKLibrary

#Region "Create Parts - Exterior Door - Frame"
    ''' <summary>
    ''' Adds the frame parts for one door unit to oAssembly, working from its frame segments. oSegs
    ''' is replaced by the result of RotateCompSegments before use, so segment order, join lookups
    ''' and part creation all follow the rotated order. Many working values (nExtLength,
    ''' sPartNumber, nHoleModLeft/Right, nHEADtoJAMin) are only reassigned inside conditional
    ''' chains. When no branch matches, a value keeps whatever the previous block or segment left in
    ''' it. Any new part block therefore has to set every value it reads.
    ''' </summary>
    Private Sub CreateBOMParts_ExteriorDoor_Frame(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs() As CompSegment)
        ' Both checks are evaluated because And does not short-circuit. An exterior door flagged
        ' as a corner section leaves before any question is read, so no frame parts are produced
        ' for it here.
        If CC_IsExteriorDoor(oWindow) And CC_IsCornerSection(oWindow) Then Return

        Dim bComplementaryProducts As Boolean, bExteriorDoor As Boolean, bTransom As Boolean, bAllStat As Boolean, bFrenchHinged As Boolean
        Dim bAmesbury As Boolean, bHeritageSeries As Boolean, bMotisComplementary As Boolean, bVistaluxeComplementary As Boolean, bWhiteOakSill As Boolean
        Dim oVSAc As VSACommon, oWIDs As WeltaRia.WindowList
        Dim oCompSettings As CompSettings
        Dim al_GeoBomInstructions As New MultilevelBomInstructionList
        Dim oDimension As WeltaRia.Dimension
        Dim oSeg As CompSegment, sSeg As String, sJoinCW As String, sJoinCC As String, nCheckJoins As Integer
        Dim sProductSequenceCodeFrame As String = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)
        Dim sSpeciesBuck_BackendName As String, sFrameSpecies_BackendName As String, sInteriorSpecies_BackendName As String, sExteriorSpecies_ProductCat As String, sExteriorSpeciesCode As String, sExteriorSpecies As String, sExteriorColor As String, sExteriorColorCode As String, sExteriorColorAbbr As String, sExteriorColor_QA As String, sExteriorColorFinish As String, sCladProfile As String
        Dim oSpeciesFinishColorInfo_Exterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo, oSpeciesFinishColorInfo_Interior As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim sInteriorColor As String, sInteriorColorNumber As String
        Dim sFinishType As String, sFrameStyleBackendValue As String, sHingingBackendValue As String, sDoorOperation As String, sDoorSill As String, sDoorSillColor_BackendValue As String, sDoorSillColor_Color As String, sDoorSillColor_FinishType As String, sSidelightOperation As String, sFrameThickness As String, sSashMaterial As String, sWeatherstripColor As String, sJambDepth_Question_Backend As String, sJambBase_Question_Backend As String, sJambsExact_Question_Backend As String, sExtendedHorns_Question_Backend As String, sModernTrimExtensionJamb As String, sCustomExtendedHornsSize As String, sExteriorCasingQuestion As String, sBackBand As String
        Dim sScreen As String, sScreenTrack As String, sDoorHardware As String, sScreenChannelColor As String, sScreenColor As String
        Dim sPerformanceLevel As String
        Dim sSashCode As String, sPartNumber As String, sPartDescription As String, sWeatherstripPartDescription As String, sCutFrom As String, sCutFrom_WeatherStripCover As String, sWeatherstripLookupNumber As String, sCutToDim As String
        Dim oCustomExtendedHornsSize As Object
        Dim nJambDepth As Single, nJambBase As Single, nTrimExtensionJambWidth As Single
        Dim nNumberOfIdenticalSashes_InFixeds As Single, nQty_WeatherstripRunForLocking As Single, nQty_FillerPc As Single
        Dim nExtLength As Single, nWeatherstripLookupLength As Single, nPartWidth As Single, nOffsetX As Single
        Dim nHoleModLeft As Single, nHoleModRight As Single, nHoleModHeight As Single, nHoleModWidth As Single, nHoleModMidHeight As Single, nHoleModMidWidth As Single
        Dim nHEADtoJAMin As Single, nHEADtoSILmod As Single
        Dim nOutOfBlockFramingOption_PanelWidths As Single
        '---
        Dim nPerimOSMwidth As Single
        Dim nPerimOSMheight As Single
        '---
        Dim bMultiplePanelWidths As Boolean
        Dim oQG As WeltaRia.QuestionGroup
        Dim oQuestion As WeltaRia.Question
        Dim nIndexPanels As Integer
        Dim nIndexFiller As Integer
        Dim nOverallFrameWidth As Single
        Dim nOverallUnitDimWidth As Single
        Dim bIsCornerUnit As Boolean
        Dim bTempfix4516 As Boolean
        '---
        bHeritageSeries = oWindow.SeriesName.ToString() = "Heritage Series"
        bAmesbury = oWindow.SeriesName.ToString() = "Classic Series"
        bMotisComplementary = oWindow.SeriesName.ToString() = "Ultra Series"
        bVistaluxeComplementary = oWindow.SeriesName.ToString() = "VistaLuxe Collection"
        sCladProfile = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile")
        bComplementaryProducts = CC_IsComplementaryProducts(oWindow)
        '---
        oVSAc = oWindow.ParentCommon
        bIsCornerUnit = CC_IsRadiusHead(oWindow)
        sSpeciesBuck_BackendName = ""
        If oWindow.Dimensions("Call Width") IsNot Nothing AndAlso oWindow.Dimensions("Call Width").CurrentAnswer IsNot Nothing Then
            sSpeciesBuck_BackendName = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
        End If
        ' The species and finish instructions have to be written to oAssembly before the five
        ' reads below. Those reads pull Frame, Interior and Exterior Species, Exterior Color and
        ' Finish Type straight back out of oAssembly.Instructions, so reversing the order would
        ' leave them without the frame values.
        AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)
        sFrameSpecies_BackendName = GetInstructionValues(oAssembly.Instructions.Item("Frame Species"))
        sInteriorSpecies_BackendName = GetInstructionValues(oAssembly.Instructions.Item("Interior Species"))
        sExteriorSpecies = GetInstructionValues(oAssembly.Instructions.Item("Exterior Species"))
        sExteriorColor = GetInstructionValues(oAssembly.Instructions.Item("Exterior Color"))
        sFinishType = GetInstructionValues(oAssembly.Instructions.Item("Finish Type"))
        ' The exterior color code, abbreviation and QA values from this lookup are attached to
        ' every aluminum part built below: the nosing, frame extension and exterior sill stop. The
        ' interior color finish is used as the Color instruction on interior wood parts such as
        ' stops, adapters and filler covers.
        oSpeciesFinishColorInfo_Exterior = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        oSpeciesFinishColorInfo_Interior = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
        sExteriorColorCode = oSpeciesFinishColorInfo_Exterior.ColorCode
        sExteriorColorAbbr = oSpeciesFinishColorInfo_Exterior.ColorAbbreviation
        sExteriorColor_QA = oSpeciesFinishColorInfo_Exterior.Color_QA
        sInteriorColor = oSpeciesFinishColorInfo_Interior.ColorFinish
        sExteriorColorFinish = oSpeciesFinishColorInfo_Exterior.ColorFinish
        ' sInteriorColorNumber is the Color value given to jamb parts. For the Heritage series
        ' with a non-empty exterior finish, it becomes the interior value and the exterior finish
        ' joined by a slash; interior "A" and exterior finish "B" give "A/B". Otherwise it equals
        ' sInteriorColor.
        sInteriorColorNumber = sInteriorColor
        If oWindow.SeriesName = "Heritage Series" And sExteriorColorFinish <> "" Then
            sInteriorColorNumber = sInteriorColorNumber & "/" & sExteriorColorFinish
        End If
        '---
        sFrameStyleBackendValue = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Style")
        sHingingBackendValue = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
        sDoorOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")
        ' Sill, jamb, casing and trim answers come from the window's wrapping (the
        ' Casing-Jambs-Trim group), not from the unit. sDoorSill is the main switch for nearly
        ' every width and length offset below. It is matched exactly in some branches and by
        ' StartsWith or Contains in others, so a new sill name can fall into several families at
        ' once.
        sDoorSill = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill")
        sDoorSillColor_BackendValue = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill Color")
        sDoorSillColor_Color = GetDoorSillColor_Color(sDoorSillColor_BackendValue)
        sDoorSillColor_FinishType = GetDoorSillColor_FinishType(sDoorSillColor_BackendValue)
        sSidelightOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation")
        sFrameThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness")
        sSashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")
        sWeatherstripColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Weatherstrip Color")
        sJambDepth_Question_Backend = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth")
        ' nJambDepth is compared by exact equality in several places: the Select Case on cladding
        ' depth, the 4.5625 casing test and the trim width that picks the nosing. It has to land
        ' exactly on listed values such as 4.5625, 6.5625 or 7 to select those parts.
        nJambDepth = CommonConstants.Frac2Num(sJambDepth_Question_Backend)
        ' Jamb Base and Jambs Exact come from the first window of the common rather than from
        ' oWindow, so every window in that common shares them. An inswing jamb deeper than
        ' nJambBase is what triggers the extension jamb block inside the segment loop.
        sJambBase_Question_Backend = GetQuestionCurrentBackEndValue(oVSAc.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False)
        nJambBase = CommonConstants.Frac2Num(sJambBase_Question_Backend)
        sJambsExact_Question_Backend = GetQuestionCurrentBackEndValue(oVSAc.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Exact")
        sExtendedHorns_Question_Backend = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Extended Horns")
        sModernTrimExtensionJamb = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Modern Trim Extension Jamb")
        sCustomExtendedHornsSize = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Custom Extended Horns Size")
        oCustomExtendedHornsSize = CommonConstants.Frac2Num(sCustomExtendedHornsSize)
        sExteriorCasingQuestion = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
        sBackBand = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Back Band")
        sScreen = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen")
        sScreenTrack = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Track")
        sDoorHardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware")
        sScreenChannelColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Track Color")
        ' Screen colors fall back in a chain. A screen track answered "Yes" with no channel color
        ' takes the exterior color. A trailing " K-Kron2" is then removed, so "X K-Kron2" becomes
        ' "X". Finally, an empty screen color takes the channel color. An empty channel color
        ' later prevents any screen channel from being built.
        If sScreenTrack = "Yes" And sScreenChannelColor = "" Then sScreenChannelColor = sExteriorColor
        sScreenColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Color")
        If sScreenChannelColor.EndsWith(" K-Kron2") Then sScreenChannelColor = sScreenChannelColor.Replace(" K-Kron2", "")
        If sScreenChannelColor.Length > 0 And sScreenColor.Length = 0 Then sScreenColor = sScreenChannelColor
        sPerformanceLevel = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
        ' nQty_FillerPc starts at 1 but is reassigned for each segment before use. The sash count
        ' comes from the windowset's Number of Panels Wide. With no windowset or no such question
        ' it stays 0. Then the per-panel lists stay empty, the outswing filler cover loop never
        ' runs, and side Arloc weatherstrip keeps a zero cut length.
        nQty_FillerPc = 1.0F
        If oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing Then
                nNumberOfIdenticalSashes_InFixeds = oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If
        End If
        '---
        bMultiplePanelWidths = False
        oDimension = oWindow.Dimensions("Modify Panel Widths")
        If oDimension IsNot Nothing AndAlso oDimension.Visible AndAlso oDimension.CurrentAnswer IsNot Nothing AndAlso oDimension.CurrentAnswer.Visible AndAlso oDimension.CurrentAnswerBackendName = "Yes" Then
            bMultiplePanelWidths = True
        End If
        '---
        nTrimExtensionJambWidth = nJambDepth
        If sExteriorCasingQuestion.Contains("B8329") Then nTrimExtensionJambWidth = nJambDepth - 1.25
        If sDoorOperation = "Inswing" Then
            If CC_IsVistaLuxeComplementaryWithMatchedNailFin(oWindow) Then
                nTrimExtensionJambWidth = nTrimExtensionJambWidth - 0.25
            End If
        End If
        '---
        Dim bStackTransom As Boolean = CC_IsUID134Transom(oWindow)
        Dim bMotisTransomID214 As Boolean = CC_IsUID214Transom(oWindow)
        Dim bVLTransomID134 As Boolean = CC_IsVLID134Transom(oWindow)
        Dim bVLTransomID214 As Boolean = CC_IsVLID214Transom(oWindow)
        If bStackTransom Or bMotisTransomID214 Or bVLTransomID134 Or bVLTransomID214 Then
            Dim sNumberOfSash_InTransomFrame_BackendName As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Sash In Transom Frame")
            Select Case sNumberOfSash_InTransomFrame_BackendName
                Case "1 Sash in 1 Frame"
                    sHingingBackendValue = "S"
                    nNumberOfIdenticalSashes_InFixeds = 1
                Case "2 Sash in 1 Frame"
                    sHingingBackendValue = "SS"
                    nNumberOfIdenticalSashes_InFixeds = 2
                Case "3 Sash in 1 Frame"
                    sHingingBackendValue = "SSS"
                    nNumberOfIdenticalSashes_InFixeds = 3
                Case "4 Sash in 1 Frame"
                    sHingingBackendValue = "SSSS"
                    nNumberOfIdenticalSashes_InFixeds = 4
                Case Else
                    sHingingBackendValue = "S"
                    nNumberOfIdenticalSashes_InFixeds = 1
            End Select
        End If
        '---
        nQty_WeatherstripRunForLocking = 0.0F
        If Not sSidelightOperation.Contains("Venting") Then
            Select Case sHingingBackendValue
                Case "AASL", "AASR", "ASALL", "ASALR", "ASARL", "ASARR", "ASALL", "ASALR", "ASARL", "ASARR", "ASL", "ASR", "S", "SAAL", "SAAR", "SAL", "SAR", "SDLT"
                    nQty_WeatherstripRunForLocking = 1.0F
                Case "AASSL", "AASSR", "ASSALR", "ASSARL", "ASSL", "ASSR", "SAASL", "SAASR", "SASL", "SASR", "SS", "SSAAL", "SSAAR", "SSAL", "SSAR"
                    nQty_WeatherstripRunForLocking = 2.0F
                Case "ASSSL", "ASSSR", "SASSL", "SASSR", "SSASL", "SSASR", "SSS", "SSSAL", "SSSAR"
                    nQty_WeatherstripRunForLocking = 3.0F
                Case "SSSS"
                    nQty_WeatherstripRunForLocking = 4.0F
            End Select
        End If
        '---
        bExteriorDoor = CC_IsExteriorDoor(oWindow)
        bTransom = CC_IsSwingingDoorTransom(oWindow)
        bAllStat = CC_IsAllStat(oWindow)
        bFrenchHinged = CC_IsFrenchHinged(oWindow)
        ' The sill species code defaults to the interior species. A sill containing "Mahogany"
        ' forces Mahogany. A custom species sill uses the visible, non-empty "Custom Species Wood
        ' Sill" answer, or "Species Undefined" when there is none. Fir or Pine interiors, an Oak
        ' interior, or a sill naming Oak become "Oak". Branch order matters: a sill containing
        ' "Mahogany" never reaches the Oak test.
        sExteriorSpeciesCode = sInteriorSpecies_BackendName
        If sDoorSill.Contains("Mahogany") Then
            sExteriorSpeciesCode = "Mahogany"
        ElseIf sDoorSill = "Custom Species Wood Sill" Then
            sExteriorSpeciesCode = "Species Undefined"
            oQG = oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim")
            If oQG IsNot Nothing Then
                If oQG.HasVisibleQuestions Then
                    oQuestion = oQG.Questions.Item("Custom Species Wood Sill")
                    If oQuestion IsNot Nothing Then
                        If oQuestion.Visible Then
                            If oQuestion.CurrentStringValue IsNot Nothing Then
                                If oQuestion.CurrentStringValue <> "" Then
                                    sExteriorSpeciesCode = oQuestion.CurrentStringValue
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        ElseIf sInteriorSpecies_BackendName.Contains("Fir") Or sInteriorSpecies_BackendName.Contains("Pine") Or sInteriorSpecies_BackendName = "Oak" Or sDoorSill.Contains("Oak") Then
            sExteriorSpeciesCode = "Oak"
        End If
        ' The product category species copies the sill species code, and a white oak threshold
        ' overrides it with "White Oak" regardless of the choice made above.
        sExteriorSpecies_ProductCat = sExteriorSpeciesCode
        bWhiteOakSill = CC_WhiteOakThreshold(oWindow)
        If bWhiteOakSill Then sExteriorSpecies_ProductCat = "White Oak"
        ' Wood, edge-glued, adjustable and custom sills on exterior doors, and aluminum sills on
        ' outswing doors, add 5 as an out-of-block allowance. It is applied to one end of each
        ' side segment in the loop and reaches the aluminum nosing and frame extension through
        ' their bevel and edge angle instructions.
        nOutOfBlockFramingOption_PanelWidths = 0
        If bExteriorDoor = True And (sDoorSill.StartsWith("Adjustable") Or sDoorSill.Contains("Edge Glue") Or sDoorSill = "Mahogany" Or sDoorSill = "Oak" Or sDoorSill = "Custom Species Wood Sill" Or (sDoorOperation = "Outswing" And sDoorSill.Contains("Aluminum"))) Then
            nOutOfBlockFramingOption_PanelWidths = 5
        End If
        '---
        sSashCode = "" : sPartNumber = "" : sWeatherstripLookupNumber = "" : sCutFrom = "" : sCutFrom_WeatherStripCover = ""
        nExtLength = 0 : nWeatherstripLookupLength = 0
        sPartDescription = "" : sWeatherstripPartDescription = ""
        oCompSettings = Nothing
        nOffsetX = 0 : nPartWidth = 0 : nHoleModHeight = 0 : nHoleModWidth = 0 : nHoleModMidHeight = 0 : nHEADtoJAMin = 0 : nHoleModLeft = 0 : nHoleModMidWidth = 0 : nHoleModRight = 0
        oWIDs = oWindow.SubUnits.GetByType(SubUnitTypes.Sash)
        ' The segment array is rotated before anything indexes it. The join lists built below and
        ' the loop index use the rotated order. The OSM width and height come from custom
        ' calculations and drive filler, Arloc and screen channel head lengths, and the operator
        ' cover filler bands.
        oSegs = RotateCompSegments(oSegs)
        nPerimOSMwidth = CustomValue("CalculateSashOSMWidth", oWindow.ParentCommon, oWindow)
        nPerimOSMheight = CustomValue("CalculateSashOSMHeight", oWindow.ParentCommon, oWindow)
        ' One hinging code, width and height is collected per panel, indexed from 0 to the sash
        ' count minus 1. The outswing filler cover loop indexes sSashHinging and
        ' nSash_SectionWidth with the same bounds, so the lists and the count have to stay in
        ' step.
        Dim sSashHinging As New List(Of String)
        Dim nSash_SectionWidth As New List(Of Single)
        Dim nSash_SectionHeight As New List(Of Single)
        For nIndexPanels = 0 To (nNumberOfIdenticalSashes_InFixeds - 1)
            sSashHinging.Add(CreateBOMParts_ExteriorDoor_Frame_GetPanelHingingByIndex(oWindow, nIndexPanels))
            nSash_SectionWidth.Add(CreateBOMParts_ExteriorDoor_Frame_GetPanelWidthByIndex(oWindow, nIndexPanels))
            nSash_SectionHeight.Add(CreateBOMParts_ExteriorDoor_Frame_GetPanelHeightByIndex(oWindow, nIndexPanels))
        Next nIndexPanels
        '---
        'Determine Overall Frame Width from variable question if one is selected
        nOverallFrameWidth = oWindow.Width
        For Each oOverallQG As WeltaRia.QuestionGroup In oVSAc.WrappingQuestionGroups
            If oOverallQG.Name = "Overall Dimensions" Then
                For Each oOverallQuestion As WeltaRia.Question In oOverallQG.Questions
                    If oOverallQuestion.BackendName = "Overall Frame Width" And oOverallQuestion.CurrentFloatValue > 0 And oOverallQuestion.Visible = True Then nOverallFrameWidth = oOverallQuestion.CurrentFloatValue
                Next
            End If
        Next
        'Determine Overall Unit Dimension Width
        nOverallUnitDimWidth = oWindow.Width
        For Each oOverallQG As WeltaRia.QuestionGroup In oVSAc.WrappingQuestionGroups
            If oOverallQG.Name = "Overall Dimensions" Then
                For Each oOverallQuestion As WeltaRia.Question In oOverallQG.Questions
                    If oOverallQuestion.BackendName = "Overall Unit Dimension Width" And oOverallQuestion.CurrentFloatValue > 0 And oOverallQuestion.Visible = True Then nOverallUnitDimWidth = oOverallQuestion.CurrentFloatValue
                Next
            End If
        Next
        ' For each rotated segment, these parallel lists receive the clockwise join's child window
        ' and the counter-clockwise join's part name, at the same index as the segment. A
        ' non-empty sJoinCW adds a GeoBomSegJoinCWIndex instruction to the nosing, frame extension
        ' and exterior stop.
        Dim sGeoBomPartChildWindows As List(Of String) = New List(Of String)
        Dim sGeoBomPartNames As List(Of String) = New List(Of String)
        CreatePartGeoBom_CombineGeoBomParts_GetInfo(oSegs, sGeoBomPartChildWindows, sGeoBomPartNames)
        For nCheckJoins = 0 To oSegs.Length - 1
            oSeg = oSegs(nCheckJoins)
            sSeg = oSeg.Orientation.ToString()
            '---
            Dim nCutFromDimCW As Single = 0
            Dim nCutFromDimCC As Single = 0
            If sSeg = "LeftSide" Then
                nCutFromDimCW = nOutOfBlockFramingOption_PanelWidths
                nCutFromDimCC = 0
            ElseIf sSeg = "RightSide" Then
                nCutFromDimCW = 0
                nCutFromDimCC = nOutOfBlockFramingOption_PanelWidths
            Else
                nCutFromDimCW = 0
                nCutFromDimCC = 0
            End If
            sJoinCW = sGeoBomPartChildWindows(nCheckJoins)
            sJoinCC = sGeoBomPartNames(nCheckJoins)
            ' Every segment except the sill of an exterior door gets frame members here. Transom
            ' and other non-door sills also pass through, which is how the transom sill filler and
            ' exterior sill stop are reached.
            If Not (bExteriorDoor And sSeg = "Sill") Then
                '---
                If sDoorOperation = "Inswing" Then
                    sCutFrom = "Jamb"
                    nOffsetX = 0
                    If CreateBOMParts_ExteriorDoor_Frame_RunExtendPart(oWindow, sSeg, sCutFrom, nOffsetX) = True Then
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Frame Species", sFrameSpecies_BackendName))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSpecies_BackendName))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Exterior Species", sExteriorSpecies))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color", sInteriorColorNumber))
                        '---
                        Dim nAngleHWCut As Single = 0
                        If sFrameThickness = "1 3/4""" And (bMotisComplementary Or bVistaluxeComplementary) Then
                            sPartNumber = "2624"
                            nAngleHWCut = 1.227
                        ElseIf sFrameThickness = "1 3/4""" Then
                            sPartNumber = "2791"
                            nAngleHWCut = 1.3125
                        ElseIf sFrameThickness = "2 1/4""" And (bMotisComplementary Or bVistaluxeComplementary) Then
                            sPartNumber = "2796"
                            nAngleHWCut = 1.227
                        ElseIf sFrameThickness = "2 1/4""" Then
                            sPartNumber = "2798"
                            nAngleHWCut = 1.3125
                        End If
                        ' The jamb's part width comes from the sill type, checked in order:
                        ' transom, aluminum (VistaLuxe), aluminum, edge glue or custom sill (2
                        ' 1/4"), edge glue or custom sill, then ADA with thermal break. For
                        ' example, an aluminum sill on VistaLuxe gives 0.96875. A transom instead
                        ' uses the angle cut and the "T" cut-to code.
                        sPartDescription = BOM_CreatePartDescription(sCutFrom, sInteriorSpecies_BackendName, "", sSeg, False)
                        nPartWidth = 0
                        sCutToDim = "SL"
                        If bTransom = True Then
                            nPartWidth = nAngleHWCut
                            sCutToDim = "T"
                        ElseIf sDoorSill.StartsWith("Aluminum") And bVistaluxeComplementary = True Then
                            nPartWidth = 0.96875
                        ElseIf sDoorSill.StartsWith("Aluminum") Then
                            nPartWidth = 0.625
                        ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And sFrameThickness = "2 1/4""" Then
                            nPartWidth = 1.25
                        ElseIf sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill" Then
                            nPartWidth = 1.3125
                        ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                            nPartWidth = 0.5
                        End If
                        Dim nJambCutFromDim As Single = 0
                        ' nAngleHWCut fills the three slots that other calls in this method use
                        ' for nHoleModHeight, nHoleModWidth and nHoleModMidHeight. The same angle
                        ' therefore governs all three, and for transoms it also becomes the part
                        ' width.
                        Call CreatePartGeoBOM_GetCompSettings(nPartWidth, nAngleHWCut, nAngleHWCut, nAngleHWCut, 0, 0, 0, 0, "", "", "", "T", "", "", "", "", "", "", sCutToDim, "", "", "", oCompSettings, -0.75, nJambCutFromDim, -0.75, nJambCutFromDim)
                        Call CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sCutFrom, nOffsetX, oCompSettings, oWindow, oAssembly, oSegs, oSeg, al_GeoBomInstructions)
                    End If
                ElseIf sDoorOperation = "Outswing" Then
                    sCutFrom = "Jamb"
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Frame Species", sFrameSpecies_BackendName))
                    If sInteriorSpecies_BackendName <> sExteriorSpecies Then
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Interior Species", sExteriorSpecies))
                        sPartDescription = BOM_CreatePartDescription(sCutFrom, sExteriorSpecies, "", sSeg, False)
                    Else
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSpecies_BackendName))
                        sPartDescription = BOM_CreatePartDescription(sCutFrom, sInteriorSpecies_BackendName, "", sSeg, False)
                    End If
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Exterior Species", sExteriorSpecies))
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color", sInteriorColorNumber))
                    ' Outswing jamb numbers follow the same thickness and series split as inswing.
                    ' With an ADA sill, a Tenon Type of "None" is added only when the part number
                    ' is one of the four outswing jamb numbers. A jamb whose thickness matched no
                    ' branch therefore gets no tenon instruction.
                    If sFrameThickness = "1 3/4""" And (bMotisComplementary Or bVistaluxeComplementary) Then
                        sPartNumber = "4676"
                    ElseIf sFrameThickness = "1 3/4""" Then
                        sPartNumber = "4677"
                    ElseIf sFrameThickness = "2 1/4""" And (bMotisComplementary Or bVistaluxeComplementary) Then
                        sPartNumber = "4510"
                    ElseIf sFrameThickness = "2 1/4""" Then
                        sPartNumber = "2727"
                    End If
                    nPartWidth = 0
                    If bTransom = True Then
                        nPartWidth = 0.875
                    ElseIf bVistaluxeComplementary AndAlso (sDoorSill = "Aluminum" Or sDoorSill = "Mahogany" Or sDoorSill = "Oak" Or sDoorSill = "Custom Species Wood Sill") Then
                        nPartWidth = 0.5625
                    ElseIf sDoorSill = "Aluminum" Or sDoorSill = "Mahogany" Or sDoorSill = "Oak" Or sDoorSill = "Custom Species Wood Sill" Then
                        nPartWidth = 0.78125
                    ElseIf sDoorSill = "Aluminum Low Profile" Then
                        nPartWidth = 0.5625
                    ElseIf bVistaluxeComplementary AndAlso sDoorSill = "ADA-compliant w/ Thermal Break" Then
                        nPartWidth = 1.125
                    ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                        nPartWidth = 0.5
                        If sPartNumber = "4677" Or sPartNumber = "4676" Or sPartNumber = "4510" Or sPartNumber = "2727" Then
                            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Tenon Type", "None"))
                        End If
                    ElseIf sDoorSill = "ADA-compliant w/o Thermal Break" Then
                        nPartWidth = 0.25
                        If sPartNumber = "4677" Or sPartNumber = "4676" Or sPartNumber = "4510" Or sPartNumber = "2727" Then
                            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Tenon Type", "None"))
                        End If
                    End If
                    ' The complementary series pull the left and right hole offsets in by 0.125,
                    ' and Amesbury or clad Heritage by 0.25. Other series leave whatever offsets
                    ' were last set. The same offsets are reused by the extension jamb adapter
                    ' that follows.
                    nHoleModMidWidth = 0
                    If bMotisComplementary Or bVistaluxeComplementary Then
                        nHoleModLeft = -0.125
                        nHoleModRight = -0.125
                    ElseIf sDoorOperation = "Outswing" And (bAmesbury Or (bHeritageSeries And sCladProfile = "Yes")) Then
                        nHoleModLeft = -0.25
                        nHoleModRight = -0.25
                    End If
                    Call CreatePartGeoBOM_GetCompSettings(nPartWidth, 0.956, 0.8125, 0.956, 0, nHoleModLeft, 0, nHoleModRight, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSettings)
                    Call CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sCutFrom, 0, oCompSettings, oWindow, oAssembly, oSegs, oSeg, al_GeoBomInstructions)

                    '--------------------
                    If Not (bIsCornerUnit And sSeg = "Head") Then
                        sCutFrom = "Extension Jamb Adapter"
                        sPartNumber = "4675"
                        If bVistaluxeComplementary And bComplementaryProducts Then
                            sPartNumber = "4847"
                            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Part Width", 1.0625))
                        End If
                        If sModernTrimExtensionJamb = "Yes" Then
                            sPartNumber = "4703"
                        End If
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Frame Species", sFrameSpecies_BackendName))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSpecies_BackendName))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Exterior Species", ""))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color", sInteriorColor))
                        sPartDescription = BOM_CreatePartDescription(sCutFrom, sInteriorSpecies_BackendName, "", sSeg, False)
                        nPartWidth = 0
                        If bTransom = True Then
                            nPartWidth = 0.875
                        ElseIf sDoorSill = "Aluminum" Or sDoorSill = "Mahogany" Or sDoorSill = "Oak" Or sDoorSill = "Custom Species Wood Sill" Then
                            nPartWidth = 0.96875
                        ElseIf sDoorSill = "Aluminum Low Profile" Then
                            nPartWidth = 0.75
                        ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                            nPartWidth = 0.5
                        ElseIf sDoorSill = "ADA-compliant w/o Thermal Break" Then
                            nPartWidth = 0.25
                        End If
                        Call CreatePartGeoBOM_GetCompSettings(nPartWidth, 1.0625, 0.8125, 1.0625, 0, nHoleModLeft, 0, nHoleModRight, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSettings)
                        Call CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sCutFrom, 0, oCompSettings, oWindow, oAssembly, oSegs, oSeg, al_GeoBomInstructions)
                        '---
                        sCutFrom = "Interior Stop"
                        sPartNumber = "2759"
                        sPartDescription = BOM_CreatePartDescription(sCutFrom, sInteriorSpecies_BackendName, "", sSeg, False)
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Frame Species", sFrameSpecies_BackendName))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSpecies_BackendName))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color", sInteriorColor))
                        nPartWidth = 0
                        If bTransom = True Then
                            nPartWidth = 1.0625
                        ElseIf bVistaluxeComplementary AndAlso (sDoorSill = "Aluminum" Or sDoorSill = "Mahogany" Or sDoorSill = "Oak" Or sDoorSill = "Custom Species Wood Sill") Then
                            nPartWidth = 0.75
                        ElseIf sDoorSill = "Aluminum" Or sDoorSill = "Mahogany" Or sDoorSill = "Oak" Or sDoorSill = "Custom Species Wood Sill" Then
                            nPartWidth = 0.96875
                        ElseIf sDoorSill = "Aluminum Low Profile" Then
                            nPartWidth = 0.75
                        ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                            nPartWidth = 0.5
                        ElseIf sDoorSill = "ADA-compliant w/o Thermal Break" Then
                            nPartWidth = 0.25
                        End If
                        Call CreatePartGeoBOM_GetCompSettings(nPartWidth, 0.75, 0.75, 0.75, 0, -0.8125, -1.0625, -0.8125, "", "", "", "SD", "", "", "", "", "", "", "SL", "", "", "", oCompSettings)
                        Call CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sCutFrom, 0, oCompSettings, oWindow, oAssembly, oSegs, oSeg, al_GeoBomInstructions)
                        '--------------------
                    End If
                End If
                '---
                ' Exterior Nosing
                If bMotisComplementary Or bVistaluxeComplementary Then
                    sCutFrom = "Exterior Nosing"
                    sPartNumber = "9999"
                    If sDoorOperation = "Outswing" Then
                        sPartNumber = "BU608"
                    ElseIf sFrameThickness = "1 3/4""" Then
                        ' The nosing table matches exact trim widths. With 1 3/4" thickness,
                        ' 5.5625 and 7.5625 both give BU602. The second value in each pair is 2
                        ' more than the first, and only those larger widths also receive the 2"
                        ' frame extension BU670 below.
                        Select Case nTrimExtensionJambWidth
                            Case 4.5625, 5.0625
                                sPartNumber = "BU600"
                            Case 5.5625, 7.5625
                                sPartNumber = "BU602"
                            Case 6.0625, 8.0625
                                sPartNumber = "BU669"
                            Case 6.5625, 8.5625
                                sPartNumber = "BU603"
                            Case 6.6875, 8.6875
                                sPartNumber = "BU609"
                            Case 6.8125
                                sPartNumber = "BU510"
                            Case 7, 9
                                sPartNumber = "BU604"
                        End Select
                    ElseIf sFrameThickness = "2 1/4""" Then
                        Select Case nTrimExtensionJambWidth
                            Case 5.0625
                                sPartNumber = "BU600"
                            Case 6.0625, 8.0625
                                sPartNumber = "BU602"
                            Case 6.5625, 8.5625
                                sPartNumber = "BU669"
                            Case 7.0625, 9.0625
                                sPartNumber = "BU603"
                            Case 7.1875, 9.1875
                                sPartNumber = "BU609"
                            Case 7.3125
                                sPartNumber = "BU510"
                            Case 7.5, 9.5
                                sPartNumber = "BU604"
                        End Select
                    End If
                    sPartDescription = BOM_CreatePartDescription(sCutFrom, "", sExteriorColor, sSeg, False)
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color", sExteriorColor))
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sExteriorColorCode))
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sExteriorColorAbbr))
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color_QA", sExteriorColor_QA))
                    al_GeoBomInstructions.AddRange(AddBevelAndEdgeAngleInstructions(nCutFromDimCW, nCutFromDimCC))
                    If sJoinCW <> "" AndAlso sDoorOperation = "Inswing" Then
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("GeoBomSegJoinCWIndex", sJoinCW))
                    End If
                    '---
                    If bExteriorDoor = True Then
                        nHEADtoJAMin = 0
                        If sDoorOperation = "Inswing" Then
                            If sDoorSill.StartsWith("Aluminum") AndAlso bVistaluxeComplementary Then
                                nHEADtoJAMin = 0
                            ElseIf sDoorSill.StartsWith("Aluminum") Then
                                nHEADtoJAMin = -1.296875
                            ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                                nHEADtoJAMin = -0.46875
                            ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And sPartNumber = "BU600" And sFrameThickness = "1 3/4""" Then
                                nHEADtoJAMin = -1.205
                            ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And sPartNumber = "BU602" And sFrameThickness = "1 3/4""" Then
                                nHEADtoJAMin = -1.119
                            ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And sPartNumber = "BU669" And sFrameThickness = "1 3/4""" Then
                                nHEADtoJAMin = -1.079
                            ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And sPartNumber = "BU603" And sFrameThickness = "1 3/4""" Then
                                nHEADtoJAMin = -1.033
                            ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And sPartNumber = "BU609" And sFrameThickness = "1 3/4""" Then
                                nHEADtoJAMin = -1.023
                            ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And sPartNumber = "BU510" And sFrameThickness = "1 3/4""" Then
                                nHEADtoJAMin = -1.015625
                            ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And sPartNumber = "BU604" And sFrameThickness = "1 3/4""" Then
                                nHEADtoJAMin = -0.996
                            ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And sPartNumber = "BU600" And sFrameThickness = "2 1/4""" Then
                                nHEADtoJAMin = -1.158
                            ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And sPartNumber = "BU602" And sFrameThickness = "2 1/4""" Then
                                nHEADtoJAMin = -1.074
                            ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And sPartNumber = "BU669" And sFrameThickness = "2 1/4""" Then
                                nHEADtoJAMin = -1.033
                            ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And sPartNumber = "BU603" And sFrameThickness = "2 1/4""" Then
                                nHEADtoJAMin = -0.988
                            ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And sPartNumber = "BU609" And sFrameThickness = "2 1/4""" Then
                                nHEADtoJAMin = -0.977
                            ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And sPartNumber = "BU510" And sFrameThickness = "2 1/4""" Then
                                nHEADtoJAMin = -0.96875
                            ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And sPartNumber = "BU604" And sFrameThickness = "2 1/4""" Then
                                nHEADtoJAMin = -0.95
                            ElseIf sDoorSill.Contains("Adjustable") And sPartNumber = "BU600" Then
                                nHEADtoJAMin = -0.59375
                            ElseIf sDoorSill.Contains("Adjustable") And sPartNumber = "BU602" Then
                                nHEADtoJAMin = -0.5
                            ElseIf sDoorSill.Contains("Adjustable") And sPartNumber = "BU669" Then
                                nHEADtoJAMin = -0.359375
                            ElseIf sDoorSill.Contains("Adjustable") And sPartNumber = "BU603" Then
                                nHEADtoJAMin = -0.40625
                            ElseIf sDoorSill.Contains("Adjustable") And sPartNumber = "BU609" Then
                                nHEADtoJAMin = -0.40625
                            ElseIf sDoorSill.Contains("Adjustable") And sPartNumber = "BU510" Then
                                nHEADtoJAMin = -0.40625
                            ElseIf sDoorSill.Contains("Adjustable") And sPartNumber = "BU604" Then
                                nHEADtoJAMin = -0.40625
                            End If
                        ElseIf sDoorOperation = "Outswing" Then
                            If bVistaluxeComplementary AndAlso sDoorSill = "Aluminum" Then
                                nHEADtoJAMin = -0.4375
                            ElseIf sDoorSill = "Aluminum" Then
                                nHEADtoJAMin = -0.6875
                            ElseIf sDoorSill = "Mahogany" Or sDoorSill = "Oak" Or sDoorSill = "Custom Species Wood Sill" Then
                                nHEADtoJAMin = -0.65625
                            ElseIf sDoorSill = "Aluminum Low Profile" Then
                                nHEADtoJAMin = -0.4375
                            ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                                nHEADtoJAMin = -0.5
                            ElseIf sDoorSill = "ADA-compliant w/o Thermal Break" Then
                                nHEADtoJAMin = -0.25
                            End If
                        End If
                        '---
                        nHEADtoSILmod = -0.015625
                        If bVistaluxeComplementary = True And sDoorOperation = "Inswing" Then
                            nHEADtoSILmod = 0.0
                        End If
                        Call CreatePartGeoBOM_GetCompSettings(0, 1.3125, 1.3125, 1.3125, nHEADtoJAMin, nHEADtoSILmod, 0, nHEADtoSILmod, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oCompSettings)
                    Else
                        ' Non-door units get a uniform 1.3125 in the first four slots and no end
                        ' codes, so their nosing is cut without the sill-specific end offsets.
                        Call CreatePartGeoBOM_GetCompSettings(1.3125, 1.3125, 1.3125, 1.3125, 0, 0, 0, 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
                    End If
                    Call CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Aluminum Extrusion", sCutFrom, 0, oCompSettings, oWindow, oAssembly, oSegs, oSeg, al_GeoBomInstructions)
                    '---
                    If sDoorOperation = "Inswing" And ((sFrameThickness = "1 3/4""" And (nTrimExtensionJambWidth = 7.5625 Or nTrimExtensionJambWidth = 8.0625 Or nTrimExtensionJambWidth = 8.5625 Or nTrimExtensionJambWidth = 8.6875 Or nTrimExtensionJambWidth = 9)) Or (sFrameThickness = "2 1/4""" And (nTrimExtensionJambWidth = 8.0625 Or nTrimExtensionJambWidth = 8.5625 Or nTrimExtensionJambWidth = 9.0625 Or nTrimExtensionJambWidth = 9.1875 Or nTrimExtensionJambWidth = 9.5))) Then
                        sCutFrom = "Frame Extension 2"""
                        sPartNumber = "BU670"
                        sPartDescription = BOM_CreatePartDescription(sCutFrom, "", sExteriorColor, sSeg, False)
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color", sExteriorColor))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sExteriorColorCode))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sExteriorColorAbbr))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color_QA", sExteriorColor_QA))
                        al_GeoBomInstructions.AddRange(AddBevelAndEdgeAngleInstructions(nCutFromDimCW, nCutFromDimCC))
                        If sJoinCW <> "" AndAlso sDoorOperation = "Inswing" Then
                            al_GeoBomInstructions.Add(New MultilevelBomInstruction("GeoBomSegJoinCWIndex", sJoinCW))
                        End If
                        If bExteriorDoor = True Then
                            Call CreatePartGeoBOM_GetCompSettings(0, 0.867502, 0.867502, 0.867502, nHEADtoJAMin, 0.0625, 0.0625, 0.0625, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", oCompSettings)
                        Else
                            Call CreatePartGeoBOM_GetCompSettings(0.867502, 0.867502, 0.867502, 0.867502, 0.0625, 0.0625, 0.0625, 0.0625, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
                        End If
                        Call CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Aluminum Extrusion", sCutFrom, 0, oCompSettings, oWindow, oAssembly, oSegs, oSeg, al_GeoBomInstructions)
                    End If
                End If

                '---
                ' Exterior Casing
                If bAmesbury Or (bHeritageSeries And sCladProfile = "Yes") Then
                    sCutFrom = "Exterior Casing"
                    sPartNumber = "2625"
                    If sCladProfile = "Yes" Then
                        sPartNumber = "2715"
                    End If
                    sPartDescription = BOM_CreatePartDescription(sCutFrom, sExteriorSpecies, "", sSeg, False)
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Frame Species", sFrameSpecies_BackendName))
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSpecies_BackendName))
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Exterior Species", sExteriorSpecies))
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color", sExteriorColor))
                    '---
                    If sDoorOperation = "Inswing" Then
                        If sSeg = "Head" Then
                            nExtLength = oSeg.CompLength - 0.25
                        ElseIf sSeg = "LeftSide" Or sSeg = "RightSide" Then
                            If sDoorSill.StartsWith("Aluminum") Then
                                nExtLength = oSeg.CompLength - 1.40625
                            ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And nJambDepth = 4.5625 Then
                                nExtLength = oSeg.CompLength - 0.78125
                            ElseIf (sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill") And nJambDepth > 4.5625 Then
                                nExtLength = oSeg.CompLength - 0.609375
                            ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                                nExtLength = oSeg.CompLength - 0.625
                            ElseIf sDoorSill = "No Sill" Then
                                nExtLength = oSeg.CompLength - 0.125
                            End If
                        End If
                    ElseIf sDoorOperation = "Outswing" Then
                        If sSeg = "Head" Then
                            nExtLength = oSeg.CompLength
                        ElseIf sSeg = "LeftSide" Or sSeg = "RightSide" Then
                            If sDoorSill = "Aluminum" Then
                                nExtLength = oSeg.CompLength - 0.65625
                            ElseIf sDoorSill = "Aluminum Low Profile" Then
                                nExtLength = oSeg.CompLength - 0.4375
                            ElseIf sDoorSill = "Mahogany" Or sDoorSill = "Oak" Or sDoorSill = "Custom Species Wood Sill" Then
                                nExtLength = oSeg.CompLength - 0.4375
                            ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                                nExtLength = oSeg.CompLength - 0.484375
                            ElseIf sDoorSill = "ADA-compliant w/o Thermal Break" Then
                                nExtLength = oSeg.CompLength - 0.234375
                            ElseIf sDoorSill = "No Sill" Then
                                nExtLength = oSeg.CompLength
                            End If
                        End If
                    End If
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Cut Length", nExtLength))
                    CreatePartByLookup(oAssembly, "Wood Part", sPartNumber, sPartNumber, sPartDescription, 1, "", sCutFrom, sProductSequenceCodeFrame, al_GeoBomInstructions, Nothing)
                    '---
                End If
                '---
                ' Exterior Cladding
                If bAmesbury And sDoorOperation = "Inswing" Then
                    sPartNumber = "B0012"
                    Select Case nJambDepth
                        Case 4.5625
                            sPartNumber = "B0009"
                        Case 6.5625
                            sPartNumber = "B0010"
                        Case 7
                            sPartNumber = "B0011"
                    End Select
                    If sSeg = "Head" Then
                        nExtLength = oSeg.CompLength - 2.125
                    ElseIf sSeg = "LeftSide" Or sSeg = "RightSide" Then
                        If sDoorSill.StartsWith("Aluminum") Then
                            nExtLength = oSeg.CompLength - 2.34375
                        ElseIf sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill" Then
                            nExtLength = oSeg.CompLength - 2.25
                        ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                            nExtLength = oSeg.CompLength - 1.5625
                        ElseIf sDoorSill = "No Sill" Then
                            nExtLength = oSeg.CompLength - 1.0625
                        End If
                    End If
                    sPartDescription = BOM_CreatePartDescription("Cladding", "", sExteriorColor, sSeg, False)
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Cut Length", nExtLength))
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color", sExteriorColor))
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                    CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, sPartDescription, 1, sExteriorColor, "Frame Extrusion", sProductSequenceCodeFrame, al_GeoBomInstructions, Nothing)
                End If
                '---
                If nQty_WeatherstripRunForLocking > 0 Then
                    If sDoorOperation = "Inswing" And (sHingingBackendValue.Contains("S") Or sHingingBackendValue = "SDLT") And sDoorSill.Contains("Adjustable") Then

                    ElseIf sDoorOperation = "Outswing" Then
                        ' An outswing door gets one interior filler cover per panel whose own
                        ' hinging is "S" or "SDLT". nHEADtoJAMin is reassigned here as the side
                        ' deduction for the sill type, replacing any nosing value from earlier in
                        ' the segment.
                        For nIndexFiller = 0 To (nNumberOfIdenticalSashes_InFixeds - 1)
                            If sSashHinging(nIndexFiller) = "S" Or sSashHinging(nIndexFiller) = "SDLT" Then
                                sCutFrom = "Interior Filler Cover"
                                sPartNumber = "2797"
                                sPartDescription = BOM_CreatePartDescription(sCutFrom, sInteriorSpecies_BackendName, "", sSeg, False)
                                al_GeoBomInstructions.Add(New MultilevelBomInstruction("Frame Species", sFrameSpecies_BackendName))
                                al_GeoBomInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSpecies_BackendName))
                                al_GeoBomInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                                al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color", sInteriorColor))
                                '---
                                nHEADtoJAMin = 0
                                If bTransom = True Then
                                    nHEADtoJAMin = -1.5625
                                ElseIf sDoorSill = "Aluminum" Or sDoorSill = "Mahogany" Or sDoorSill = "Oak" Or sDoorSill = "Custom Species Wood Sill" Then
                                    nHEADtoJAMin = -1.8375
                                ElseIf sDoorSill = "Aluminum Low Profile" Then
                                    nHEADtoJAMin = -1.61875
                                ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                                    nHEADtoJAMin = -0.5
                                ElseIf sDoorSill = "ADA-compliant w/o Thermal Break" Then
                                    nHEADtoJAMin = -0.25
                                End If
                                ' Head covers deduct 3.125 from the segment for transoms or single
                                ' panels. Otherwise each cover takes its panel's width minus
                                ' 0.8125. Side covers take the segment minus 2.0625, plus the
                                ' negative sill deduction. For example, 80 with an aluminum sill
                                ' gives 80 - 2.0625 - 1.8375 = 76.1.
                                nExtLength = 0
                                If sSeg = "Head" Then
                                    If bTransom = True Then
                                        nExtLength = oSeg.CompLength - 3.125
                                    ElseIf nNumberOfIdenticalSashes_InFixeds = 1 Then
                                        nExtLength = oSeg.CompLength - 3.125
                                    Else
                                        nExtLength = nSash_SectionWidth(nIndexFiller) - 0.8125
                                    End If
                                ElseIf sSeg = "LeftSide" Or sSeg = "RightSide" Then
                                    nExtLength = oSeg.CompLength - 2.0625
                                    If bTransom = True Then
                                        nExtLength = nExtLength + nHEADtoJAMin
                                    Else
                                        nExtLength = nExtLength + nHEADtoJAMin
                                    End If
                                End If
                                sPartDescription = BOM_CreatePartDescription(sCutFrom, "", "", sSeg, False)
                                al_GeoBomInstructions.Add(New MultilevelBomInstruction("Cut Length", nExtLength))
                                CreatePartByLookup(oAssembly, "Wood Part", sPartNumber, sPartNumber, sPartDescription, 1, "", sCutFrom, sProductSequenceCodeFrame, al_GeoBomInstructions, Nothing)
                                '---
                            End If
                        Next nIndexFiller
                    End If
                    '---
                    sCutFrom = "Stationary Panel Filler" 'new entry of sCutFrom variable. do not change it.
                    If sFrameThickness = "1 3/4""" Then
                        sPartNumber = "B5620"
                    Else
                        sPartNumber = "B5621"
                    End If
                    nExtLength = 0
                    sCutFrom_WeatherStripCover = "Stationary Panel Filler Cover"
                    sWeatherstripLookupNumber = "B5013"
                    nWeatherstripLookupLength = 0
                    ' On the head, or the sill of a transom, one filler is used. Two are used when
                    ' there are more than 2 sashes and more than 1 run; for example, 3 sashes with
                    ' 2 runs gives 2. Transom lengths deduct from the segment. Other cases size
                    ' from the OSM width. Multiple panel widths reset the quantity to 1 and use
                    ' the full segment length.
                    If sSeg = "Head" Or (sSeg = "Sill" AndAlso bTransom) Then
                        nQty_FillerPc = 1.0
                        If nNumberOfIdenticalSashes_InFixeds > 2 And nQty_WeatherstripRunForLocking > 1 Then
                            nQty_FillerPc = 2
                        End If
                        If bTransom = True Then
                            If bComplementaryProducts = True Then
                                nExtLength = oSeg.CompLength - 1.75
                                nWeatherstripLookupLength = oSeg.CompLength - 2.625
                            Else
                                nExtLength = oSeg.CompLength - 1.96875
                                nWeatherstripLookupLength = oSeg.CompLength - 2.84375
                            End If
                        ElseIf (sDoorOperation = "Inswing" And nNumberOfIdenticalSashes_InFixeds > 0) Or (sDoorOperation = "Outswing" And nNumberOfIdenticalSashes_InFixeds = 1) Then
                            nExtLength = nPerimOSMwidth - 0.0625
                            nWeatherstripLookupLength = nPerimOSMwidth - 0.8125
                        ElseIf sDoorOperation = "Outswing" And nNumberOfIdenticalSashes_InFixeds = 2 Then
                            nExtLength = nPerimOSMwidth - 0
                        End If
                        If bMultiplePanelWidths = True Then
                            nQty_FillerPc = 1.0
                            nExtLength = oSeg.CompLength
                            nWeatherstripLookupLength = oSeg.CompLength
                        End If
                    ElseIf sSeg = "LeftSide" Or sSeg = "RightSide" Then
                        nQty_FillerPc = nQty_WeatherstripRunForLocking
                        If bTransom = True Then
                            nExtLength = oSeg.CompLength - 1.75
                            If sDoorOperation = "Inswing" Then
                                If bComplementaryProducts = True Then
                                    nExtLength = oSeg.CompLength - 1.5
                                    nWeatherstripLookupLength = oSeg.CompLength - 3.0
                                Else
                                    nWeatherstripLookupLength = oSeg.CompLength - 3.03125
                                End If
                            ElseIf sDoorOperation = "Outswing" Then
                                nWeatherstripLookupLength = oSeg.CompLength - 2.75
                            End If
                        Else
                            If sDoorOperation = "Inswing" Then
                                If sDoorSill.StartsWith("Aluminum") Then
                                    nExtLength = oSeg.CompLength - 2.59375
                                    nWeatherstripLookupLength = oSeg.CompLength - 3.15625
                                ElseIf sDoorSill.Contains("Adjustable") Then
                                    nExtLength = oSeg.CompLength - 1.71875
                                    nWeatherstripLookupLength = oSeg.CompLength - 1.796875
                                ElseIf sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill" Then
                                    nExtLength = oSeg.CompLength - 2.25
                                    nWeatherstripLookupLength = oSeg.CompLength - 2.328125
                                ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                                    nExtLength = oSeg.CompLength - 1.25
                                    nWeatherstripLookupLength = oSeg.CompLength - 1.828125
                                ElseIf sDoorSill = "No Sill" Then
                                    nExtLength = oSeg.CompLength - 0.75
                                    nWeatherstripLookupLength = oSeg.CompLength - 1.3125
                                End If
                            ElseIf sDoorOperation = "Outswing" Then
                                If sDoorSill = "Aluminum" Or sDoorSill = "Mahogany" Or sDoorSill = "Oak" Or sDoorSill = "Custom Species Wood Sill" Then
                                    nExtLength = oSeg.CompLength - 1.859375
                                ElseIf sDoorSill = "Aluminum Low Profile" Then
                                    nExtLength = oSeg.CompLength - 1.640625
                                ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                                    nExtLength = oSeg.CompLength - 1.5625
                                ElseIf sDoorSill = "ADA-compliant w/o Thermal Break" Then
                                    nExtLength = oSeg.CompLength - 1.3125
                                ElseIf sDoorSill = "No Sill" Then
                                    nExtLength = oSeg.CompLength - 1.5625
                                End If
                            End If
                        End If
                    End If
                    ' The filler is added as a vinyl component. Its quantity is nQty_FillerPc, so
                    ' one side segment can carry several identical pieces, one for each locking
                    ' run.
                    sPartDescription = BOM_CreatePartDescription(sCutFrom, "", "", sSeg, False)
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Cut Length", nExtLength))
                    CreatePartByLookup(oAssembly, "Vinyl Component", sPartNumber, sPartNumber, sPartDescription, nQty_FillerPc, "", sCutFrom, sProductSequenceCodeFrame, al_GeoBomInstructions, Nothing)
                    '---
                    If sDoorOperation = "Inswing" And Not (sSeg = "Sill" AndAlso bTransom) Then
                        sWeatherstripPartDescription = BOM_CreatePartDescription(sCutFrom_WeatherStripCover, "", sWeatherstripColor, sSeg, False)
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Cut Length", nWeatherstripLookupLength))
                        CreatePartByLookup(oAssembly, "Weatherstrip", sWeatherstripLookupNumber, sWeatherstripLookupNumber, sWeatherstripPartDescription, nQty_FillerPc, sWeatherstripColor, sCutFrom_WeatherStripCover, sProductSequenceCodeFrame, al_GeoBomInstructions, Nothing)
                        '---
                        nQty_FillerPc = 0
                        If (nNumberOfIdenticalSashes_InFixeds = 2 Or nNumberOfIdenticalSashes_InFixeds = 3) And nNumberOfIdenticalSashes_InFixeds = nQty_WeatherstripRunForLocking Then
                            nQty_FillerPc = 1
                        ElseIf nNumberOfIdenticalSashes_InFixeds = 4 And nQty_WeatherstripRunForLocking = 3 Then
                            nQty_FillerPc = 1
                        ElseIf nNumberOfIdenticalSashes_InFixeds = 4 And nQty_WeatherstripRunForLocking = 4 Then
                            nQty_FillerPc = 2
                        End If
                        If sSeg = "Head" And nQty_FillerPc > 0 Then
                            sCutFrom = "Stationary Panel Filler" 'new entry of sCutFrom variable. do not change it.
                            If sFrameThickness = "1 3/4""" Then
                                sPartNumber = "B5620"
                            Else
                                sPartNumber = "B5621"
                            End If
                            nExtLength = 0
                            sCutFrom_WeatherStripCover = "Stationary Panel Filler Cover"
                            sWeatherstripLookupNumber = "B5013"
                            nWeatherstripLookupLength = 0
                            If sDoorOperation = "Inswing" Then
                                nExtLength = nPerimOSMwidth - 0.046875
                                nWeatherstripLookupLength = nPerimOSMwidth - 0.9375
                            ElseIf sDoorOperation = "Outswing" Then
                                nExtLength = nPerimOSMwidth - 0.03125
                                nWeatherstripLookupLength = nPerimOSMwidth - 0.84375
                            End If
                            If bMultiplePanelWidths = True Then
                                nQty_FillerPc = 1.0
                                nExtLength = oSeg.CompLength
                                nWeatherstripLookupLength = oSeg.CompLength
                            End If
                            sPartDescription = BOM_CreatePartDescription(sCutFrom, "", "", sSeg, False)
                            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Cut Length", nExtLength))
                            CreatePartByLookup(oAssembly, "Vinyl Component", sPartNumber, sPartNumber, sPartDescription, nQty_FillerPc, "", sCutFrom, sProductSequenceCodeFrame, al_GeoBomInstructions, Nothing)
                            '---
                            sWeatherstripPartDescription = BOM_CreatePartDescription(sCutFrom_WeatherStripCover, "", sWeatherstripColor, sSeg, False)
                            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Cut Length", nWeatherstripLookupLength))
                            CreatePartByLookup(oAssembly, "Weatherstrip", sWeatherstripLookupNumber, sWeatherstripLookupNumber, sWeatherstripPartDescription, nQty_FillerPc, sWeatherstripColor, sCutFrom_WeatherStripCover, sProductSequenceCodeFrame, al_GeoBomInstructions, Nothing)
                        End If
                    End If
                    '--------------------
                    If oSeg.Orientation.ToString() = "Sill" And (bStackTransom Or bMotisTransomID214 Or bVLTransomID134 Or bVLTransomID214) Then
                        sCutFrom = "Exterior Stop"
                        sPartDescription = "Exterior Sill Stop"
                        sPartNumber = "BU846"
                        nExtLength = oWindow.Width - 1.3125 - 1.3125
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color", sExteriorColor))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sExteriorColorCode))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sExteriorColorAbbr))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color_QA", sExteriorColor_QA))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Cut Length", nExtLength))
                        If oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "VistaLuxe Collection" Then
                            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                        End If
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                        If sJoinCW <> "" Then
                            al_GeoBomInstructions.Add(New MultilevelBomInstruction("GeoBomSegJoinCWIndex", sJoinCW))
                        End If
                        Call CreatePartGeoBOM_GetCompSettings(0.628, 0, 0, 0, -1.0928, -1.3125, -1.3125, -1.3125, "", "", "", "", "", "", "", "", "SL", "SL", "SL", "", "", "", oCompSettings)
                        Call CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Aluminum Extrusion", sCutFrom, 0, oCompSettings, oWindow, oAssembly, oSegs, oSeg, al_GeoBomInstructions)
                        ' Jamb depths of 6.5625 or more get a second stop cut to the width minus
                        ' 0.8125 at each end (36 gives 34.375), plus one tape part added with a
                        ' fixed quantity of 0.001.
                        If nJambDepth >= 6.5625 Then
                            sCutFrom = "Exterior Stop"
                            sPartDescription = "Exterior Sill Stop"
                            nExtLength = oWindow.Width - 0.8125 - 0.8125
                            sPartNumber = "BU846"
                            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color", sExteriorColor))
                            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sExteriorColorCode))
                            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sExteriorColorAbbr))
                            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color_QA", sExteriorColor_QA))
                            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Cut Length", nExtLength))
                            If oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "VistaLuxe Collection" Then
                                al_GeoBomInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishType))
                            End If
                            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                            If sJoinCW <> "" Then
                                al_GeoBomInstructions.Add(New MultilevelBomInstruction("GeoBomSegJoinCWIndex", sJoinCW))
                            End If
                            Call CreatePartGeoBOM_GetCompSettings(0.628, 0, 0, 0, -0.8125, -0.8125, -0.8125, -0.8125, "", "", "", "", "", "", "", "", "SL", "SL", "SL", "", "", "", oCompSettings)
                            Call CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Aluminum Extrusion", sCutFrom, 0, oCompSettings, oWindow, oAssembly, oSegs, oSeg, al_GeoBomInstructions)

                            CreatePartByLookup(oAssembly, "Foam", "BAD", "5144820", "Tape 1/32x1-1/16", 0.001, "", "Tape", sProductSequenceCodeFrame, Nothing, Nothing)
                        End If
                        ' Each transom sill adds two foam wedges. The glazing tape quantity
                        ' converts twice the segment length less 2.625 into feet, then divides by
                        ' 45. For example, 92.625 gives ((90 × 2) / 12) / 45 = 0.333.
                        ' nQty_FillerPc is reused here only as a holder for that quantity.
                        CreatePartByLookup(oAssembly, "Foam", "BFMUL", "5094480", "Foam Wedge", 2, "", "Foam Wedge", sProductSequenceCodeFrame, Nothing, Nothing)
                        nQty_FillerPc = (((oSeg.CompLength - 2.625) * 2) / 12) / 45
                        CreatePartByLookup(oAssembly, "Foam", "BFMMS", "5054550", "Glazing Tape 3/16x5/16", nQty_FillerPc, "", "Glazing Tape", sProductSequenceCodeFrame, Nothing, Nothing)
                    End If
                    '--------------------
                ElseIf bAllStat = False Then
                    sCutFrom = "Arloc Weatherstrip"
                    sPartNumber = "B5603"
                    If bIsCornerUnit Then
                        sPartNumber = "B5054"
                    End If
                    nExtLength = 0
                    ' Head and sill Arloc lengths depend on swing, VistaLuxe and French hinging.
                    ' Inswing non-VistaLuxe non-French uses the OSM width + 0.0625. Outswing
                    ' French uses twice the OSM width + 1.125; for example, OSM 30 gives 61.125.
                    ' Multiple panel widths override all of these with the full segment length.
                    If sSeg = "Head" Or sSeg = "Sill" Then
                        If sDoorOperation = "Inswing" Then
                            If bVistaluxeComplementary = True Then
                                If bFrenchHinged = True Then
                                    nExtLength = nPerimOSMwidth - 0.71875
                                Else
                                    nExtLength = oSeg.CompLength - 1.5
                                End If
                            Else
                                If bFrenchHinged = True Then
                                    nExtLength = oSeg.CompLength - 1.5
                                Else
                                    nExtLength = nPerimOSMwidth + 0.0625
                                End If
                            End If
                        ElseIf sDoorOperation = "Outswing" Then
                            If bFrenchHinged = True Then
                                nExtLength = (nPerimOSMwidth * 2) + 1.125
                            Else
                                nExtLength = nPerimOSMwidth + 0.28125
                            End If
                        End If
                        If bMultiplePanelWidths = True Then
                            nExtLength = oSeg.CompLength
                        End If
                    ElseIf (sSeg = "LeftSide" Or sSeg = "RightSide") AndAlso nNumberOfIdenticalSashes_InFixeds > 0 Then
                        If sDoorOperation = "Inswing" Then
                            If sDoorSill.StartsWith("Aluminum") AndAlso bVistaluxeComplementary = True Then
                                nExtLength = oSeg.CompLength - 1.890625
                            ElseIf sDoorSill.StartsWith("Aluminum") Then
                                nExtLength = oSeg.CompLength - 1.375
                            ElseIf sDoorSill.Contains("Adjustable") Then
                                nExtLength = oSeg.CompLength - 1.75
                            ElseIf sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill" Then
                                nExtLength = oSeg.CompLength - 2.46875
                            ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" AndAlso bVistaluxeComplementary Then
                                nExtLength = oSeg.CompLength - 1.53125
                            ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                                nExtLength = oSeg.CompLength - 1.375
                            ElseIf sDoorSill = "No Sill" Then
                                nExtLength = oSeg.CompLength - 1.875
                            End If
                        ElseIf sDoorOperation = "Outswing" Then
                            If sDoorSill = "Aluminum" AndAlso bVistaluxeComplementary Then
                                nExtLength = oSeg.CompLength - 1.859375
                            ElseIf sDoorSill.Contains("ADA") AndAlso bVistaluxeComplementary Then
                                nExtLength = oSeg.CompLength - 1.609375
                            ElseIf sDoorSill = "Aluminum" Then
                                nExtLength = oSeg.CompLength - 2.03125
                            ElseIf sDoorSill = "Aluminum Low Profile" Then
                                nExtLength = oSeg.CompLength - 1.8125
                            ElseIf sDoorSill = "Oak" Or sDoorSill = "Mahogany" Or sDoorSill = "Custom Species Wood Sill" Then
                                nExtLength = oSeg.CompLength - 1.59375
                            ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                                nExtLength = oSeg.CompLength - 1.5625
                            ElseIf sDoorSill = "ADA-compliant w/o Thermal Break" Then
                                nExtLength = oSeg.CompLength - 1.3125
                            ElseIf sDoorSill = "No Sill" Then
                                nExtLength = oSeg.CompLength - 0.8125
                            End If
                        End If
                    End If
                    sPartDescription = BOM_CreatePartDescription(sCutFrom, "", sWeatherstripColor, sSeg, False)
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Cut Length", nExtLength))
                    CreatePartByLookup(oAssembly, "Weatherstrip", sPartNumber, sPartNumber, sPartDescription, 1, sWeatherstripColor, sCutFrom, sProductSequenceCodeFrame, al_GeoBomInstructions, Nothing)
                    '---
                    If bExteriorDoor And sDoorOperation = "Inswing" And (sSeg = "LeftSide" Or sSeg = "RightSide") Then
                        CreatePartByLookup(oAssembly, "Weatherstrip", "B5602", "5069450", "Weatherstrip Backer Rod", 1, "", "Weatherstrip Backer Rod", sProductSequenceCodeFrame, Nothing, Nothing)
                        CreatePartByLookup(oAssembly, "Weatherstrip", "B5618", "5156100", "Weatherstrip End Plug", 1, "", "Weatherstrip End Plug", sProductSequenceCodeFrame, Nothing, Nothing)
                        CreatePartByLookup(oAssembly, "Weatherstrip", "B5830", "5152640", "Weatherstrip Pile Pad", 1, "", "Weatherstrip Pile Pad", sProductSequenceCodeFrame, Nothing, Nothing)
                    End If
                    '---
                End If
                ' A screen channel needs a channel color, a screen other than "No Screen - No
                ' Prep", a screen track not answered "No", and an inswing door. Because transom
                ' handling can rewrite sHingingBackendValue, the real Hinging answer is read again
                ' here for the astragal lookups.
                If sScreenChannelColor <> "" And sScreen <> "No Screen - No Prep" And sScreenTrack <> "No" And sDoorOperation = "Inswing" Then
                    Dim sDoorSwingReal As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
                    Dim sAstragal1 As String = CommonConstants.PK_LookupAttribute(oWindow, "421", sDoorSwingReal, "Astragal 1", "-")
                    Dim sAstragal2 As String = CommonConstants.PK_LookupAttribute(oWindow, "421", sDoorSwingReal, "Astragal 2", "-")
                    Dim sAstragal3 As String = CommonConstants.PK_LookupAttribute(oWindow, "421", sDoorSwingReal, "Astragal 3", "-")
                    ' The astragal attributes looked up for the real hinging code decide whether
                    ' each side gets a channel. A "Stop" astragal 1 suppresses the left side. A
                    ' "Stop" astragal 2 or 3 suppresses the right side. The head is never
                    ' suppressed by these tests.
                    Dim bCreateScreenChannel As Boolean = True
                    If sAstragal1 = "Stop" AndAlso sSeg = "LeftSide" Then
                        bCreateScreenChannel = False
                    ElseIf sAstragal2 = "Stop" AndAlso sSeg = "RightSide" Then
                        bCreateScreenChannel = False
                    ElseIf sAstragal3 = "Stop" AndAlso sSeg = "RightSide" Then
                        bCreateScreenChannel = False
                    End If

                    If bCreateScreenChannel Then
                        ' B1052 is the default channel. Amesbury, a clad profile, or Heritage with
                        ' jamb depth of 5.375 or more switches to B1054, which uses larger
                        ' deductions on the head and smaller ones on the sides.
                        sCutFrom = "Aluminum Screen Channel"
                        sPartNumber = "B1052"
                        If bAmesbury Or sCladProfile = "Yes" Or (bHeritageSeries And nJambDepth >= 5.375) Then
                            sPartNumber = "B1054"
                        End If
                        If sSeg = "Head" Then
                            nExtLength = oSeg.CompLength - 1.625
                            If sPartNumber = "B1054" Then
                                nExtLength = oSeg.CompLength - 2.21875
                            End If
                            ' With three sashes, the head channel spans the segment less one OSM
                            ' width and an end allowance. For example, a 72 head with OSM 24 and
                            ' B1052 gives 72 - (24 + 2.859375) = 45.140625. The complementary
                            ' series use 2.515625 instead.
                            If nNumberOfIdenticalSashes_InFixeds = 3 Then
                                If bMotisComplementary Or bVistaluxeComplementary Then
                                    nExtLength = oSeg.CompLength - (nPerimOSMwidth + 2.515625)
                                ElseIf sPartNumber = "B1052" Then
                                    nExtLength = oSeg.CompLength - (nPerimOSMwidth + 2.859375)
                                ElseIf sPartNumber = "B1054" Then
                                    nExtLength = oSeg.CompLength - (nPerimOSMwidth + 3.109375)
                                End If
                            End If
                        ElseIf sSeg = "LeftSide" Or sSeg = "RightSide" Then
                            If sPartNumber = "B1054" Then
                                If sDoorSill.StartsWith("Aluminum") Then
                                    nExtLength = oSeg.CompLength - 2.90625
                                ElseIf sDoorSill.Contains("Adjustable") Then
                                    nExtLength = oSeg.CompLength - 1.375
                                Else
                                    nExtLength = oSeg.CompLength - 1.625
                                End If
                            ElseIf sDoorSill.StartsWith("Aluminum") Then
                                nExtLength = oSeg.CompLength - 2.96875
                            ElseIf sDoorSill.Contains("Adjustable") Then
                                nExtLength = oSeg.CompLength - 1.4375
                            Else
                                nExtLength = oSeg.CompLength - 1.6875
                            End If
                        End If
                        sPartDescription = BOM_CreatePartDescription(sCutFrom, "", sScreenChannelColor, sSeg, False)
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Cut Length", nExtLength))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color", sScreenChannelColor))
                        '---
                        Dim sFinishTypeUpdate As String = sFinishType
                        If sFinishType.Contains("70% Fluoropolymer") = False And sFinishType <> "Anodized" Then sFinishTypeUpdate = "70% Fluoropolymer"
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Finish Type", sFinishTypeUpdate))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Milenix Color Code", sExteriorColorCode))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color Abbreviation", sExteriorColorAbbr))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Component Part Name", "Screen Channel-Complete Set"))
                        al_GeoBomInstructions.Add(New MultilevelBomInstruction("Component Part Name 2", "Screen Channel-Head"))
                        CreatePartByLookup(oAssembly, "Aluminum Extrusion", sPartNumber, sPartNumber, sPartDescription, 1, sScreenChannelColor, sCutFrom, sProductSequenceCodeFrame, al_GeoBomInstructions, Nothing)
                        '--------------------
                    End If
                End If
                '--------------------
                Dim bProhibitExtensionJambMulled As Boolean = True
                If oWindow.ParentCommon IsNot Nothing AndAlso oWindow.ParentCommon.Mulls.Count > 0 Then
                    bProhibitExtensionJambMulled = False
                End If
                sCutFrom = "Extension Jamb"
                nOffsetX = 0
                ' The extension jamb is built only for inswing doors outside the two complementary
                ' series, whose jamb depth exceeds the shared jamb base, and whose segment is
                ' approved by the RunExtendPart check for an "Extension Jamb" cut.
                If Not (bMotisComplementary Or bVistaluxeComplementary) And sDoorOperation = "Inswing" And nJambDepth > nJambBase And CreateBOMParts_ExteriorDoor_Frame_RunExtendPart(oWindow, sSeg, sCutFrom, nOffsetX) Then
                    Dim nExtensionWidthCalcDimInteriorProfile As Single = nJambDepth - nJambBase
                    Dim nExtensionWidthCalcDim_SlidingScreenNumberQuestion As Single = 0
                    ' When Jambs Exact is "No", a 1/16 tolerance (0.0625) is taken off the needed
                    ' width. If this window's mull group has other windows and any of them is not
                    ' an inswing exterior door, the tolerance drops back to 0.
                    If sJambsExact_Question_Backend = "No" Then nExtensionWidthCalcDim_SlidingScreenNumberQuestion = 0.0625
                    Dim oSMG_JambExt As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
                    If oSMG_JambExt IsNot Nothing AndAlso oSMG_JambExt.WIDs.Count > 1 Then
                        If nExtensionWidthCalcDim_SlidingScreenNumberQuestion > 0 Then
                            For Each oMulledWindow As WeltaRia.AWindow In oSMG_JambExt.WIDs
                                If oMulledWindow IsNot oWindow Then
                                    If Not (CC_IsExteriorDoor(oMulledWindow) And GetQuestionCurrentBackEndValue(oMulledWindow, "Unit", "Operation") = "Inswing") Then
                                        nExtensionWidthCalcDim_SlidingScreenNumberQuestion = 0
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If
                    Dim nExtensionWidthCalcDim As Single = nExtensionWidthCalcDimInteriorProfile - nExtensionWidthCalcDim_SlidingScreenNumberQuestion
                    '---
                    Dim nDelta As Single = 0
                    If nExtensionWidthCalcDimInteriorProfile <> 0 Then
                        If nExtensionWidthCalcDimInteriorProfile <= 2.4375 Then
                            nDelta = (nExtensionWidthCalcDimInteriorProfile / 0.0625) * 0.005468
                        Else
                            nDelta = (2.4375 / 0.0625) * 0.005468
                        End If
                    End If
                    '---
                    Dim nExtensionWidthCalc As Single = 0
                    ' Very small remaining widths map to the fixed parts 4646 (0.34375 wide) and
                    ' 4647 (0.59375 wide). Every other width starts from the full depth minus
                    ' base, before the tolerance is taken off.
                    Select Case nExtensionWidthCalcDim
                        Case Is <= 0 And sScreenTrack <> "No" And sScreenTrack <> ""
                            sPartNumber = "4646"
                            nExtensionWidthCalc = 0.34375
                        Case Is <= 1 And sScreenTrack <> "No" And sScreenTrack <> ""
                            sPartNumber = "4647"
                            nExtensionWidthCalc = 0.59375
                        Case Else
                            nExtensionWidthCalc = nExtensionWidthCalcDimInteriorProfile
                            ' With the tolerance active, the width snaps to the first standard
                            ' size within ±0.0625. For example, depth 6.5625 over base 4.5625
                            ' gives 2, and the window 1.9375 to 2.0625 contains 2, so it stays 2.
                            ' It then becomes part 4856, because 2 is not below 1.9735.
                            If nExtensionWidthCalcDim_SlidingScreenNumberQuestion > 0 Then
                                If (nExtensionWidthCalc - nExtensionWidthCalcDim_SlidingScreenNumberQuestion <= 0.4375) And (nExtensionWidthCalc + nExtensionWidthCalcDim_SlidingScreenNumberQuestion >= 0.4375) Then
                                    nExtensionWidthCalc = 0.4375
                                ElseIf (nExtensionWidthCalc - nExtensionWidthCalcDim_SlidingScreenNumberQuestion <= 0.6875) And (nExtensionWidthCalc + nExtensionWidthCalcDim_SlidingScreenNumberQuestion >= 0.6875) Then
                                    nExtensionWidthCalc = 0.6875
                                ElseIf (nExtensionWidthCalc - nExtensionWidthCalcDim_SlidingScreenNumberQuestion <= 1) And (nExtensionWidthCalc + nExtensionWidthCalcDim_SlidingScreenNumberQuestion >= 1) Then
                                    nExtensionWidthCalc = 1
                                ElseIf (nExtensionWidthCalc - nExtensionWidthCalcDim_SlidingScreenNumberQuestion <= 1.6875) And (nExtensionWidthCalc + nExtensionWidthCalcDim_SlidingScreenNumberQuestion >= 1.6875) Then
                                    nExtensionWidthCalc = 1.6875
                                ElseIf (nExtensionWidthCalc - nExtensionWidthCalcDim_SlidingScreenNumberQuestion <= 2) And (nExtensionWidthCalc + nExtensionWidthCalcDim_SlidingScreenNumberQuestion >= 2) Then
                                    nExtensionWidthCalc = 2
                                ElseIf (nExtensionWidthCalc - nExtensionWidthCalcDim_SlidingScreenNumberQuestion <= 2.125) And (nExtensionWidthCalc + nExtensionWidthCalcDim_SlidingScreenNumberQuestion >= 2.125) Then
                                    nExtensionWidthCalc = 2.125
                                ElseIf (nExtensionWidthCalc - nExtensionWidthCalcDim_SlidingScreenNumberQuestion <= 2.4375) And (nExtensionWidthCalc + nExtensionWidthCalcDim_SlidingScreenNumberQuestion >= 2.4375) Then
                                    nExtensionWidthCalc = 2.4375
                                End If
                            End If
                            If nExtensionWidthCalc < 1.9735 Then
                                sPartNumber = "4855"
                            Else
                                sPartNumber = "4856"
                            End If
                    End Select
                    '---
                    nPartWidth = 0 : nHoleModHeight = 0.9375 : nHoleModWidth = 0.9375 : nHoleModMidHeight = 0.9375 : nHEADtoJAMin = 0 : nHoleModLeft = 0 : nHoleModMidWidth = 0 : nHoleModRight = 0
                    If sDoorSill.StartsWith("Aluminum") And sScreenTrack <> "No" And sScreenTrack <> "" And nJambDepth <= 5.3125 Then
                        nPartWidth = 1.15625
                    ElseIf sDoorSill.StartsWith("Aluminum") Then
                        nPartWidth = 1.40625
                    ElseIf sDoorSill = "No Sill" Then
                        nPartWidth = 0.1255
                    ElseIf sDoorSill = "ADA-compliant w/ Thermal Break" Then
                        nPartWidth = 0.625
                    ElseIf sDoorSill.Contains("Edge Glue") Or sDoorSill = "Custom Species Wood Sill" Then
                        nPartWidth = 1.4375
                    ElseIf sDoorSill.Contains("Adjustable") Then
                        nPartWidth = 0.8125
                    End If
                    '---
                    ' Extension Jamb
                    sCutFrom = "Extension Jamb"
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Exterior Species", sExteriorSpecies))
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Quantity", 1))
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color", sExteriorColor))
                    ' The description puts the fractional form of the computed width in front of
                    ' "Extension Jamb", and the same number is passed as Part Width. Snapped
                    ' widths are therefore what appear on the part, not the raw depth difference.
                    sPartDescription = BOM_CreatePartDescription(CommonConstants.Num2Frac(nExtensionWidthCalc) & """ " & sCutFrom, sExteriorSpecies, "", sSeg, False)
                    al_GeoBomInstructions.Add(New MultilevelBomInstruction("Part Width", nExtensionWidthCalc))

                    ' Corner units get the extension jamb with no head or sill end codes. All
                    ' others get "HD" and "SL" in the same slots used by the outswing jamb.
                    If bIsCornerUnit Then
                        Call CreatePartGeoBOM_GetCompSettings(nPartWidth, nHoleModHeight, nHoleModWidth, nHoleModMidHeight, 0, 0, 0, 0, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
                    Else
                        Call CreatePartGeoBOM_GetCompSettings(nPartWidth, nHoleModHeight, nHoleModWidth, nHoleModMidHeight, 0, 0, 0, 0, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSettings)
                    End If
                    Call CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sCutFrom, nOffsetX, oCompSettings, oWindow, oAssembly, oSegs, oSeg, al_GeoBomInstructions)
                    '---
                End If
                '--------------------
            ElseIf bVistaluxeComplementary AndAlso CC_IsComplementaryProducts(oWindow) Then
                CreateBOMParts_VistaLuxe_Sill(oWindow, oAssembly, oSegs, oSeg)
            Else
                CreateBOMParts_ExteriorDoor_Sill(oWindow, oAssembly, oSegs, oSeg)
            End If
            '---
            If sDoorOperation = "Outswing" And sSidelightOperation.Contains("Venting") And Not sScreen.Contains("Swinging") Then
                If (sSeg = "LeftSide" And sSidelightOperation.Contains("Right")) Or (sSeg = "RightSide" And sSidelightOperation.Contains("Left")) Then
                    sCutFrom = "Operator Cover"
                    sPartNumber = "4205"
                ElseIf (sSeg = "RightSide" And sSidelightOperation.Contains("Right")) Or (sSeg = "LeftSide" And sSidelightOperation.Contains("Left")) Then
                    sCutFrom = "Interior Stop"
                    sPartNumber = "4203"
                Else
                    sCutFrom = "Interior Stop"
                    sPartNumber = "4204"
                End If
                sPartDescription = BOM_CreatePartDescription(sCutFrom, sInteriorSpecies_BackendName, "", sSeg, False)
                al_GeoBomInstructions.Add(New MultilevelBomInstruction("Frame Species", sFrameSpecies_BackendName))
                al_GeoBomInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSpecies_BackendName))
                al_GeoBomInstructions.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                al_GeoBomInstructions.Add(New MultilevelBomInstruction("Color", sInteriorColor))
                nPartWidth = 0
                Call CreatePartGeoBOM_GetCompSettings(0.75, 0.75, 0.75, 0.75, -2.19075, -1.5625, -1.78125, -1.5625, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
                Call CreatePartGeoBOM_CreatePart(sPartDescription, sPartNumber, "Wood Part", sCutFrom, 0, oCompSettings, oWindow, oAssembly, oSegs, oSeg, al_GeoBomInstructions)
            End If
        Next nCheckJoins
        '---
        If sDoorOperation = "Outswing" And sSidelightOperation.Contains("Venting") And sDoorHardware = "706 Casement Multi-Point" Then
            sCutFrom = "Operator Cover Filler"
            sPartNumber = "4516"
            sPartDescription = BOM_CreatePartDescription(sCutFrom, sInteriorSpecies_BackendName, "", "", False)
            nExtLength = 8
            nWeatherstripLookupLength = nExtLength
            bTempfix4516 = True
            ' The middle filler length is picked from OSM height bands. bTempfix4516 is set to
            ' True just above, so the first value in each band applies. For example, height 82
            ' falls in the band up to 84 and gives 20, and anything over 108 gives 38.
            Select Case nPerimOSMheight
                Case Is <= 76.78125
                    If bTempfix4516 = True Then
                        nWeatherstripLookupLength = 16
                    Else
                        nWeatherstripLookupLength = 20
                    End If
                Case Is <= 80
                    If bTempfix4516 = True Then
                        nWeatherstripLookupLength = 18
                    Else
                        nWeatherstripLookupLength = 21
                    End If
                Case Is <= 84
                    If bTempfix4516 = True Then
                        nWeatherstripLookupLength = 20
                    Else
                        nWeatherstripLookupLength = 23
                    End If
                Case Is <= 92.875
                    If bTempfix4516 = True Then
                        nWeatherstripLookupLength = 24
                    Else
                        nWeatherstripLookupLength = 28
                    End If
                Case Is <= 96
                    If bTempfix4516 = True Then
                        nWeatherstripLookupLength = 26
                    Else
                        nWeatherstripLookupLength = 29
                    End If
                Case Is <= 108
                    If bTempfix4516 = True Then
                        nWeatherstripLookupLength = 32
                    Else
                        nWeatherstripLookupLength = 35
                    End If
                Case Else
                    If bTempfix4516 = True Then
                        nWeatherstripLookupLength = 38
                    Else
                        nWeatherstripLookupLength = 41
                    End If
            End Select
            '--------------------
            ' Operator Cover Filler
            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSpecies_BackendName))
            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Cut Length", nExtLength))
            CreatePartByLookup(oAssembly, "Wood Part", sPartNumber, sPartNumber, sPartDescription, 1, "", sCutFrom, sProductSequenceCodeFrame, al_GeoBomInstructions, Nothing)
            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSpecies_BackendName))
            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Cut Length", nWeatherstripLookupLength))
            CreatePartByLookup(oAssembly, "Wood Part", sPartNumber, sPartNumber, sPartDescription, 1, "", sCutFrom, sProductSequenceCodeFrame, al_GeoBomInstructions, Nothing)
            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSpecies_BackendName))
            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Cut Length", nWeatherstripLookupLength))
            CreatePartByLookup(oAssembly, "Wood Part", sPartNumber, sPartNumber, sPartDescription, 1, "", sCutFrom, sProductSequenceCodeFrame, al_GeoBomInstructions, Nothing)
            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Interior Species", sInteriorSpecies_BackendName))
            al_GeoBomInstructions.Add(New MultilevelBomInstruction("Cut Length", nExtLength))
            CreatePartByLookup(oAssembly, "Wood Part", sPartNumber, sPartNumber, sPartDescription, 1, "", sCutFrom, sProductSequenceCodeFrame, al_GeoBomInstructions, Nothing)
        End If
        '---
        CreatePartGeoBom_CombineGeoBomParts(oAssembly)
        oAssembly.Parts.Sort()
    End Sub
#End Region

End Class
