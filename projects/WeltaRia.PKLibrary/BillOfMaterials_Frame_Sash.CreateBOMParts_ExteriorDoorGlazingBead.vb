' Builds the glazing-bead parts of a door panel's bill of materials, together with the vinyl
' brackets and bead holders that go with them. Unit-level answers are read once at the start and
' used inside every loop. For the panel subunit whose label matches the given assembly, each
' stile-type subunit's glass segments become computed, rotated segments, and one bead part is
' created per segment. When sash construction is Fixed, four mitred bead pieces are also added for
' each wood panel. Every instruction goes into one list object that is handed to each
' part-creation call, and each new part is read back as the last entry of the assembly's Parts.
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.SharedLibrary.CalcComLengthHelpers

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary


#Region " CreateBOMParts_ExteriorDoor "
#Region " CreateBOMParts_ExteriorDoorGlazingBead "
    ''' <summary>
    ''' oWindow supplies the unit-level question answers and the panel subunits. oPanelAssembly
    ''' decides which panel is processed, through its "Panel Label" instruction, and receives every
    ''' part this method creates.
    ''' </summary>
    Private Sub CreateBOMParts_ExteriorDoorGlazingBead(ByVal oWindow As AWindow, ByVal oPanelAssembly As CommonLibrary.MultilevelBom)

        ' Custom panel styles and "Other Component" units get no glazing bead parts here, so the
        ' method returns before any part is created.
        Dim sPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
        If sPanelStyle.StartsWith("Custom Panel Style") Then
            Exit Sub
        End If
        If CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True) = "Other Component" Then
            Exit Sub
        End If

        ' These flags are computed once and used inside the loops. bIsMultiSlide and
        ' bIsCornerSection together decide whether a segment is skipped, and the series and door
        ' flags choose the compensation branch for each bead.
        Dim bIsCornerSection As Boolean = CC_IsCornerSection(DirectCast(oWindow, Window))
        Dim bIsMultiSlide As Boolean = CC_IsMultiSlide(DirectCast(oWindow, Window))
        Dim bIsVistaLuxe As Boolean = (oWindow.SeriesName = "VistaLuxe Collection")
        Dim bIsVivante As Boolean = (oWindow.SeriesName = "Vivante Windows and Doors")

        Dim bIsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(DirectCast(oWindow, Window))
        Dim bIsSwingingDoorTransom As Boolean = CSSharedFunctions.CC_IsSwingingDoorTransom(DirectCast(oWindow, Window))


        Dim sOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
        Dim sOperationSidelite As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation", True)
        ' The sequence code is passed only to the vinyl bracket and holder lookups. The wood parts
        ' created for wood panels get an empty sequence code.
        Dim sProductSequenceCode As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)

        ' Determine what Sash Construction Value
        Dim sSashConstruction As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Construction", True)

#Region " Change Operation for PKW2667 "
        ' An inswing exterior door in the bIsVistaLuxe series with a "Fixed - Direct Set" sidelite
        ' is treated as Outswing from here on. In the per-segment branch below, the exterior-door
        ' clause still excludes a direct-set sidelite. Such a unit therefore reaches the first
        ' compensation branch only if bIsSwingingDoorTransom is also true; otherwise it uses the
        ' default branch.
        If bIsVistaLuxe And bIsExteriorDoor And sOperation = "Inswing" And sOperationSidelite = "Fixed - Direct Set" Then
            sOperation = "Outswing"
        End If

#End Region


        ' Get Species, ColorFinish, Glazing Bead
        Dim sSpecies As String = GetSpeciesFinishColorDescription(DirectCast(oWindow, Window), "Glazing Bead", "Interior").Species
        ' The species comes from the glazing bead's interior description, but the colour/finish
        ' comes from the panel's interior description. Both are reused for every bead part.
        Dim sColorFinish As String = GetSpeciesFinishColorDescription(DirectCast(oWindow, Window), "Panel", "Interior").ColorFinish
        Dim sGlazingBead As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead", True)

        ' The panel sticking width fills all four sticking values of every compensation-settings
        ' call below.
        Dim nSRPanelStickingWidth As Single = GetSRPanelStickingWidth(oWindow)

        ' This single list collects the instructions for every part the method creates. Entries
        ' are only ever appended to it and never removed here.
        Dim oGlBeadList As New CommonLibrary.MultilevelBomInstructionList

        'Parts for Fixed SUbunits Left (glazing bead)

        Dim oP As Window
        ' Every panel subunit is visited, but work is done only for the one whose computed label
        ' equals the assembly's "Panel Label" instruction. The check first confirms that the
        ' instruction exists.
        For Each oP In DirectCast(oWindow.SubUnits.GetByType(SubUnitTypes.Panel), System.Collections.ArrayList)

            If oPanelAssembly.Instructions("Panel Label") IsNot Nothing AndAlso oPanelAssembly.Instructions("Panel Label").Value = GetPanelLabelValueForSlabSubUnits(oWindow, oP, oPanelAssembly) Then
                'need to grab all Units that match...parent = P
                Dim oRListRightPanel As WindowList = GetAllSubUnitsInSlabByType(oP, SubUnitTypes.Stile)
                Dim oRight As AWindow
                For Each oRight In oRListRightPanel
                    Dim sAssemblyLabelRight As String = CreateBOMParts_StileAndRailDoorPanels_GetAssemblyLabel(oRight)

                    ' Don't exclude Vents for Door Panel BOM Parts
                    Dim aSegSet() As AWindow = {oRight}
                    Dim oWT As WindowTypes = oRight.WindowType
                    ' A FixedInSash stile whose first glass has exactly four segments is treated
                    ' as FixedCasement, but only when computing its component segments. With three
                    ' segments, or with no glass at all, the original window type is kept.
                    If oWT = WindowTypes.FixedInSash AndAlso oRight.glass.Count > 0 AndAlso oRight.glass(0).GlassSegments.Count = 4 Then
                        oWT = WindowTypes.FixedCasement
                    End If
                    ' The first glass's segments are turned into component segments, their lengths
                    ' are computed with no extra settings, and the result is rotated. The rotated
                    ' array is both iterated below and passed whole into each part creation.
                    Dim oCompSegments() As CompSegment = GetCompSegments(oRight.glass(0).GlassSegments, oWT, oRight.Facing)
                    Dim oCompSegments2() As CompSegment = CalcCompLengths(oCompSegments, Nothing)

                    Dim sCompSegments() As CompSegment = CSSharedFunctions.RotateCompSegments(oCompSegments2)

                    'used to control whether to skip it
                    Dim bGoAhead As Boolean = True
                    'used to figure out if it has a radius.
                    Dim bHasRadius As Boolean = False

                    For Each oSeg As CompSegment In sCompSegments
                        ' Both flags are reset for each segment, so a skip or radius decision
                        ' never carries over to the next segment.
                        bGoAhead = True
                        bHasRadius = False

                        ' A segment counts as radiused only if the unit is both a radius head and
                        ' impact, and the segment itself has ISRadius > 0. The resulting flag
                        ' changes the profile lookup for this one segment.
                        If CSSharedFunctions.CC_IsRadiusHead(DirectCast(oWindow, Window)) And _
                            CSSharedFunctions.CC_IsImpact(DirectCast(oWindow, Window)) And _
                            oSeg.ISRadius > 0 Then
                            bHasRadius = True
                        End If

                        Dim sProfile As String = CSSharedFunctions.BOM_GetPartProfile_GlazingBead(oWindow, oRight, "Profile", bHasRadius)


                        If bIsMultiSlide Then
                            ' On a multi-slide corner section, the Side2 segment of the panel
                            ' labelled "Panel 2" gets no bead, bracket or holder. Every other
                            ' segment goes ahead.
                            If bIsCornerSection AndAlso (oSeg.Orientation = Orientation.Side2 And GetPanelLabelValueForSlabSubUnits(oWindow, oP, oPanelAssembly) = "Panel 2") Then
                                bGoAhead = False
                            End If
                        End If

                        If bGoAhead Then
                            ' The orientation enum name becomes the part orientation text. Later
                            ' bracket length rules test whether it contains "Side".
                            Dim sPartOrientation As String = oSeg.Orientation.ToString
                            Dim sDescription As String = BOM_CreatePartDescription("Glazing Bead", sSpecies, "", sPartOrientation, True)
                            oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Part Class", "Wood Part"))
                            oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", sSpecies))
                            oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", "-"))
                            oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Glazing Bead", sGlazingBead))
                            oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Color", sColorFinish))
                            oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Assembly Label", sAssemblyLabelRight))

                            ' PKW-1025
                            If bIsVistaLuxe And sOperation = "Outswing" And _
                                    ((bIsExteriorDoor And Not sOperationSidelite = "Fixed - Direct Set") Or (bIsSwingingDoorTransom)) Then

                                Dim oCompSettings As New CompSettings
                                ' These offsets alternate between 0.1328125 and 0.1640625 across
                                ' the four positions. The other two branches use 0.132813 in all
                                ' four.
                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings( _
                                                        nSRPanelStickingWidth, nSRPanelStickingWidth, nSRPanelStickingWidth, nSRPanelStickingWidth, _
                                                        0.13281250R, 0.1640625R, 0.13281250R, 0.1640625R, _
                                                        "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)

                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProfile, "Wood Part", _
                                                    "Glazing Bead", 0, oCompSettings, oWindow, oPanelAssembly, _
                                                    sCompSegments, oSeg, oGlBeadList)

                            ElseIf bIsVivante Then

                                ' sPackage and sGlazingBeadArchitecturalDetail both start from the
                                ' package answer. If the package is "Specify", each is replaced by
                                ' its own detail question.
                                Dim sPackage As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package", True)
                                Dim sGlazingBeadArchitecturalDetail As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package", True)
                                Dim sPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
                                Dim sGBType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oRight, "Glass", "Glass Type", True)
                                Dim sTotalGlassPackage As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True)

                                Dim dPartWidth As Single = 0
                                Dim expr As String = ""

                                If sPackage = "Specify" Then
                                    sPackage = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Exterior Sticking Architectural Detail", True)
                                    sGlazingBeadArchitecturalDetail = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Glazing Bead Architectural Detail", True)
                                End If
                                ' Only "Traditional" and "Cosmopolitan" override the profile. Any
                                ' other detail keeps the profile looked up for this segment.
                                If sGlazingBeadArchitecturalDetail = "Traditional" Then
                                    sProfile = "7003"
                                ElseIf sGlazingBeadArchitecturalDetail = "Cosmopolitan" Then
                                    sProfile = "7008"
                                End If

                                ' The glass type picks a width key, and unlisted types fall back
                                ' to ".8x". For example, "Lami34" gives "1.147", and "Lami20" or
                                ' an unknown type gives ".8x".
                                Select Case sGBType
                                    Case "Lami20", "Lami21", "Lami22", "Lami23", "Lami24", "Lami25", "Lami27", "Lami28", "Lami42", "Lami47", "Lami60", "Lami61", "Lami62", "Lami63", "Lami64", "Lami65", "Lami66", "Lami69"
                                        expr = ".8x"
                                    Case "Lami34", "Lami44", "Lami67", "Lami70"
                                        expr = "1.147"

                                    Case Else
                                        expr = ".8x"
                                End Select
#Region "Select Case versus Triple Glazed question"
                                ' A triple-glazed package overrides whatever the glass type chose.
                                ' For example, "Lami34" that is triple glazed ends up as "1.398".
                                If sTotalGlassPackage = "Triple Glazed" Then
                                    expr = "1.398"
                                End If

                                ' The width key maps to a part width: ".8x" gives 1.28125, "1.147"
                                ' gives 1, and "1.398" gives 0.71875.
                                Select Case expr
                                    Case ".8x"
                                        dPartWidth = 1.28125
                                    Case "1.147"
                                        dPartWidth = 1
                                    Case "1.398"
                                        dPartWidth = 0.71875
                                End Select
#End Region

                                ' Part Width is added before the part is created, so this part's
                                ' creation call receives it.
                                oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Part Width", dPartWidth))

                                Dim oCompSettings As New CompSettings
                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings( _
                                                        nSRPanelStickingWidth, nSRPanelStickingWidth, nSRPanelStickingWidth, nSRPanelStickingWidth, _
                                                        0.132813R, 0.132813R, 0.132813R, 0.132813R, _
                                                        "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)

                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProfile, "Wood Part", _
                                                    "Glazing Bead", 0, oCompSettings, oWindow, oPanelAssembly, _
                                                    sCompSegments, oSeg, oGlBeadList)
                            Else

                                Dim oCompSettings As New CompSettings
                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings( _
                                                        nSRPanelStickingWidth, nSRPanelStickingWidth, nSRPanelStickingWidth, nSRPanelStickingWidth, _
                                                        0.132813R, 0.132813R, 0.132813R, 0.132813R, _
                                                        "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)

                                CSSharedFunctions.CreatePartGeoBOM_CreatePart(sDescription, sProfile, "Wood Part", _
                                                    "Glazing Bead", 0, oCompSettings, oWindow, oPanelAssembly, _
                                                    sCompSegments, oSeg, oGlBeadList)
                            End If

                            'PKW-1630 Set the Part Description for Glazing Bead
                            Dim oNewPart As CommonLibrary.MultilevelBomPart = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                            ' A "Custom" bead always gets the make-to-order ID and a "Custom "
                            ' description prefix. The free-text instruction is added only when the
                            ' Glass question exists, is a text box, is visible and is not empty.
                            If sGlazingBead = "Custom" Then
                                If oWindow.QuestionGroups("Glass") IsNot Nothing AndAlso _
                                        oWindow.QuestionGroups("Glass").Questions("Custom Glazing Bead") IsNot Nothing AndAlso _
                                        oWindow.QuestionGroups("Glass").Questions("Custom Glazing Bead").QuestionType = QuestionTypes.TextBox AndAlso _
                                        oWindow.QuestionGroups("Glass").Questions("Custom Glazing Bead").CurrentStringValue.Length > 0 AndAlso _
                                        oWindow.QuestionGroups("Glass").Questions("Custom Glazing Bead").Visible Then
                                    AddNewPartInstruction(oNewPart, "Custom Glazing Bead", oWindow.QuestionGroups("Glass").Questions("Custom Glazing Bead").CurrentStringValue)
                                End If
                                oNewPart.ID = "MakeToOrderWoodPart"
                                oNewPart.Description = "Custom " + oNewPart.Description
                            End If

                            ' This runs after the "Custom " prefix above. For sGlazingBead =
                            ' "Custom" it is skipped, as that prefix is already applied.
                            If Not sGlazingBead = "" AndAlso Not sGlazingBead = "Custom" Then
                                ' Any other non-empty bead answer is placed in front of the
                                ' description. For example, a bead answer "Beveled" makes "Beveled
                                ' " the description's prefix.
                                oNewPart.Description = sGlazingBead + " " + oNewPart.Description
                            End If
                            AddComponentPartsInstructions_GlazingBead(oNewPart, oPanelAssembly)

                            'Bump up Lengths / Part Num for Glazing Bead Attachment Bracket.
                            Dim sBracketPartNum As String = ""
                            ' The bracket length starts from the segment length. Side segments are
                            ' then shortened and other segments lengthened, by amounts set by the
                            ' profile group.
                            Dim dBracketLength As Single = oSeg.Seg.Length

                            'UNITE  Head Vista
                            Select Case sProfile
                                ' Example for this group: a LeftSide segment of 30 gives a bracket
                                ' of 29.4375, and a Head segment of 30 gives 30.125.
                                Case "1055", "1146", "1147"
                                    sBracketPartNum = "B5805"


                                    If sPartOrientation.Contains("Side") Then

                                        dBracketLength -= 0.5625
                                    Else
                                        dBracketLength += 0.125
                                    End If
                                    'UNITE xD  Head Vista
                                Case "1060", "1148", "1149"
                                    sBracketPartNum = "B5804"


                                    If sPartOrientation.Contains("Side") Then

                                        dBracketLength -= 0.875
                                    Else
                                        dBracketLength += 0.125
                                    End If
                                    'UNITE xD Interlock  Head Vista
                                Case "1061", "1150", "1151"
                                    sBracketPartNum = "B5806"


                                    If sPartOrientation.Contains("Side") Then

                                        dBracketLength -= 0.875
                                    Else
                                        dBracketLength += 0.125
                                    End If
                                    'Configurable Separate Sill, Head, Jamb
                                Case "1900"
                                    sBracketPartNum = "B5802"


                                    If sPartOrientation.Contains("Side") Then

                                        dBracketLength -= 0.5625
                                    Else
                                        dBracketLength += 0.125
                                    End If
                                    'Vista Head
                                Case "1138", "1128", "1139", "1129", "1145", "1152", "1153"
                                    sBracketPartNum = "B5828"


                                    If sPartOrientation.Contains("Side") Then

                                        dBracketLength -= 1
                                    Else
                                        dBracketLength += 0.125
                                    End If
                                    ' Radius HD
                                Case "6973", "6974", "7530"
                                    ' This group is the only one where non-side segments gain
                                    ' 0.265625 instead of 0.125, with sides losing the same
                                    ' amount.
                                    sBracketPartNum = "B5236"


                                    If sPartOrientation.Contains("Side") Then

                                        dBracketLength -= 0.265625
                                    Else
                                        dBracketLength += 0.265625
                                    End If
                                ' These profiles match but set no part number, so no bracket is
                                ' created for them. The same is true of any profile not listed.
                                Case "1074"
                                Case "1075"
                                    ' Door Foot
                                Case "1089"


                            End Select

                            'Add Instructions for Impact Bracket (from Vinyl Components)
                            If (Not sBracketPartNum = "") And dBracketLength > 0 Then
                                Dim sDescription_Bracket As String = BOM_CreatePartDescription("Impact Bracket", "", "", sPartOrientation, True)

                                ' Cut Length and Assembly Label are appended to the shared list
                                ' before the bracket lookup, so that call receives them.
                                oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Cut Length", dBracketLength))
                                oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Assembly Label", sAssemblyLabelRight))

                                CreatePartByLookup(oPanelAssembly, "Vinyl Component", sBracketPartNum, sBracketPartNum, sDescription_Bracket, 1, "", "Impact Bracket", sProductSequenceCode, oGlBeadList)

                            End If


                            ' Add Glazing Bead Attachment Bracket
                            'Glazing Bead Holder 10123 Profile -- Gormet North Bracket = B5248 -- need to add in 4x with miter cuts -- Only Need Profiles for 6316 or 6342. FOUNDATION + VANTAGE THRESHOLD LTL
                            Select Case sProfile
                                ' Holder profiles get a B5248 holder cut to the segment length
                                ' plus 0.21875. This overwrites the bracket length already used
                                ' above. Continue For then moves on to the next segment.
                                Case "6316", "6318", "6320", "6321", "6322", "6323", "6324", "6325", "6326", "6327", "6328", "6329", "6330", "6331", "6332", "6333", "6334", "6335", "6336", "6337", "6338", "6339", "6340", "6341", "6342", "6345"

                                    Dim sDescription_GBHolder As String = BOM_CreatePartDescription("Glazing Bead Holder", "", "", sPartOrientation, True)
                                    dBracketLength = oSeg.Seg.Length + 0.21875

                                    oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Cut Length", dBracketLength))
                                    oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Part Orientation", sPartOrientation))

                                    CreatePartByLookup(oPanelAssembly, "Vinyl Component", "B5248", "B5248", sDescription_GBHolder, 1, "", "Glazing Bead Holder", sProductSequenceCode, oGlBeadList)
                                    Continue For
                            End Select
                        End If

                    Next

                Next

                'need to grab all Units that match...parent = P
                If sSashConstruction.Contains("Fixed") Then
                    Dim oSL As Window
                    For Each oSL In CommonConstants.FindSubUnits(DirectCast(oP, AWindow), "Wood Panel")
                        Dim sAssemblyLabelSL As String = CreateBOMParts_StileAndRailDoorPanels_GetAssemblyLabel(oSL)
                        'DH, LS, RS, Mullion
                        Dim sProfile_SL As String = CSSharedFunctions.BOM_GetPartProfile_GlazingBead(oWindow, oSL, "Profile", False)
                        Dim sCodeProfile As String = ""

                        'Get the Opp Prof from GlazingBead if the Source is Partner
                        If sCodeProfile = "" Then
                            ' The code profile normally comes from the glazing-bead answer.
                            ' "Square (S4S)" becomes "Square", and "Impact" or "Secure Glazed"
                            ' becomes "Square" for bIsVistaLuxe units and "Beveled" for all
                            ' others.
                            sCodeProfile = sGlazingBead
                            If sCodeProfile = "Square (S4S)" Then
                                sCodeProfile = "Square"
                            ElseIf sCodeProfile = "Impact" Or sCodeProfile = "Secure Glazed" Then
                                If bIsVistaLuxe Then
                                    sCodeProfile = "Square"
                                Else
                                    sCodeProfile = "Beveled"
                                End If
                            End If

                            'sCodeProfile
                            If sCodeProfile = "" Then

                                Select Case CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Sticking", True)
                                    Case "Ovolo Sticking (Type A)"
                                        sCodeProfile = "Ovolo"
                                    Case "Beveled Sticking (Type B)"
                                        sCodeProfile = "Beveled"
                                    Case "Mission Sticking (Type C)"
                                        sCodeProfile = "Square"
                                    Case Else
                                        If bIsVistaLuxe Then
                                            sCodeProfile = "Square"
                                        Else
                                            sCodeProfile = "Beveled"
                                        End If
                                End Select
                            End If
                        End If

                        ' Four mitred pieces are made in the order sill, left, head, right. Sill
                        ' and head use the panel width; the sides use its height.
                        For i As Integer = 1 To 4
                            Dim dLength As Single = 0
                            Dim sPartOrientation As String = ""

                            Select Case i
                                Case 1
                                    sPartOrientation = "Sill"
                                    dLength = oSL.Width
                                    ' Sill
                                Case 2
                                    sPartOrientation = "LeftSide"
                                    dLength = oSL.Height
                                    ' Left
                                Case 3
                                    sPartOrientation = "Head"
                                    dLength = oSL.Width
                                    ' Head
                                Case 4
                                    sPartOrientation = "RightSide"
                                    dLength = oSL.Height
                                    ' Right
                            End Select
                            Dim sDescription As String = BOM_CreatePartDescription("Glazing Bead", sSpecies, "", sPartOrientation, True)
                            oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Interior Species", sSpecies))
                            oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Exterior Species", "-"))
                            oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Color", sColorFinish))
                            oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Glazing Bead", sCodeProfile))

                            oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Part Orientation", sPartOrientation))
                            oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Cut Angle 1", "45"))
                            oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Cut Angle 2", "45"))
                            ' Each cut length is the panel dimension plus 0.265625. For example, a
                            ' 20 by 30 wood panel gives sill and head at 20.265625 and sides at
                            ' 30.265625.
                            oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Cut Length", dLength + 0.265625))
                            oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Assembly Label", sAssemblyLabelSL))

                            'PKW-1630 Set the Part Description for Glazing Bead
                            CreatePartByLookup(oPanelAssembly, "Wood Part", sProfile_SL, sProfile_SL, sDescription, 1, "", "Glazing Bead", "", oGlBeadList)
                            Dim oNewPartSL As CommonLibrary.MultilevelBomPart = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                            ' The code profile is "Custom" only when the bead answer was "Custom".
                            ' It then gets the same make-to-order ID, prefix and conditional
                            ' free-text instruction as the stile beads.
                            If sCodeProfile = "Custom" Then
                                If sGlazingBead = "Custom" AndAlso oWindow.QuestionGroups("Glass") IsNot Nothing AndAlso _
                                        oWindow.QuestionGroups("Glass").Questions("Custom Glazing Bead") IsNot Nothing AndAlso _
                                        oWindow.QuestionGroups("Glass").Questions("Custom Glazing Bead").QuestionType = QuestionTypes.TextBox AndAlso _
                                        oWindow.QuestionGroups("Glass").Questions("Custom Glazing Bead").CurrentStringValue.Length > 0 AndAlso _
                                        oWindow.QuestionGroups("Glass").Questions("Custom Glazing Bead").Visible Then
                                    AddNewPartInstruction(oNewPartSL, "Custom Glazing Bead", oWindow.QuestionGroups("Glass").Questions("Custom Glazing Bead").CurrentStringValue)
                                End If
                                oNewPartSL.ID = "MakeToOrderWoodPart"
                                oNewPartSL.Description = "Custom " + oNewPartSL.Description
                            End If

                            ' Add Wood Panel Attachment Bracket
                            'Glazing Bead Holder 10123 Profile -- Gormet North Bracket = B5248 -- need to add in 4x with miter cuts -- Only Need Profiles for 6316 or 6342. FOUNDATION + VANTAGE THRESHOLD LTL

                            Dim bHasRadius As Boolean = CSSharedFunctions.CC_IsRadiusHead(DirectCast(oWindow, Window))

                            Dim sBracketPartNumSL As String = ""
                            ' The wood-panel bracket starts from the raw panel dimension, not from
                            ' the cut length with 0.265625 added.
                            Dim dBracketLengthSL As Single = dLength
                            ' UNITE Head Vista
                            Select Case sProfile_SL
                                ' For this group the part number depends on the radius head, but
                                ' the length always drops by 1. For example, a 30-high side gives
                                ' a 29 bracket.
                                Case "6680", "6681", "6682"
                                    If bHasRadius Then
                                        sBracketPartNumSL = "B5801"


                                        dBracketLengthSL -= 1

                                    Else
                                        sBracketPartNumSL = "B5805"


                                        dBracketLengthSL -= 1

                                    End If
                                Case "6942", "6943"
                                    'Brush Track in connection with Heights Head
                                    '3/8" lower than the top of the panel; The BB netted width (seen from inside) 
                                    '3/16" each side Wood Panels Bracket B5801
                                    sBracketPartNumSL = "B5801"

                                    dBracketLengthSL -= 1
                            End Select

                            'PKW-2484 BB Left Side Dimensions Incorrect - Next line was using the original Glazing Bead Profile for 
                            'the switch when it should be checking the loopup to see If there is a bracket.

                            'Add Instructions for Bracket (from Vinyl Components)
                            If (Not sBracketPartNumSL = "") And dBracketLengthSL > 0 Then
                                Dim sDescription_Bracket As String = BOM_CreatePartDescription("Wood Panel Bracket", "", "", sPartOrientation, True)

                                oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Cut Length", dBracketLengthSL))
                                oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Assembly Label", sAssemblyLabelSL))

                                CreatePartByLookup(oPanelAssembly, "Vinyl Component", sBracketPartNumSL, sBracketPartNumSL, sDescription_Bracket, 1, "", "Wood Panel Bracket", sProductSequenceCode, oGlBeadList)

                            End If

                            Select Case sProfile_SL
                                ' Holder profiles are not among the bracket cases above, so their
                                ' holder length is the unchanged panel dimension. Here 0.21875 is
                                ' not added, unlike the holders for stile segments.
                                Case "6316", "6318", "6320", "6321", "6322", "6323", "6324", "6325", "6326", "6327", "6328", "6329", "6330", "6331", "6332", "6333", "6334", "6335", "6336", "6337", "6338", "6339", "6340", "6341", "6342", "6345"

                                    Dim sDescription_GBHolder As String = BOM_CreatePartDescription("Glazing Bead Holder", "", "", sPartOrientation, True)

                                    oGlBeadList.Add(New TormeVex.MultilevelBomInstruction("Cut Length", dBracketLengthSL))

                                    CreatePartByLookup(oPanelAssembly, "Vinyl Component", "B5248", "B5248", sDescription_GBHolder, 1, "", "Glazing Bead Holder", sProductSequenceCode, oGlBeadList)
                                    ' Continue For moves on to the next of the four pieces for
                                    ' this wood panel.
                                    Continue For
                            End Select

                        Next

                    Next
                End If
            End If
        Next

    End Sub

#End Region
#End Region

End Class

#Region " Find Nested Sash Help Function "
#End Region
