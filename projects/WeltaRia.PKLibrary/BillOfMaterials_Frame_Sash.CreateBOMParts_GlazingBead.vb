' Builds the glazing bead part list for a window's sashes, and supplies joint settings and segment
' join data for geometry-based parts. CreateBOMParts_GlazingBead walks each matching sash's glass
' segments in rotated order. For each segment it creates one glazing bead part in the panel
' assembly and tags that part with its applied finish. It may then add an impact bracket and a
' glazing bead holder, chosen by the bead's profile code. WoodGetSashGlazingBeadCompSettings and
' WoodGetFrameCompSettings turn a part's named instructions into joint settings.
' CreatePartGeoBom_CombineGeoBomParts_GetInfo records which consecutive segments may be joined.
Imports System.Math
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia.PKLibrary.SharedLibrary.CalcComLengthHelpers

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "BOM Parts Creation Methods"

    ''' <summary>
    ''' Adds one glazing bead per glass segment of every sash that IsCorrectGlassforSash accepts for
    ''' this assembly, plus optional bracket and holder parts. New parts are appended to
    ''' oPanelAssembly.Parts in segment order.
    ''' </summary>
    Private Sub CreateBOMParts_GlazingBead(ByVal oWindow As AWindow, ByVal oPanelAssembly As MultilevelBom)
        ' Species, applied finish and colour are read once per window and reused for every
        ' segment's description and instructions.
        Dim strPartSpecies As String = GetSpeciesFinishColorDescription(oWindow, "Glazing Bead", "Interior", True).Species
        Dim strPanelGlazingBeadAppliedFinish As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead", True)
        Dim strPanelColorFinish As String = GetSpeciesFinishColorDescription(oWindow, "Panel", "Interior", True).ColorFinish

        ' This value is passed only to the bracket and holder lookups further down.
        Dim strVenturaAppWidth As String = CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)

        ' Scalar is passed as the first four arguments of CreatePartGeoBOM_GetCompSettings. It is
        ' 0.625 unless the grille application is "True Divided Lites", which gives 0.4375.
        Dim Scalar As Single = 0.625
        If GetGrilleAppBackEndValue(oWindow.Grilleapp) = "True Divided Lites" Then
            Scalar = 0.4375
        End If

        ' Create Cut Length Instructions
        Dim oCutLengthInstruction As New MultilevelBomInstructionList
        For Each oSash As Window In oWindow.SubUnits.GetByType(SubUnitTypes.CT_SASH)
            If IsCorrectGlassforSash(oWindow, oPanelAssembly.Name, oSash.SubUnitName) = False Then
                Continue For
            End If

            ' A sash typed O_FRAME_O_CS whose first glass has exactly four segments is handled as
            ' I_FRAME_I when its comp segments are computed. Any other segment count keeps the
            ' sash's own type.
            Dim WT As WindowTypes = oSash.WindowType
            If WT = WindowTypes.O_FRAME_O_CS And oSash.glass.Count > 0 Then
                If oSash.glass(0).GlassSegments.Count = 4 Then
                    WT = WindowTypes.I_FRAME_I
                End If
            End If

            ' Only the first glass of the sash is used. Its segments get calculated lengths and
            ' are then rotated. The loop below runs over the rotated order, and the whole rotated
            ' array is also passed to part creation alongside the current segment.
            Dim CompSegs() As CompSegment = CalcCompLengths(GetCompSegments(oSash.glass(0).GlassSegments, WT, oSash.Facing))
            Dim RotatedCompSegs() As CompSegment = RotateCompSegments(CompSegs)
            Dim oCS As CompSegment
            For Each oCS In RotatedCompSegs
                Dim strPartOrientation As String = oCS.Orientation.ToString()

                Dim blnIsRadiusPart = False
                ' A segment counts as a radius part only when the window is both radius-headed and
                ' impact and the segment's ISRadius is above zero. The flag changes which profile
                ' the lookup returns.
                If CC_IsRadiusHead(oWindow) And CC_IsImpact(oWindow) Then
                    If oCS.ISRadius > 0 Then blnIsRadiusPart = True
                End If

                'Get Profile
                Dim strPartProfile As String = BOM_GetPartProfile_GlazingBead(oWindow, oSash, "Profile", blnIsRadiusPart)


                Dim strPartDescription As String = BOM_CreatePartDescription("Glazing Bead", strPartSpecies, "", strPartOrientation)

                ' This list is started afresh for each segment. Each call below is handed only
                ' the entries added for this segment.
                oCutLengthInstruction = New MultilevelBomInstructionList
                ' These four instructions are the same for every segment. Exterior species is
                ' always "-".
                oCutLengthInstruction.add(New MultilevelBomInstruction("Interior Species", strPartSpecies))
                oCutLengthInstruction.add(New MultilevelBomInstruction("Exterior Species", "-"))
                oCutLengthInstruction.add(New MultilevelBomInstruction("Glazing Bead", strPanelGlazingBeadAppliedFinish))
                oCutLengthInstruction.add(New MultilevelBomInstruction("Color", strPanelColorFinish))

                'Orientation Specifc
                Dim strProductModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
                ' Model and assembly name are compared as exact strings. Only the "Majesta" model
                ' on the "Sash - Top" assembly takes the fixed-offset path.
                If strProductModel = "Majesta" And oPanelAssembly.Name = "Sash - Top" Then
                    ' Continue For here skips to the next segment. No bead, bracket or holder is
                    ' made for the sill.
                    If strPartOrientation = "Sill" Then
                        ' Majesta doesn't have a glazing bead on the top sash sill
                        Continue For
                    End If
                    ' Fixed offsets are used instead of comp settings. Miter is passed for the
                    ' head method and LapSillThrough for the sill method.
                    CreatePartsWithDimensions(strPartDescription, strPartProfile, strPartOrientation, 0, _
                                              -0.1796875, 0.132813, -0.1796875, 0.132813, _
                                              "Miter", "LapSillThrough", "Glazing Bead", _
                                              oWindow, oPanelAssembly, oCutLengthInstruction)
                Else
                    Dim oCompSettings As New CompSettings
                    ' The remaining optional arguments are left at their defaults, and
                    ' oCompSettings is filled by the call.
                    CreatePartGeoBOM_GetCompSettings(Scalar, Scalar, Scalar, Scalar, 0.132813, 0.132813, 0.132813, 0.132813, , , , , , , , , , , , , , , oCompSettings)
                    CreatePartGeoBOM_CreatePart(strPartDescription, strPartProfile, "Wood Part", "Glazing Bead", 0, oCompSettings, oWindow, oPanelAssembly, RotatedCompSegs, oCS, oCutLengthInstruction)
                End If

                ' Add Color information to the description
                Dim oPart As MultilevelBomPart = oPanelAssembly.Parts(oPanelAssembly.Parts.Count - 1)
                ' An empty applied finish leaves the description unchanged. Otherwise the finish
                ' is prepended with a space.
                If strPanelGlazingBeadAppliedFinish <> "" Then
                    oPart.Description = strPanelGlazingBeadAppliedFinish & " " & oPart.Description
                End If
                AddComponentPartsInstructions_GlazingBead(oPart, oPanelAssembly)

                ' The bracket length starts from the segment length and is adjusted by profile.
                ' Side orientations shorten it, and all others lengthen it by a fixed amount.
                Dim txtRight As String = ""
                Dim dblPartLength As Single = oCS.Seg.Length
                ' Worked example: profile "1060" on a 30 long side gives 30 - 0.875 = 29.125. On a
                ' head of 30 it gives 30.125. Profiles "6973", "6974" and "7530" use 0.265625 both
                ' ways.
                Select Case strPartProfile
                    Case "1055", "1146", "1147"
                        txtRight = "B5805"
                        ' Contains is used, so both "LeftSide" and "RightSide" take the side
                        ' branch.
                        If strPartOrientation.Contains("Side") Then
                            dblPartLength -= 0.5625
                        Else
                            dblPartLength += 0.125
                        End If
                    Case "1060", "1148", "1149"
                        txtRight = "B5804"
                        If strPartOrientation.Contains("Side") Then
                            dblPartLength -= 0.875
                        Else
                            dblPartLength += 0.125
                        End If
                    Case "1061", "1150", "1151"
                        txtRight = "B5806"
                        If strPartOrientation.Contains("Side") Then
                            dblPartLength -= 0.875
                        Else
                            dblPartLength += 0.125
                        End If
                    Case "1900"
                        txtRight = "B5802"
                        If strPartOrientation.Contains("Side") Then
                            dblPartLength -= 0.5625
                        Else
                            dblPartLength += 0.125
                        End If
                    Case "1138", "1128", "1139", "1129", "1145", "1152", "1153", "7580"
                        txtRight = "B5828"
                        If strPartOrientation.Contains("Side") Then
                            dblPartLength -= 1
                        Else
                            dblPartLength += 0.125
                        End If
                    Case "6973", "6974", "7530"
                        txtRight = "B5236"
                        If strPartOrientation.Contains("Side") Then
                            dblPartLength -= 0.265625
                        Else
                            dblPartLength += 0.265625
                        End If
                    ' These three profiles match but set nothing, so, like any unlisted profile,
                    ' they get no bracket.
                    Case "1074", "1075", "1089"
                End Select
                ' A bracket is made only for a listed profile with a positive length. For example,
                ' a 0.75 side with profile "1138" gives 0.75 - 1 = -0.25, so no bracket is added.
                If txtRight <> "" And dblPartLength > 0 Then
                    Dim txtRightDescr As String = BOM_CreatePartDescription("Impact Bracket", , , strPartOrientation)
                    ' The cut length is appended to the same instruction list already used for
                    ' this segment's glazing bead, then the list is passed to the bracket lookup.
                    oCutLengthInstruction.add(New MultilevelBomInstruction("Cut Length", CStr(dblPartLength)))
                    CreatePartByLookup(oPanelAssembly, "Vinyl Component", txtRight, txtRight, txtRightDescr, 1, , "Impact Bracket", strVenturaAppWidth, oCutLengthInstruction)
                End If

                Select Case strPartProfile
                    ' Holder profiles are checked independently of the bracket profiles, so a
                    ' segment can receive a holder, a bracket, neither, or, if a code ever appears
                    ' in both lists, both.
                    Case "6316", "6318", "6320", "6321", "6322", "6323", "6324", "6325", "6326", "6327", "6328", "6329", "6330", _
                    "6331", "6332", "6333", "6334", "6335", "6336", "6337", "6338", "6339", "6340", "6341", "6342", "6345"
                        Dim strHolderDescr As String = BOM_CreatePartDescription("Glazing Bead Holder", , , strPartOrientation)
                        ' The holder length restarts from the raw segment length, ignoring any
                        ' bracket adjustment. For example, 24 becomes 24.21875.
                        dblPartLength = oCS.Seg.Length + 0.21875
                        oCutLengthInstruction.add(New MultilevelBomInstruction("Cut Length", CStr(dblPartLength)))
                        oCutLengthInstruction.add(New MultilevelBomInstruction("Part Orientation", strPartOrientation))
                        CreatePartByLookup(oPanelAssembly, "Vinyl Component", "B5248", "B5248", strHolderDescr, 1, , "Glazing Bead Holder", strVenturaAppWidth, oCutLengthInstruction)
                End Select

            Next

        Next
    End Sub
#End Region

    ''' <summary>
    ''' Converts a sash glazing bead part's instructions into CompSettings. If any of the eight
    ''' required instructions is missing it returns Nothing, so callers must check for that.
    ''' Thickness is applied only to the side named by the part's orientation, while all four
    ''' offsets are applied.
    ''' </summary>
    Private Function WoodGetSashGlazingBeadCompSettings(ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart) As CompSettings
        Dim oSettings As New CompSettings

        Dim strAssemblyName As String = oAssembly.Name
        Dim strHeadRectMethod As String = "Miter"
        Dim strSillRectMethod As String = "Miter"

        Dim oPartOrientationInstruction As MultilevelBomInstruction = oPart.Instructions.Item("Part Orientation")
        Dim oPartThicknessInstruction As MultilevelBomInstruction = oPart.Instructions.Item("Part Thickness")
        Dim oOffSillInstruction As MultilevelBomInstruction = oPart.Instructions.Item("Offset Sill")
        Dim oOffsetLeftSideInstruction As MultilevelBomInstruction = oPart.Instructions.Item("Offset LeftSide")
        Dim oOffsetHeadInstruction As MultilevelBomInstruction = oPart.Instructions.Item("Offset Head")
        Dim oOffsetRightSideInstruction As MultilevelBomInstruction = oPart.Instructions.Item("Offset RightSide")
        Dim oTenonType1Instruction As MultilevelBomInstruction = oPart.Instructions.Item("Tenon Type 1")
        Dim oTenonType2Instruction As MultilevelBomInstruction = oPart.Instructions.Item("Tenon Type 2")

        If oPartOrientationInstruction Is Nothing Or _
        oPartThicknessInstruction Is Nothing Or _
        oOffSillInstruction Is Nothing Or _
        oOffsetLeftSideInstruction Is Nothing Or _
        oOffsetHeadInstruction Is Nothing Or _
        oOffsetRightSideInstruction Is Nothing Or _
        oTenonType1Instruction Is Nothing Or _
        oTenonType2Instruction Is Nothing Then
            Return Nothing
        End If

        ' An orientation other than the four listed leaves every thickness at its default.
        Select Case oPartOrientationInstruction.Value
            Case "Head"
                If IsNumeric(oPartThicknessInstruction.Value) Then
                    oSettings.HeadT = oPartThicknessInstruction.Value
                End If
            Case "Sill"
                If IsNumeric(oPartThicknessInstruction.Value) Then
                    oSettings.SillT = oPartThicknessInstruction.Value
                End If
            Case "LeftSide"
                If IsNumeric(oPartThicknessInstruction.Value) Then
                    oSettings.LeftSideT = oPartThicknessInstruction.Value
                End If
            Case "RightSide"
                If IsNumeric(oPartThicknessInstruction.Value) Then
                    oSettings.RightSideT = oPartThicknessInstruction.Value
                End If
        End Select

        ' A non-numeric offset leaves that offset at its CompSettings default rather than failing.
        If IsNumeric(oOffSillInstruction.Value) Then
            oSettings.SillO = oOffSillInstruction.Value
        End If
        If IsNumeric(oOffsetLeftSideInstruction.Value) Then
            oSettings.LeftSideO = oOffsetLeftSideInstruction.Value
        End If
        If IsNumeric(oOffsetHeadInstruction.Value) Then
            oSettings.HeadO = oOffsetHeadInstruction.Value
        End If
        If IsNumeric(oOffsetRightSideInstruction.Value) Then
            oSettings.RightSideO = oOffsetRightSideInstruction.Value
        End If

        ' Tenon Type 1 sets the rectangular head joint: "LapHeadThrough" gives HalfLap,
        ' "LapSideThrough" gives Through, "Miter" gives Miter, and any other text gives HalfLap.
        strHeadRectMethod = oTenonType1Instruction.Value
        ' Tenon Type 2 sets the rectangular, radius-eyebrow and point sill joints together.
        ' Unrecognised text falls back to Butt, the same as "LapSillThrough".
        strSillRectMethod = oTenonType2Instruction.Value


        '================================================================================================
        '= Options for Rectangular Heads
        '================================================================================================
        Select Case strHeadRectMethod
            Case "LapHeadThrough"
                oSettings.RectHead = ConstructionType.HalfLap
            Case "LapSideThrough"
                oSettings.RectHead = ConstructionType.Through
            Case "Miter"
                oSettings.RectHead = ConstructionType.Miter
            Case Else
                oSettings.RectHead = ConstructionType.HalfLap
        End Select

        '================================================================================================
        '= Options for Rectangular Sills
        '================================================================================================
        Select Case strSillRectMethod
            Case "LapSillThrough"
                oSettings.RectSill = ConstructionType.Butt
                oSettings.RadEyeSill = ConstructionType.Butt
                oSettings.PolyPointSill = ConstructionType.Butt
            Case "LapSideThrough"
                oSettings.RectSill = ConstructionType.Through
                oSettings.RadEyeSill = ConstructionType.Through
                oSettings.PolyPointSill = ConstructionType.Through
            Case "Miter"
                oSettings.RectSill = ConstructionType.Miter
                oSettings.RadEyeSill = ConstructionType.Miter
                oSettings.PolyPointSill = ConstructionType.Miter
            Case Else
                oSettings.RectSill = ConstructionType.Butt
                oSettings.RadEyeSill = ConstructionType.Butt
                oSettings.PolyPointSill = ConstructionType.Butt
        End Select

        ' The shaped-unit joints are always Miter, whatever the instructions say.
        oSettings.RadExtEyeSide = ConstructionType.Miter     ' Oriel
        oSettings.RadQEyeTSide = ConstructionType.Miter      'Oriel
        oSettings.RadGothicHead = ConstructionType.Miter     'Oriel
        oSettings.PolyTrapSSide = ConstructionType.Miter     ' Trapezoid
        oSettings.PolyTrapTSide = ConstructionType.Miter     'Trapezoid
        oSettings.PolyClipHead = ConstructionType.Miter      'Clipped Corner (Star Shaped)
        oSettings.PolyPointHead = ConstructionType.Miter     'Pentagon

        Return oSettings
    End Function


    ''' <summary>
    ''' Fills two parallel lists, one entry per segment. Each entry is either "" or the index, as a
    ''' string, of the following segment that this segment may be joined to. The extruded list
    ''' allows a join wherever the geometry continues smoothly, and the wood list adds a length
    ''' limit where a straight segment is involved. Both ByRef lists are replaced, not appended to.
    ''' </summary>
    Private Sub CreatePartGeoBom_CombineGeoBomParts_GetInfo(ByVal oSegs() As CompSegment, ByRef oSegsJoinCWIndex_Extruded As List(Of String), ByRef oSegsJoinCWIndex_Wood As List(Of String))
        '=================================================================================================================================================
        '= Get the Comb Join information
        '=================================================================================================================================================
        oSegsJoinCWIndex_Extruded = New List(Of String)
        oSegsJoinCWIndex_Wood = New List(Of String)

        ' Pre-filling with "" makes every index valid and marks "no join" by default.
        For SegIndex As Integer = 0 To oSegs.Length - 1
            oSegsJoinCWIndex_Extruded.Add("")
            oSegsJoinCWIndex_Wood.Add("")
        Next

        ' The last segment is never evaluated, so its entries stay "". A single-segment array
        ' produces two lists holding one "" each.
        For SegIndex As Integer = 0 To oSegs.Length - 1
            ' We want to find out if the end of a segment joins a second (which is the next one in order)
            ' We do not need to check the last segment
            If SegIndex = oSegs.Length - 1 Then Exit For

            Dim oCurrCompSeg As CompSegment = oSegs(SegIndex)
            ' The joinery end angle is converted from radians to degrees so it can be compared
            ' against the degree tolerance.
            Dim CurrSegEndAngle As Single = ConvertRadiansToDegrees(CType(oCurrCompSeg.JoineryEndAngle, Single))
            Dim NextSegIndex As Integer = GetNextSegIndex(SegIndex, oSegs)
            Dim oNextCompSeg As CompSegment = oSegs(NextSegIndex)

            ' Angles may differ by up to 1 degree. A straight segment may be at most 3.0 long for
            ' a wood filler join.
            Dim fltAngleTolerance = 1.0
            Dim JoinLengthTolerance = 3.0
            Dim JoinGapExtrudedAllowed = False
            Dim JoinGapFillerWoodAllowed = False

            ' Now we need to check how the current segment is joined to the next segment
            If Not oCurrCompSeg.RadSeg Is Nothing AndAlso Not oNextCompSeg.RadSeg Is Nothing Then
                ' Curved to Curved

                If CurrSegEndAngle = 0 Then
                    ' When the end angle is exactly 0, the current segment's radius start angle is
                    ' compared with the next segment's radius end angle instead. For example, 90.5
                    ' against 90.0 differs by 0.5, which is within tolerance, so both joins are
                    ' allowed.
                    If Abs(ConvertRadiansToDegrees(CType(oCurrCompSeg.RadiusStartAngle, Single)) - ConvertRadiansToDegrees(CType(oNextCompSeg.RadiusEndAngle, Single))) <= fltAngleTolerance Then
                        JoinGapExtrudedAllowed = True
                        JoinGapFillerWoodAllowed = True
                    End If
                Else
                    ' Otherwise the segments must meet almost straight. For example, 179.2 degrees
                    ' gives |180 - 179.2| = 0.8, which is within 1.
                    If Abs(180 - CurrSegEndAngle) <= fltAngleTolerance Then
                        JoinGapExtrudedAllowed = True
                        JoinGapFillerWoodAllowed = True
                    End If
                End If
            ElseIf Not oCurrCompSeg.RadSeg Is Nothing AndAlso Not oNextCompSeg.LineSeg Is Nothing Then
                ' Curved to Line
                If Abs(180 - CurrSegEndAngle) <= fltAngleTolerance Then
                    JoinGapExtrudedAllowed = True
                    ' Curved to line: the extruded join needs only the angle test. Wood also needs
                    ' the line to be short, so a 2.5 line qualifies and a 4 line does not.
                    If oNextCompSeg.LineSeg.Length <= JoinLengthTolerance Then JoinGapFillerWoodAllowed = True
                End If
            ElseIf Not oCurrCompSeg.LineSeg Is Nothing AndAlso Not oNextCompSeg.RadSeg Is Nothing Then
                ' Line to Curved
                If Abs(180 - CurrSegEndAngle) <= fltAngleTolerance Then
                    JoinGapExtrudedAllowed = True
                    ' Line to curved applies the same length limit, this time to the current
                    ' segment's line.
                    If oCurrCompSeg.LineSeg.Length <= JoinLengthTolerance Then JoinGapFillerWoodAllowed = True
                End If
            End If

            ' Now we have all the information that we need to figure out where the joins are.  Need indexes for looking up the comp seg(s) in question
            'Extruded
            If JoinGapExtrudedAllowed Then
                ' Entries are keyed by the current segment's index. Line-to-line pairs never reach
                ' here as allowed, so they stay "".
                oSegsJoinCWIndex_Extruded(SegIndex) = CStr(NextSegIndex)
            End If
            'Wood
            If JoinGapFillerWoodAllowed Then
                oSegsJoinCWIndex_Wood(SegIndex) = CStr(NextSegIndex)
            End If
        Next

    End Sub


    ''' <summary>
    ''' Converts a frame part's instructions into CompSettings by the same steps and mappings as
    ''' WoodGetSashGlazingBeadCompSettings. It returns Nothing when any of the eight instructions is
    ''' missing, so a change to one method's joint mapping is not reflected in the other.
    ''' </summary>
    Private Function WoodGetFrameCompSettings(ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart) As CompSettings
        Dim oSettings As New CompSettings

        Dim strAssemblyName As String = oAssembly.Name
        Dim strHeadRectMethod As String = "Miter"
        Dim strSillRectMethod As String = "Miter"

        Dim oPartOrientationInstruction As MultilevelBomInstruction = oPart.Instructions.Item("Part Orientation")
        Dim oPartThicknessInstruction As MultilevelBomInstruction = oPart.Instructions.Item("Part Thickness")
        Dim oOffSillInstruction As MultilevelBomInstruction = oPart.Instructions.Item("Offset Sill")
        Dim oOffsetLeftSideInstruction As MultilevelBomInstruction = oPart.Instructions.Item("Offset LeftSide")
        Dim oOffsetHeadInstruction As MultilevelBomInstruction = oPart.Instructions.Item("Offset Head")
        Dim oOffsetRightSideInstruction As MultilevelBomInstruction = oPart.Instructions.Item("Offset RightSide")
        Dim oTenonType1Instruction As MultilevelBomInstruction = oPart.Instructions.Item("Tenon Type 1")
        Dim oTenonType2Instruction As MultilevelBomInstruction = oPart.Instructions.Item("Tenon Type 2")

        If oPartOrientationInstruction Is Nothing Or _
        oPartThicknessInstruction Is Nothing Or _
        oOffSillInstruction Is Nothing Or _
        oOffsetLeftSideInstruction Is Nothing Or _
        oOffsetHeadInstruction Is Nothing Or _
        oOffsetRightSideInstruction Is Nothing Or _
        oTenonType1Instruction Is Nothing Or _
        oTenonType2Instruction Is Nothing Then
            Return Nothing
        End If

        ' Only the thickness for the side named by "Part Orientation" is set. Unrecognised
        ' orientations set none.
        Select Case oPartOrientationInstruction.Value
            Case "Head"
                If IsNumeric(oPartThicknessInstruction.Value) Then
                    oSettings.HeadT = oPartThicknessInstruction.Value
                End If
            Case "Sill"
                If IsNumeric(oPartThicknessInstruction.Value) Then
                    oSettings.SillT = oPartThicknessInstruction.Value
                End If
            Case "LeftSide"
                If IsNumeric(oPartThicknessInstruction.Value) Then
                    oSettings.LeftSideT = oPartThicknessInstruction.Value
                End If
            Case "RightSide"
                If IsNumeric(oPartThicknessInstruction.Value) Then
                    oSettings.RightSideT = oPartThicknessInstruction.Value
                End If
        End Select

        If IsNumeric(oOffSillInstruction.Value) Then
            oSettings.SillO = oOffSillInstruction.Value
        End If
        If IsNumeric(oOffsetLeftSideInstruction.Value) Then
            oSettings.LeftSideO = oOffsetLeftSideInstruction.Value
        End If
        If IsNumeric(oOffsetHeadInstruction.Value) Then
            oSettings.HeadO = oOffsetHeadInstruction.Value
        End If
        If IsNumeric(oOffsetRightSideInstruction.Value) Then
            oSettings.RightSideO = oOffsetRightSideInstruction.Value
        End If

        ' Tenon Type 1 chooses the head joint and Tenon Type 2 the sill joints, with the same
        ' fallbacks as the sash version: HalfLap for the head and Butt for the sill.
        strHeadRectMethod = oTenonType1Instruction.Value
        strSillRectMethod = oTenonType2Instruction.Value


        '================================================================================================
        '= Options for Rectangular Heads
        '================================================================================================
        Select Case strHeadRectMethod
            Case "LapHeadThrough"
                oSettings.RectHead = ConstructionType.HalfLap
            Case "LapSideThrough"
                oSettings.RectHead = ConstructionType.Through
            Case "Miter"
                oSettings.RectHead = ConstructionType.Miter
            Case Else
                oSettings.RectHead = ConstructionType.HalfLap
        End Select

        '================================================================================================
        '= Options for Rectangular Sills
        '================================================================================================
        Select Case strSillRectMethod
            Case "LapSillThrough"
                oSettings.RectSill = ConstructionType.Butt
                oSettings.RadEyeSill = ConstructionType.Butt
                oSettings.PolyPointSill = ConstructionType.Butt
            Case "LapSideThrough"
                oSettings.RectSill = ConstructionType.Through
                oSettings.RadEyeSill = ConstructionType.Through
                oSettings.PolyPointSill = ConstructionType.Through
            Case "Miter"
                oSettings.RectSill = ConstructionType.Miter
                oSettings.RadEyeSill = ConstructionType.Miter
                oSettings.PolyPointSill = ConstructionType.Miter
            Case Else
                oSettings.RectSill = ConstructionType.Butt
                oSettings.RadEyeSill = ConstructionType.Butt
                oSettings.PolyPointSill = ConstructionType.Butt
        End Select

        ' These shaped-unit joints are fixed to Miter regardless of the part's instructions.
        oSettings.RadExtEyeSide = ConstructionType.Miter     ' Oriel
        oSettings.RadQEyeTSide = ConstructionType.Miter      'Oriel
        oSettings.RadGothicHead = ConstructionType.Miter     'Oriel
        oSettings.PolyTrapSSide = ConstructionType.Miter     ' Trapezoid
        oSettings.PolyTrapTSide = ConstructionType.Miter     'Trapezoid
        oSettings.PolyClipHead = ConstructionType.Miter      'Clipped Corner (Star Shaped)
        oSettings.PolyPointHead = ConstructionType.Miter     'Pentagon

        Return oSettings
    End Function


End Class
