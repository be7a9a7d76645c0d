' Adds the non-glass parts of one sliding patio door panel to that panel's multilevel BOM:
' cladding, astragal parts, interlocks, weatherstrip, fillers, brackets and an automation guide
' rail. The method first gathers unit question answers and the panel assembly's instructions into
' local settings such as sash material, hinging, style, species, colours and finish. It then walks
' the four panel sides in turn, and each side may add parts. Each part follows the same sequence:
' queue instructions on a shared list, create the part, fetch it as the last entry of Parts into
' the class field soFrameParts, then attach a computed cut length. The finished part list is
' sorted at the end.
Imports System.Math

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary


    '********************************************************
    '*** Sliding Patio Door Slab ********************************
    '********************************************************
    Private Sub CreateBOMParts_SlidingPatioDoorMiscPanelParts(ByVal oWindow As AWindow, ByVal oSlab As Window, ByVal oPanelAssembly As MultilevelBom)
        ' strVintage holds the answer to the sash material question. Later branches test it for
        ' "Wood", "Clad" and "Extruded", and those tests decide between aluminium and wood parts
        ' and whether cladding is added.
        Dim strVintage As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
        Dim strPanelHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        Dim strPanelThickness As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True)
        Dim strPanelStyle As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
        Dim strProductSequence As String = ""
        ' The product sequence code is worked out once here and then passed to every
        ' CreatePartByLookup call below.
        strProductSequence = CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)
        Dim strHardware As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True)
        Dim strBracket As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Meeting Stile Brackets", True)
        Dim strGrade As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
        ' Interlock and weatherstrip colour is used for every vinyl interlock and for the
        ' colour-keyed weatherstrip lookups. When the answer is blank it falls back to Beige, or
        ' to Black for one series name. Black later switches the primary astragal weatherstrip to
        ' a different part number.
        Dim ColorWS As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interlock and Weatherstrip Color", True)
        If ColorWS = "" Then
            ColorWS = "Beige"
            'special case
            If oWindow.SeriesName = "VistaLuxe Collection" Then ColorWS = "Black"

        End If
        ' Species and colours start at Pine and Unfinished. Any of the five matching instructions
        ' present on the panel assembly overrides its default, and a missing instruction leaves
        ' the default in place.
        Dim PanelSpecies = "Pine"
        Dim PanelExteriorSpecies = "Pine"
        Dim PanelInteriorSpecies = "Pine"
        Dim PanelExteriorColor_BOM = "Unfinished"
        Dim BOMInteriorFinish = "Unfinished"
        If Not oPanelAssembly.Instructions("Panel Species") Is Nothing Then
            PanelSpecies = oPanelAssembly.Instructions("Panel Species").Value
        End If
        If Not oPanelAssembly.Instructions("Interior Species") Is Nothing Then
            PanelInteriorSpecies = oPanelAssembly.Instructions("Interior Species").Value
        End If
        If Not oPanelAssembly.Instructions("Exterior Species") Is Nothing Then
            PanelExteriorSpecies = oPanelAssembly.Instructions("Exterior Species").Value
        End If
        If Not oPanelAssembly.Instructions("Exterior Color") Is Nothing Then
            PanelExteriorColor_BOM = oPanelAssembly.Instructions("Exterior Color").Value
        End If
        If Not oPanelAssembly.Instructions("Interior Finish") Is Nothing Then
            BOMInteriorFinish = oPanelAssembly.Instructions("Interior Finish").Value
        End If

        ' Exterior and interior colour descriptions for the sash. The exterior code, abbreviation
        ' and QA colour go onto every aluminium part, and the interior finish feeds the wood part
        ' colour.
        Dim ExtColorInfo As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True)
        Dim IntColorInfo As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True)
        Dim ExtColorCode As String = ExtColorInfo.ColorCode
        Dim ExtColorAbbr As String = ExtColorInfo.ColorAbbreviation
        Dim ExtColor_QA As String = ExtColorInfo.Color_QA
        Dim IntColorFinish As String = IntColorInfo.ColorFinish
        Dim ExtColorFinish As String = ExtColorInfo.ColorFinish
        ' For wood sash, the wood part colour joins the interior and exterior finishes. For
        ' example, interior "A" and exterior "B" give "A/B". Any other material keeps only the
        ' interior finish.
        Dim PanelColor As String = IntColorFinish
        If strVintage = "Wood" Then 'only add if wood panels are clad
            PanelColor = PanelColor & "/" & ExtColorFinish
        End If
        ' The exterior finish comes from the panel's "Exterior Finish" instruction when that
        ' instruction exists. Otherwise it comes from the finish type question, and then from the
        ' sash finish question if the first is blank. The literal default is therefore replaced on
        ' both paths, and it can end up empty when both questions are blank.
        Dim Pb_ExteriorFinish As String = "70% Fluoropolymer"
        If Not oPanelAssembly.Instructions("Exterior Finish") Is Nothing Then
            Pb_ExteriorFinish = oPanelAssembly.Instructions("Exterior Finish").Value
        ElseIf oPanelAssembly.Instructions("Exterior Finish") Is Nothing Then
            Pb_ExteriorFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Finish Type", True)
            If Pb_ExteriorFinish = "" Then
                Pb_ExteriorFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish", True)
            End If
        End If
        ' Stain or clear-coat exterior finishes force the exterior colour to Unfinished. This
        ' happens before PanelColor_BOM is derived from that colour.
        If Pb_ExteriorFinish = "Stain with Double Coat Sealer" Or Pb_ExteriorFinish = "Double Coat Clear" Then PanelExteriorColor_BOM = "Unfinished"
        Dim PanelColor_BOM = PanelExteriorColor_BOM
        ' PanelColor_BOM is the aluminium colour for the astragal base, astragal cap and meeting
        ' stile cover. It drops a trailing coating suffix, so "X K-Kron2" becomes "X", and it maps
        ' Unfinished to Beige.
        If PanelColor_BOM.Contains(" K-Kron2") Then PanelColor_BOM = PanelColor_BOM.Replace(" K-Kron2", "")
        If PanelColor_BOM = "Unfinished" Then PanelColor_BOM = "Beige"
        ' The three locations default to empty. An empty location never equals any side name, so
        ' the astragal block is skipped, and "".Contains of a side name is false, so the meeting
        ' stile blocks are skipped as well.
        Dim strLockStileLocation As String = "" : Dim strMStileLocation As String = "" : Dim strAstragalLocation As String = ""
        If Not oPanelAssembly.Instructions("Lock Stile Location") Is Nothing Then strLockStileLocation = oPanelAssembly.Instructions("Lock Stile Location").Value
        If Not oPanelAssembly.Instructions("Meeting Stile Location") Is Nothing Then strMStileLocation = oPanelAssembly.Instructions("Meeting Stile Location").Value
        If Not oPanelAssembly.Instructions("Astragal Location") Is Nothing Then strAstragalLocation = oPanelAssembly.Instructions("Astragal Location").Value
        ' The panel count is taken from the window's glass count. It is compared with 4 in the
        ' meeting-stile weatherstrip rule.
        Dim PanelsQty As Single = oWindow.glass.Count
        ' One instruction list is shared by every part created in this method. Each block adds the
        ' instructions it needs immediately before the creation call that builds its part.
        Dim strMiscPanelPartsBOMInstructionList As New MultilevelBomInstructionList

        Dim strFrameProfile As String = "" : Dim strSubAssemblyPartName As String = "" : Dim strSubAssemblyPartDescription As String = ""
        Dim strSubAssemblyNumber As String = ""
        ' sglOffset is reused for every cut length. Each block recomputes it from
        ' GetOffsets_Sash_SlidingPatioDoor, or from the interlock heights, right before it is
        ' stored.
        Dim strFinishType As String = "" : Dim sglOffset As Single = 0
        Dim strSubAssemblyFinish As String = ""
        Dim strSubAssemblyColor As String = ""

        'define locations 
        For SubAsmPartCounter As Integer = 0 To 3
            'Subassembly variables will change with each pass through the loop 
            If SubAsmPartCounter = 0 Then 'Bottom Rail
                strSubAssemblyNumber = "Bottom Rail"
            ElseIf SubAsmPartCounter = 1 Then 'Left Stile
                strSubAssemblyNumber = "Left Stile"
            ElseIf SubAsmPartCounter = 2 Then 'Top Rail
                strSubAssemblyNumber = "Top Rail"
            ElseIf SubAsmPartCounter = 3 Then 'Right Stile
                strSubAssemblyNumber = "Right Stile"
            End If
            ' The part name is reset to the bare side name on each pass, because the blocks below
            ' overwrite it with their own part names.
            strSubAssemblyPartName = strSubAssemblyNumber

            'adds Clad Stiles & Rails
            If strVintage = "Clad" And strPanelStyle.StartsWith("Custom Panel Style") = False Then
                strSubAssemblyPartName = strSubAssemblyPartName & " Cladding"
                strSubAssemblyPartDescription = "Door Panel Cladding"
                ' The profile is looked up by the cladding part name, such as "Left Stile
                ' Cladding". The offset lookup below uses the bare side name together with that
                ' profile.
                strFrameProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, oPanelAssembly, strSubAssemblyPartName)
                '01/26/11 ADDED to hard-code the aluminum species differently than the wood (should be 1"x3" rabbeted stock)
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color", PanelExteriorColor_BOM))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Type Description", strSubAssemblyFinish))
                If strVintage = "Extruded" Then
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Finish Type", Pb_ExteriorFinish))
                Else
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Finish Type", "Polyester"))
                End If
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Milenix Color Code", ExtColorCode))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color Abbreviation", ExtColorAbbr))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color_QA", ExtColor_QA))
                ' The new part must be the last entry of Parts for the next line to pick it up.
                ' Nothing else may be created between these two calls.
                CreatePartsWithDimensions(strSubAssemblyPartName & " " & PanelExteriorColor_BOM, strFrameProfile, strSubAssemblyNumber, 0, 0, 0, 0, 0, "LapSideThrough", "LapSideThrough", strSubAssemblyPartDescription, oWindow, oPanelAssembly, strMiscPanelPartsBOMInstructionList)
                soFrameParts = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                ' The cut length is attached as a part instruction after creation, because the
                ' offset depends on the profile that was just resolved.
                AddNewPartInstruction(soFrameParts, "Cut Length", sglOffset)
            End If

            'adds Sub Unit Astragals ONLY for Sliding Patio Doors
            If strAstragalLocation = strSubAssemblyNumber Then
                strSubAssemblyPartDescription = "Astragal"
                strSubAssemblyPartName = "Astragal"
                ' The astragal part name takes Left or Right from the location text. The profile
                ' lookup on the next lines uses the plain description "Astragal".
                If strAstragalLocation.Contains("Left") Then
                    strSubAssemblyPartName = "Left Astragal"
                ElseIf strAstragalLocation.Contains("Right") Then
                    strSubAssemblyPartName = "Right Astragal"
                End If
                strFrameProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, oPanelAssembly, strSubAssemblyPartDescription)
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Interior Species", PanelInteriorSpecies))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Exterior Species", PanelExteriorSpecies))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Exterior Color", PanelExteriorColor_BOM))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color", PanelColor))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Panel Astragal"))
                CreatePartsWithDimensions(strSubAssemblyPartName, strFrameProfile, strSubAssemblyNumber, 0, 0, 0, 0, 0, "LapSideThrough", "LapSideThrough", strSubAssemblyPartDescription, oWindow, oPanelAssembly, strMiscPanelPartsBOMInstructionList)
                soFrameParts = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                AddNewPartInstruction(soFrameParts, "Cut Length", sglOffset)
                'Interior Astragal Cap
                strSubAssemblyPartDescription = "Interior Astragal Cap"
                strSubAssemblyPartName = "Interior Astragal Cap"
                strFrameProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, oPanelAssembly, strSubAssemblyPartName)
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Interior Species", PanelInteriorSpecies))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Exterior Species", PanelExteriorSpecies))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Exterior Color", PanelExteriorColor_BOM))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color", PanelColor))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Interior Astragal Cap"))
                CreatePartsWithDimensions(strSubAssemblyPartName, strFrameProfile, strSubAssemblyNumber, 0, 0, 0, 0, 0, "LapSideThrough", "LapSideThrough", strSubAssemblyPartDescription, oWindow, oPanelAssembly, strMiscPanelPartsBOMInstructionList)
                soFrameParts = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                AddNewPartInstruction(soFrameParts, "Cut Length", sglOffset)
                'Astragal Base
                strSubAssemblyPartDescription = "Astragal Base"
                strSubAssemblyPartName = "Astragal Base"
                strFrameProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, oPanelAssembly, strSubAssemblyPartName)
                strSubAssemblyColor = ""
                ' For extruded sash, the astragal base is an aluminium extrusion in
                ' PanelColor_BOM. Any finish other than a fluoropolymer one or "Anodized" is
                ' coerced to "70% Fluoropolymer", and a blank finish becomes fluoropolymer too.
                ' Other materials get a wood part instead.
                If strVintage = "Extruded" Then
                    strFinishType = Pb_ExteriorFinish
                    ' The coercion writes only to strFinishType, so Pb_ExteriorFinish itself is
                    ' left as it was for the later blocks.
                    If Not strFinishType.Contains("70% Fluoropolymer") And Not (strFinishType = "Anodized") Then strFinishType = "70% Fluoropolymer" 'Removed Powder Coat/Enamel
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color", PanelColor_BOM))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Finish Type", strFinishType))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Milenix Color Code", ExtColorCode))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color Abbreviation", ExtColorAbbr))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color_QA", ExtColor_QA))
                Else
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Interior Species", PanelInteriorSpecies))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Exterior Species", PanelExteriorSpecies))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Exterior Color", PanelExteriorColor_BOM))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color", PanelColor))
                End If
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Astragal Base"))
                CreatePartsWithDimensions(strSubAssemblyPartName, strFrameProfile, strSubAssemblyNumber, 0, 0, 0, 0, 0, "LapSideThrough", "LapSideThrough", strSubAssemblyPartDescription, oWindow, oPanelAssembly, strMiscPanelPartsBOMInstructionList)
                soFrameParts = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                AddNewPartInstruction(soFrameParts, "Cut Length", sglOffset)

                'Overlay
                strSubAssemblyPartDescription = "Astragal Cap"
                strSubAssemblyPartName = "Astragal Cap"
                strFrameProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, oPanelAssembly, strSubAssemblyPartName)
                If strVintage = "Extruded" Then
                    strFinishType = Pb_ExteriorFinish
                    If Not strFinishType.Contains("70% Fluoropolymer") And Not (strFinishType = "Anodized") Then strFinishType = "70% Fluoropolymer" 'Removed Powder Coat/Enamel
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color", PanelColor_BOM))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Finish Type", strFinishType))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Milenix Color Code", ExtColorCode))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color Abbreviation", ExtColorAbbr))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color_QA", ExtColor_QA))
                Else
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Interior Species", PanelInteriorSpecies))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Exterior Species", PanelExteriorSpecies))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Exterior Color", PanelExteriorColor_BOM))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color", PanelColor))
                End If
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Astragal Cap"))
                CreatePartsWithDimensions(strSubAssemblyPartName, strFrameProfile, strSubAssemblyNumber, 0, 0, 0, 0, 0, "LapSideThrough", "LapSideThrough", strSubAssemblyPartDescription, oWindow, oPanelAssembly, strMiscPanelPartsBOMInstructionList)
                soFrameParts = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                AddNewPartInstruction(soFrameParts, "Cut Length", sglOffset)

                'Astragal Weatherstrip
                strSubAssemblyNumber = strAstragalLocation
                ' The weatherstrip offset is computed for the astragal side with the astragal
                ' cap's profile. That profile is still held in strFrameProfile.
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Cut Length", sglOffset))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Weatherstrip"))
                ' No part has been created since the astragal cap, so both soFrameParts and the
                ' entry changed on the next line are the astragal cap. That entry's Value is set
                ' to the offset divided by 12; for example, 84 becomes 7.
                soFrameParts = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                'GO BACK AND ADD THE ASTRAGAL WEATHERSTRIP
                oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1).Value = sglOffset / 12
                ' The primary-side astragal weatherstrip lookup uses one part number for Black and
                ' another for every other colour. The secondary side below uses a single part
                ' number for all colours.
                If ColorWS = "Black" Then
                    CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5339", "B5339", "Astragal Weatherstrip Primary Side", 1, ColorWS, "Astragal Weatherstrip Primary Side", strProductSequence, strMiscPanelPartsBOMInstructionList)
                Else
                    CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5089", "B5089", "Astragal Weatherstrip Primary Side", 1, ColorWS, "Astragal Weatherstrip Primary Side", strProductSequence, strMiscPanelPartsBOMInstructionList)
                End If
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Cut Length", sglOffset))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Weatherstrip"))
                CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5054", "B5054", "Astragal Weatherstrip Secondary Side", 1, ColorWS, "Astragal Weatherstrip Secondary Side", strProductSequence, strMiscPanelPartsBOMInstructionList)
                'Interior Stop Holder
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Cut Length", sglOffset))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Interior Stop Holder"))
                CreatePartByLookup(oPanelAssembly, "Vinyl Component", "B5211", "B5155", "Interior Stop Holder", 1, "", "Interior Stop Holder", strProductSequence, strMiscPanelPartsBOMInstructionList)
                If strVintage = "Wood" Then
                    strSubAssemblyPartName = "Stop Holder"
                    sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Cut Length", sglOffset))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Stop Holder"))
                    CreatePartByLookup(oPanelAssembly, "Vinyl Component", "B5199", "5158770", "Stop Holder", 1, "", strSubAssemblyPartName, strProductSequence, strMiscPanelPartsBOMInstructionList)
                End If
            End If

            'adds Meeting Stile Interlocks & Weatherstrip ONLY for Stationarys
            If strMStileLocation.Contains(strSubAssemblyNumber) Then
                ' A blank hardware answer or "#220" selects split top and bottom interlocks with
                ' an interlock ramp. Any other hardware gets one full interlock cut to the
                ' standard offset.
                If strHardware = "" Or strHardware = "#220" Then
                    'ADD "Active Door Guide
                    Dim strActiveDoorGuideLocation As String = ""
                    Dim sglMultiplierActiveDoorGuide As Single = 1
                    ' The panel name and panel style choose the guide location. When no case
                    ' matches, the location stays empty. For Panel 2 of an AFA style the ramp
                    ' quantity doubles to 2.
                    Select Case oPanelAssembly.Name
                        Case "Panel 1"
                            If strPanelStyle = "AF" Or strPanelStyle = "AFS" Or strPanelStyle = "AFA" Then
                                strActiveDoorGuideLocation = "Active Left"
                            ElseIf strPanelStyle = "FA" Or strPanelStyle = "FAS" Or strPanelStyle = "FAAF" Then
                                strActiveDoorGuideLocation = "Inactive Left"
                            End If
                        Case "Panel 2"
                            If strPanelStyle = "AF" Or strPanelStyle = "AFS" Or strPanelStyle = "AFA" Then
                                strActiveDoorGuideLocation = "Inactive Right"
                                If strPanelStyle = "AFA" Then sglMultiplierActiveDoorGuide = 2
                            ElseIf strPanelStyle = "FA" Or strPanelStyle = "FAS" Or strPanelStyle = "FAAF" Then
                                strActiveDoorGuideLocation = "Active Right"
                            End If
                        Case "Panel 3"
                            If strPanelStyle = "AFA" Then
                                strActiveDoorGuideLocation = "Active Right"
                            ElseIf strPanelStyle = "FAAF" Then
                                strActiveDoorGuideLocation = "Active Left"
                            End If
                        Case "Panel 4"
                            If strPanelStyle = "FAAF" Then
                                strActiveDoorGuideLocation = "Inactive Right"
                            End If
                    End Select
                    'Setting sizes
                    Dim sglStileHeight As Single = 0.0 : Dim sglAFloor_Rail_Outer_Height As Single = 0 : Dim sglAFloor_Rail_Inner_Height As Single = 0
                    sglStileHeight = oSlab.Height
                    ' Both interlock halves start at half of the slab height minus 3.03125. Left
                    ' locations lengthen the top piece by 1/8 and shorten the bottom piece by 1/8,
                    ' and every other location, including an empty one, does the reverse. For
                    ' example, a height of 80 gives 38.484375, so a left location yields top
                    ' 38.609375 and bottom 38.359375.
                    sglAFloor_Rail_Outer_Height = CSng((sglStileHeight - 3.03125) / 2)
                    sglAFloor_Rail_Inner_Height = sglAFloor_Rail_Outer_Height
                    If strActiveDoorGuideLocation = "Active Left" Or strActiveDoorGuideLocation = "Inactive Left" Then
                        sglAFloor_Rail_Outer_Height = sglAFloor_Rail_Outer_Height + (1 / 8)
                        sglAFloor_Rail_Inner_Height = sglAFloor_Rail_Inner_Height - (1 / 8)
                    Else
                        sglAFloor_Rail_Outer_Height = sglAFloor_Rail_Outer_Height - (1 / 8)
                        sglAFloor_Rail_Inner_Height = sglAFloor_Rail_Inner_Height + (1 / 8)
                    End If
                    'adds Sash Interlocks
                    strSubAssemblyPartName = "Sash Interlock"
                    strSubAssemblyPartDescription = "Sash Interlock Top"
                    strFrameProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, oPanelAssembly, strSubAssemblyPartDescription)
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color", ColorWS))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Vinyl Component"))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Interlock"))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Placement", "Top"))
                    ' A slab sub-unit named with Left Center or Right Center adds a second
                    ' component name, which tags the interlock with its centre position.
                    If oSlab.SubUnitName.Contains("Left Center") Then strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Interlock-Left Center"))
                    If oSlab.SubUnitName.Contains("Right Center") Then strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Interlock-Right Center"))
                    CreatePartsWithDimensions(strSubAssemblyPartDescription, strFrameProfile, strSubAssemblyNumber, 0, 0, 0, 0, 0, "LapSideThrough", "LapSideThrough", strSubAssemblyPartName, oWindow, oPanelAssembly, strMiscPanelPartsBOMInstructionList)
                    soFrameParts = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                    ' The split interlock pieces take their cut length from the computed top and
                    ' bottom heights, not from the offset lookup.
                    sglOffset = sglAFloor_Rail_Outer_Height
                    AddNewPartInstruction(soFrameParts, "Cut Length", sglOffset)

                    strSubAssemblyPartName = "Sash Interlock"
                    strSubAssemblyPartDescription = "Sash Interlock Bottom"
                    strFrameProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, oPanelAssembly, strSubAssemblyPartDescription)
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color", ColorWS))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Vinyl Component"))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Interlock"))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Placement", "Bottom"))
                    If oSlab.SubUnitName.Contains("Left Center") Then strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Interlock-Left Center"))
                    If oSlab.SubUnitName.Contains("Right Center") Then strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Interlock-Right Center"))
                    CreatePartsWithDimensions(strSubAssemblyPartDescription, strFrameProfile, strSubAssemblyNumber, 0, 0, 0, 0, 0, "LapSideThrough", "LapSideThrough", strSubAssemblyPartName, oWindow, oPanelAssembly, strMiscPanelPartsBOMInstructionList)
                    soFrameParts = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                    sglOffset = sglAFloor_Rail_Inner_Height
                    AddNewPartInstruction(soFrameParts, "Cut Length", sglOffset)

                    ' An inactive guide location gets the inactive ramp. Every other location,
                    ' including an empty one, gets the active ramp, in the quantity set by the
                    ' multiplier.
                    If strActiveDoorGuideLocation.Contains("Inactive") Then
                        CreatePartByLookup(oPanelAssembly, "Hardware", "BHDGP", "5174420", "Inactive Interlock Ramp", sglMultiplierActiveDoorGuide, "", "Interlock Ramp", strProductSequence, strMiscPanelPartsBOMInstructionList)
                    Else
                        CreatePartByLookup(oPanelAssembly, "Hardware", "BHDGP", "5176130", "Active Interlock Ramp", sglMultiplierActiveDoorGuide, "", "Interlock Ramp", strProductSequence, strMiscPanelPartsBOMInstructionList)
                    End If
                Else
                    'adds Sash Interlocks
                    strSubAssemblyPartName = "Sash Interlock"
                    strSubAssemblyPartDescription = "Sash Interlock"
                    strFrameProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, oPanelAssembly, strSubAssemblyPartDescription)
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color", ColorWS))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Vinyl Component"))
                    strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Interlock"))
                    If oSlab.SubUnitName.Contains("Left Center") Then strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Interlock-Left Center"))
                    If oSlab.SubUnitName.Contains("Right Center") Then strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Interlock-Right Center"))
                    CreatePartsWithDimensions(strSubAssemblyPartDescription, strFrameProfile, strSubAssemblyNumber, 0, 0, 0, 0, 0, "LapSideThrough", "LapSideThrough", strSubAssemblyPartName, oWindow, oPanelAssembly, strMiscPanelPartsBOMInstructionList)
                    soFrameParts = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                    sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                    AddNewPartInstruction(soFrameParts, "Cut Length", sglOffset)

                End If
            End If

            'adds Foam & Fabric Meeting Stile Channel Weatherstrip ONLY for Stationarys for BOTH!
            If ((strSubAssemblyNumber.Contains("Stile")) And ((strPanelHinging = "Fixed" And strMStileLocation <> strSubAssemblyNumber) Or (strPanelHinging = "Active" And Not PanelsQty = 4 And strMStileLocation <> strSubAssemblyNumber))) And Not (strPanelHinging = "Fixed" And strPanelStyle = "AFA") Then
                strSubAssemblyPartName = "Sash Weatherstrip"
                strSubAssemblyPartDescription = "Sash Weatherstrip"
                strFrameProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, oPanelAssembly, strSubAssemblyPartDescription)
                Dim sglMult As Single = 1
                If strPanelHinging = "S" Then sglMult = 2
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Weatherstrip"))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Quantity", sglMult))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color", ColorWS))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Weatherstrip"))
                ' The stile side is recorded as a second component name so left and right
                ' weatherstrips can be told apart.
                If strSubAssemblyNumber = "Left Stile" Then strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Sash Weatherstrip-Left"))
                If strSubAssemblyNumber = "Right Stile" Then strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Sash Weatherstrip-Right"))
                CreatePartsWithDimensions(strSubAssemblyPartDescription, strFrameProfile, strSubAssemblyNumber, 0, 0, 0, 0, 0, "LapSideThrough", "LapSideThrough", strSubAssemblyPartName, oWindow, oPanelAssembly, strMiscPanelPartsBOMInstructionList)
                soFrameParts = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                AddNewPartInstruction(soFrameParts, "Cut Length", sglOffset)
            End If

            'adds Bottom Rail Foam Channel Weatherstrip ONLY for Active Units!
            If strSubAssemblyNumber = "Bottom Rail" And strPanelHinging.Contains("Active") Then
                strSubAssemblyPartName = "Sill Weather Channel"
                strSubAssemblyPartDescription = "Sill Weather Channel"
                strFrameProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, oPanelAssembly, strSubAssemblyPartDescription)
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                Dim strBLCOnlyWeatherstripNum As String = strFrameProfile
                'find weatherstrip length
                If strFrameProfile = "B5709" Then 'found on Ultra, Heritage, Vista(?), Classic but NOT on Cont or Lifetwist
                    Dim blnFoundNarrowProfile As Boolean = False
                    Dim sglWSAdjust As Single = 0.25
                    ' The narrow profile is possible only when the thickness is not 2 1/4" and the
                    ' series is one of three names. It then holds only if every sill and head rail
                    ' sub-unit is 2.828125 wide, and every stile is 3.0 wide for extruded sash or
                    ' 2.984375 wide otherwise. With no such sub-units found, narrow stays true.
                    If Not strPanelThickness = "2 1/4""" And (oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "Heritage Series" Or oWindow.SeriesName = "Classic Series") Then
                        blnFoundNarrowProfile = True
                        For Each item As AWindow In FindSubUnits(oSlab, "")
                            Select Case item.SubUnitName
                                Case "Sill Rail", "Head Rail"
                                    If Not SinglesAreEqual(2.828125, GetSubunitDimensionFloatValue(item, "Overall Rail Width")) Then blnFoundNarrowProfile = False
                                Case "Left Stile", "Right Stile"
                                    If strVintage = "Extruded" Then
                                        If Not SinglesAreEqual(3.0, GetSubunitDimensionFloatValue(item, "Overall Stile Width")) Then blnFoundNarrowProfile = False
                                    Else 'Wood
                                        If Not SinglesAreEqual(2.984375, GetSubunitDimensionFloatValue(item, "Overall Stile Width")) Then blnFoundNarrowProfile = False
                                    End If

                            End Select
                        Next item
                    End If
                    ' Narrow adds 10.015625 to the base 0.25 and picks a part by the total length.
                    ' Each limit is inclusive because of the SinglesAreEqual check. For example,
                    ' an offset of 20 gives 30.265625, which passes 30.25 and falls in the 36.25
                    ' tier.
                    If blnFoundNarrowProfile = True Then 'Narrow cavity profile (0.25+10.015625 = 10.265625)
                        sglWSAdjust = sglWSAdjust + 10.015625
                        strSubAssemblyPartDescription = strSubAssemblyPartDescription & " (Narrow)"
                        If sglOffset + sglWSAdjust < 30.25 Or SinglesAreEqual(sglOffset + sglWSAdjust, 30.25) Then
                            strBLCOnlyWeatherstripNum = "5126210"
                        ElseIf sglOffset + sglWSAdjust < 36.25 Or SinglesAreEqual(sglOffset + sglWSAdjust, 36.25) Then
                            strBLCOnlyWeatherstripNum = "5126360"
                        ElseIf sglOffset + sglWSAdjust < 48.25 Or SinglesAreEqual(sglOffset + sglWSAdjust, 48.25) Then
                            strBLCOnlyWeatherstripNum = "5126180"
                        Else
                            strBLCOnlyWeatherstripNum = "5124160"
                        End If
                    Else 'Wide cavity profile (0.25+13.8125 = 14.0625)
                        sglWSAdjust = sglWSAdjust + 13.8125
                        strSubAssemblyPartDescription = strSubAssemblyPartDescription & " (Wide)"
                        If sglOffset + sglWSAdjust < 30.25 Or SinglesAreEqual(sglOffset + sglWSAdjust, 30.25) Then
                            strBLCOnlyWeatherstripNum = "5162950"
                        ElseIf sglOffset + sglWSAdjust < 36.25 Or SinglesAreEqual(sglOffset + sglWSAdjust, 36.25) Then
                            strBLCOnlyWeatherstripNum = "5161910"
                        ElseIf sglOffset + sglWSAdjust < 48.25 Or SinglesAreEqual(sglOffset + sglWSAdjust, 48.25) Then
                            strBLCOnlyWeatherstripNum = "5161100"
                        ElseIf sglOffset + sglWSAdjust < 54.25 Or SinglesAreEqual(sglOffset + sglWSAdjust, 54.25) Then
                            strBLCOnlyWeatherstripNum = "5161610"
                        ElseIf sglOffset + sglWSAdjust < 60.25 Or SinglesAreEqual(sglOffset + sglWSAdjust, 60.25) Then
                            strBLCOnlyWeatherstripNum = "5161780"
                        Else
                            strBLCOnlyWeatherstripNum = "5124160"
                        End If
                    End If
                End If
                ' The cut length queued here is the raw offset, without the adjustment used to
                ' choose the part. The description carries a Narrow or Wide suffix when the
                ' profile was "B5709".
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Cut Length", sglOffset))
                CreatePartByLookup(oPanelAssembly, "Weatherstrip", strFrameProfile, strBLCOnlyWeatherstripNum, strSubAssemblyPartDescription, 1, "", strSubAssemblyPartName, strProductSequence, strMiscPanelPartsBOMInstructionList)

                strSubAssemblyPartName = "Foam Corner Support"
                strSubAssemblyPartDescription = "Foam Corner Support"
                strFrameProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, oPanelAssembly, strSubAssemblyPartDescription)
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Weatherstrip"))
                CreatePartsWithDimensions(strSubAssemblyPartDescription, strFrameProfile, strSubAssemblyNumber, 0, 0, 0, 0, 0, "LapSideThrough", "LapSideThrough", strSubAssemblyPartName, oWindow, oPanelAssembly, strMiscPanelPartsBOMInstructionList)
                soFrameParts = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                AddNewPartInstruction(soFrameParts, "Cut Length", sglOffset)

            End If

            'ADDED TO ADD A MEETING STILE COVER BETWEEN PANELS
            If strPanelHinging = "Fixed" And strMStileLocation.Contains(strSubAssemblyNumber) Then
                ' ADD  A REGULAR ALUM MEETING STILE Astragal VC
                strSubAssemblyPartName = "Extruded Meeting Stile Cover"
                strSubAssemblyPartDescription = "Extruded Stat Meeting Stile Cover"
                ' Unlike the astragal blocks, this coercion overwrites Pb_ExteriorFinish itself.
                ' The forced fluoropolymer value therefore stays in place for any later side in
                ' the loop.
                If Not (Pb_ExteriorFinish.Contains("70% Fluoropolymer")) And Not (Pb_ExteriorFinish = "Anodized") Then Pb_ExteriorFinish = "70% Fluoropolymer" 'Removed Powder Coat/Enamel
                strFrameProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, oPanelAssembly, strSubAssemblyPartDescription)
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color", PanelColor_BOM))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Finish Type", Pb_ExteriorFinish))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Milenix Color Code", ExtColorCode))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color Abbreviation", ExtColorAbbr))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color_QA", ExtColor_QA))
                CreatePartsWithDimensions(strSubAssemblyPartDescription, strFrameProfile, strSubAssemblyNumber, 0, 0, 0, 0, 0, "LapSideThrough", "LapSideThrough", strSubAssemblyPartName, oWindow, oPanelAssembly, strMiscPanelPartsBOMInstructionList)
                soFrameParts = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                AddNewPartInstruction(soFrameParts, "Cut Length", sglOffset)
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Cut Length", sglOffset))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Weatherstrip"))
                CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5253", "5165570", "Interlock Weatherstrip", 1, ColorWS, "Interlock Weatherstrip", strProductSequence, strMiscPanelPartsBOMInstructionList)

            ElseIf (strPanelHinging.Contains("Active") And strMStileLocation = strSubAssemblyNumber) Then
                ' The filler's name and description include the side, for example "Meeting Stile
                ' Filler Active Left Stile". The interior-only wood part uses "-" for both the
                ' exterior species and the exterior colour.
                strSubAssemblyPartName = "Meeting Stile Filler Active " & strSubAssemblyNumber
                strSubAssemblyPartDescription = "Meeting Stile Filler Active " & strSubAssemblyNumber
                strFrameProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, oPanelAssembly, strSubAssemblyPartDescription)
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Wood Part"))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Interior Species", PanelInteriorSpecies))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Exterior Color", "-"))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color", IntColorFinish))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Active Meeting Stile Filler"))
                ' Any non-blank meeting stile bracket answer adds a tenon type naming the side's
                ' filler cover with brackets.
                If strBracket <> "" Then strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Tenon Type", strSubAssemblyNumber & " Filler Cover With Brackets"))
                If oSlab.SubUnitName.Contains("Left Center") Then strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Active Meeting Stile Filler-Left Center"))
                If oSlab.SubUnitName.Contains("Right Center") Then strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name 2", "Active Meeting Stile Filler-Right Center"))
                CreatePartsWithDimensions(strSubAssemblyPartDescription, strFrameProfile, strSubAssemblyNumber, 0, 0, 0, 0, 0, "LapSideThrough", "LapSideThrough", strSubAssemblyPartName, oWindow, oPanelAssembly, strMiscPanelPartsBOMInstructionList)
                soFrameParts = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                AddNewPartInstruction(soFrameParts, "Cut Length", sglOffset)
                ' The side name is appended to the created part's description when it is not
                ' already there, so the left and right fillers stay distinct.
                If Not soFrameParts.Description.Contains(strSubAssemblyNumber) Then soFrameParts.Description = soFrameParts.Description & " " & strSubAssemblyNumber

                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Cut Length", sglOffset))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Sash Weatherstrip"))
                CreatePartByLookup(oPanelAssembly, "Weatherstrip", "B5175", "5145330", "Interlock Weatherstrip", 1, ColorWS, "Interlock Weatherstrip", strProductSequence, strMiscPanelPartsBOMInstructionList)
            End If

            'adds aluminum parts for statitionary locations only
            If (strPanelHinging = "Fixed" Or strPanelHinging = "Stat") And strSubAssemblyNumber = "Top Rail" Then
                strSubAssemblyPartName = "Aluminum Stationary Sash Bracket"
                strSubAssemblyPartDescription = "Aluminum Stationary Sash Bracket"
                strFrameProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, oPanelAssembly, strSubAssemblyPartDescription)
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color", "Mill"))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Stationary Head Bracket"))
                CreatePartsWithDimensions("Head Bracket Stationary Sash Mill", strFrameProfile, strSubAssemblyNumber, 0, 0, 0, 0, 0, "LapSideThrough", "LapSideThrough", strSubAssemblyPartName, oWindow, oPanelAssembly, strMiscPanelPartsBOMInstructionList)
                soFrameParts = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                AddNewPartInstruction(soFrameParts, "Cut Length", sglOffset)
            ElseIf (strPanelHinging = "Fixed" Or strPanelHinging = "Stat") And strSubAssemblyNumber = "Bottom Rail" Then
                strSubAssemblyPartName = "Sill Filler Stationary Panel"
                strSubAssemblyPartDescription = "Sill Filler Stationary Panel"
                strFrameProfile = GetPartProfile_Sash_SlidingPatioDoor(oWindow, oPanelAssembly, strSubAssemblyPartDescription)
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Fiberglass Component"))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Quantity", 1))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Frame"))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Stationary Sill Filler"))
                CreatePartsWithDimensions(strSubAssemblyPartDescription, strFrameProfile, "Sill", 1.0625, 0, 0, 0, 0, "LapHeadThrough", "LapHeadThrough", strSubAssemblyPartName, oWindow, oPanelAssembly, strMiscPanelPartsBOMInstructionList)
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                ' The cut length is attached directly to the last part, which is the sill filler
                ' just created. The end caps are looked up only after that part has been fetched.
                AddNewPartInstruction(oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1), "Cut Length", sglOffset)
                'NOW FINDING A FILLER END CAP
                If strPanelThickness = "2 1/4""" Then
                    CreatePartByLookup(oPanelAssembly, "Hardware", "BHDGP", "5160860", "Sill Filler End Cap Left 2 1/4""", 1, "", "Sill Filler End Cap", strProductSequence, strMiscPanelPartsBOMInstructionList)
                    CreatePartByLookup(oPanelAssembly, "Hardware", "BHDGP", "5160410", "Sill Filler End Cap Right 2 1/4""", 1, "", "Sill Filler End Cap", strProductSequence, strMiscPanelPartsBOMInstructionList)
                Else
                    CreatePartByLookup(oPanelAssembly, "Hardware", "BHDGP", "5075730", "Sill Filler End Cap Left", 1, "", "Sill Filler End Cap", strProductSequence, strMiscPanelPartsBOMInstructionList)
                    CreatePartByLookup(oPanelAssembly, "Hardware", "BHDGP", "5075920", "Sill Filler End Cap Right", 1, "", "Sill Filler End Cap", strProductSequence, strMiscPanelPartsBOMInstructionList)
                End If
            End If

            ' The automation answer is read again on every pass, but it only acts on the top rail
            ' of an active panel when the answer is neither "No" nor blank. In that case it adds a
            ' fixed dark bronze anodized guide profile.
            Dim strPanelAutomation As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Panel Automation", True)
            If Not strPanelAutomation = "No" And Not strPanelAutomation = "" And strSubAssemblyNumber = "Top Rail" And strPanelHinging.Contains("Active") = True Then
                strFrameProfile = "BU723"
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Part Class", "Aluminum Extrusion"))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Color", "Dark Bronze Anodized"))
                strMiscPanelPartsBOMInstructionList.Add(New MultilevelBomInstruction("Finish Type", "Anodized"))
                CreatePartsWithDimensions("Top Rail Guide Dark Bronze Anodized", strFrameProfile, strSubAssemblyNumber, 0, 0, 0, 0, 0, "LapSideThrough", "LapSideThrough", "Top Rail Guide", oWindow, oPanelAssembly, strMiscPanelPartsBOMInstructionList)
                soFrameParts = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                sglOffset = GetOffsets_Sash_SlidingPatioDoor(oWindow, oSlab, oPanelAssembly, strSubAssemblyNumber, strFrameProfile)
                AddNewPartInstruction(soFrameParts, "Cut Length", sglOffset)
            End If


        Next SubAsmPartCounter
        'places the parts into a sorted order
        oPanelAssembly.Parts.Sort()
    End Sub


End Class
