' Builds the bill-of-materials parts for one casement sash assembly. It reads the unit's hinging,
' architectural detail, glass type and glass thickness answers, then walks the rotated component
' segments of the sash's first glass subunit. For each segment, the orientation picks a rail or
' stile part number and its offsets. The same pass adds a sash weatherstrip, a spacer block for
' stationary sashes, a top rail weatherstrip on the head, a glazing bead and, on the stile named
' as the astragal side, an astragal with its weatherstrip. The hinging value and the assembly name
' ("Sash - Left" or "Sash - Right") decide the frame style and which stile carries the astragal or
' the lock; these are written back as assembly instructions after the loop, and the parts are
' sorted last. One instruction list and one settings object are shared by every part created here.
Imports System.Math
Imports TormeVex.CommonConstants

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Needs oWindow to have at least one sub-unit, which is read for Glass Type, and at least one
    ''' Glass subunit, which supplies all segment geometry.
    ''' </summary>
    Private Sub CreateBOMParts_VivanteCasement_Sash(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oSegs As CompSegment())

        Dim oUnit As VSACommon = oWindow.ParentCommon
        Dim oGlassSegs() As CompSegment
        Dim oCompSettings As New CompSettings
        Dim oGlassSegment As AWindow = Nothing
        Dim oFirstGlassSegment As AWindow = Nothing
        Dim oMullSegments As MultilevelBomInstructionList = New MultilevelBomInstructionList


        Dim sArch As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
        Dim sGlassThickness As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True)
        ' Glass Type is read from the first sub-unit, while Glass Thickness comes from oWindow
        ' itself.
        Dim sGlassType As String = GetQuestionCurrentBackEndValue(oWindow.SubUnits.Item(0), "Glass", "Glass Type", True)

        Dim sProdSeqCode As String = CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)

        Dim sAwCa As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)

        Dim bCa As Boolean = CC_IsCasementAwningPicture(oWindow)

        Dim bAw As Boolean = CC_IsCasementAwningTransom(oWindow)

        ' An empty hinging answer on a unit that either casement-awning check accepts is treated
        ' as stationary "S". That value later adds spacer blocks and picks the R/S stile part
        ' numbers.
        If sAwCa = "" AndAlso (bCa Or bAw) Then sAwCa = "S"

        Dim sLeadText As String = ""
        Dim sLagText As String = ""

        ' The frame style starts as the full hinging value and is narrowed to "L", "R" or "S" only
        ' in the cases below. For an LR value on an assembly named neither "Sash - Left" nor "Sash
        ' - Right", it keeps the LR value, and the LR side branches in the loop then match
        ' nothing.
        Dim sFrameStyle As String = sAwCa

        ' In an LR pair, the last letter decides the roles. On the left sash, a trailing R sets
        ' the astragal (lead) text to its right stile and a trailing L sets the lock (lag) text
        ' instead; the right sash mirrors this. For exactly "LR", both tests see the trailing R,
        ' so the left sash gets lead "Right Stile" and the right sash gets lag "Left Stile". SS
        ' sets no lead or lag text.
        If oAssembly.Name = "Sash - Left" And sAwCa.StartsWith("LR") Then
            sFrameStyle = "L"
            If sAwCa.EndsWith("L") Then
                sLagText = "Right Stile"
            ElseIf sAwCa.EndsWith("R") Then
                sLeadText = "Right Stile"
            End If
        ElseIf oAssembly.Name = "Sash - Right" And sAwCa.StartsWith("LR") Then
            sFrameStyle = "R"
            If sAwCa.EndsWith("R") Then
                sLagText = "Left Stile"
            ElseIf sAwCa.EndsWith("L") Then
                sLeadText = "Left Stile"
            End If
        ElseIf sAwCa = "SS" Then
            sFrameStyle = "S"
        End If

        ' Only the first Glass subunit is taken. With none, oFirstGlassSegment stays Nothing and
        ' the segment calculation below throws a NullReferenceException.
        For Each oGlassSegment In oWindow.FindSubUnits("Glass")
            oFirstGlassSegment = oGlassSegment
            Exit For
        Next
        ' Lengths come from that subunit's first glass pane segments, using its window type and
        ' facing.
        oGlassSegs = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(SharedLibrary.CalcComLengthHelpers.GetCompSegments(oFirstGlassSegment.glass(0).GlassSegments, oFirstGlassSegment.WindowType, oFirstGlassSegment.Facing))

        ' Runs before the lookups below, which read Interior/Exterior Species, Exterior Color and
        ' Finish Type from oAssembly's instructions.
        AddSpeciesFinishAssemblyInstructions_WindowSash(oFirstGlassSegment, oAssembly)

        Dim sIntSpecies As String = GetInstructionValues(oAssembly.Instructions("Interior Species"))
        Dim sExtSpecies As String = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
        Dim sExtColor As String = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
        Dim sFinish As String = GetInstructionValues(oAssembly.Instructions("Finish Type"))


        ' All three profiles start from the same package answer. Only "Specify" or "Custom"
        ' replaces them with three separate detail answers, so sticking, bead and astragal can
        ' then differ.
        Dim sStickingType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package", True)

        Dim sGlazingBeadProfile As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package", True)

        Dim sArchitecturalProfile As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package", True)

        If sStickingType = "Specify" Or sStickingType = "Custom" Then
            sStickingType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Exterior Sticking Architectural Detail", True)
            sGlazingBeadProfile = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Glazing Bead Architectural Detail", True)
            sArchitecturalProfile = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Astragal Architectural Detail", True)
        End If

        Dim sLockString As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True)

        ' This interior finish is used alone for bead and astragal colors and as the first half of
        ' the "interior/exterior" Color value on rails and stiles.
        Dim sStickingFC As String = GetSpeciesFinishColorDescription(oWindow, "Sash", "Interior", True).ColorFinish

        Dim sZPart As String = ""
        Dim sLPart As String = ""
        Dim sPosition As String = ""
        Dim sDesc As String = ""
        Dim sAstraRotVal As Single = 0

        Dim StrPartWidth As Single

        ' Must run before the loop, because both the iteration and every CreatePart call use the
        ' rotated array.
        oGlassSegs = RotateCompSegments(oGlassSegs)


        ' The first four values below fill the first four offset arguments of
        ' CreatePartGeoBOM_GetCompSettings, and the D variants fill the next four.
        Dim RailX As Single
        Dim RailZ As Single
        Dim RailDX As Single
        Dim RailDZ As Single

        Dim StileX As Single
        Dim StileY As Single
        Dim StileZ As Single
        Dim StileDY As Single
        Dim StileDZ As Single

        Dim StileW As Single
        Dim RailW As Single

        For Each oGlassSeg As CompSegment In oGlassSegs

            ' Cleared so an unmatched hinging or sticking type gives an empty part number rather
            ' than the previous part's.
            sZPart = ""
            ' The orientation name drives both Select Case blocks. A segment named other than
            ' Head, LeftSide, RightSide or Sill keeps an empty part number and zero offsets.
            sPosition = oGlassSeg.Orientation.ToString()


            ' Reset every pass because the glazing bead and astragal overwrite the D offsets later
            ' in the same pass. Both widths are 3.953125, so the Part Width is the same for rails
            ' and stiles.
            StileX = 0
            RailX = 0
            StileY = 0
            RailZ = 0
            StileZ = 0
            RailDX = 0
            StileDY = 0
            RailDZ = 0
            StileDZ = 0
            StileW = 3.953125
            RailW = 3.953125
            StrPartWidth = StileW
            Select Case sPosition

                ' Head and Sill numbers depend only on the sticking type; any other sticking value
                ' leaves the part number empty.
                Case "Head"

                    If sStickingType = "Traditional" Then
                        sZPart = "7108"
                    ElseIf sStickingType = "Cosmopolitan" Then
                        sZPart = "7121"
                    End If


                ' The side stiles mirror each other. LeftSide uses 7110/7123 for "L" and 7109/7122
                ' for "R" or "S", and RightSide does the reverse, so a stationary "S" sash gets
                ' 7109/7122 on the left and 7110/7123 on the right.
                Case "LeftSide"


                    If sAwCa = "L" Then

                        If sStickingType = "Traditional" Then
                            sZPart = "7110"
                        ElseIf sStickingType = "Cosmopolitan" Then
                            sZPart = "7123"
                        End If


                    ElseIf sAwCa = "R" Or sAwCa = "S" Then


                        If sStickingType = "Traditional" Then
                            sZPart = "7109"
                        ElseIf sStickingType = "Cosmopolitan" Then
                            sZPart = "7122"
                        End If

                    ElseIf sAwCa.StartsWith("LR") Then
                        ' In an LR pair, the stile on the sash's own frame-style side gets
                        ' 7110/7123. The opposite stile takes 7111/7124 or 7112/7125, chosen by
                        ' the hinging value's last letter.
                        If sFrameStyle = "L" Then

                            If sStickingType = "Traditional" Then
                                sZPart = "7110"
                            ElseIf sStickingType = "Cosmopolitan" Then
                                sZPart = "7123"
                            End If

                        ElseIf sFrameStyle = "R" Then

                            If sAwCa.EndsWith("R") Then


                                If sStickingType = "Traditional" Then
                                    sZPart = "7111"
                                ElseIf sStickingType = "Cosmopolitan" Then
                                    sZPart = "7124"
                                End If


                            ElseIf sAwCa.EndsWith("L") Then

                                If sStickingType = "Traditional" Then
                                    sZPart = "7112"
                                ElseIf sStickingType = "Cosmopolitan" Then
                                    sZPart = "7125"
                                End If

                            End If

                        End If

                    ElseIf sAwCa = "SS" Then

                        ' For SS, the left stile is 7110/7123 on the left sash and 7133/7134 on
                        ' the right sash.
                        If oAssembly.Name = "Sash - Left" Then

                            If sStickingType = "Traditional" Then
                                sZPart = "7110"
                            ElseIf sStickingType = "Cosmopolitan" Then
                                sZPart = "7123"
                            End If

                        ElseIf oAssembly.Name = "Sash - Right" Then

                            If sStickingType = "Traditional" Then
                                sZPart = "7133"
                            ElseIf sStickingType = "Cosmopolitan" Then
                                sZPart = "7134"
                            End If

                        End If

                    End If

                Case "RightSide"

                    If sAwCa = "R" Or sAwCa = "S" Then

                        If sStickingType = "Traditional" Then
                            sZPart = "7110"
                        ElseIf sStickingType = "Cosmopolitan" Then
                            sZPart = "7123"
                        End If


                    ElseIf sAwCa = "L" Then
                        If sStickingType = "Traditional" Then
                            sZPart = "7109"
                        ElseIf sStickingType = "Cosmopolitan" Then
                            sZPart = "7122"
                        End If
                    ElseIf sAwCa.StartsWith("LR") Then

                        ' Mirror of the LeftSide LR logic: frame style R owns this stile, and
                        ' frame style L picks by the last letter.
                        If sFrameStyle = "R" Then

                            If sStickingType = "Traditional" Then
                                sZPart = "7110"
                            ElseIf sStickingType = "Cosmopolitan" Then
                                sZPart = "7123"
                            End If

                        ElseIf sFrameStyle = "L" Then
                            If sAwCa.EndsWith("L") Then


                                If sStickingType = "Traditional" Then
                                    sZPart = "7111"
                                ElseIf sStickingType = "Cosmopolitan" Then
                                    sZPart = "7124"
                                End If


                            ElseIf sAwCa.EndsWith("R") Then

                                If sStickingType = "Traditional" Then
                                    sZPart = "7112"
                                ElseIf sStickingType = "Cosmopolitan" Then
                                    sZPart = "7125"
                                End If

                            End If

                        End If

                    ElseIf sAwCa = "SS" Then

                        If oAssembly.Name = "Sash - Left" Then

                        ElseIf oAssembly.Name = "Sash - Right" Then

                            If sStickingType = "Traditional" Then
                                sZPart = "7110"
                            ElseIf sStickingType = "Cosmopolitan" Then
                                sZPart = "7123"
                            End If

                        End If


                    End If

                Case "Sill"

                    If sStickingType = "Traditional" Then
                        sZPart = "7109"
                    ElseIf sStickingType = "Cosmopolitan" Then
                        sZPart = "7122"
                    End If


            End Select


            ' Rails and stiles swap which offsets are cut back. For Head/Sill with both widths
            ' 3.953125: RailX and RailZ are 3.953125, StileY and StileZ are 3.203125, RailDX and
            ' RailDZ are 3.203125, and StileDY and StileDZ are 3.453125. Sides get the mirrored
            ' values.
            Select Case sPosition

                Case "Head", "Sill"

                    sDesc = "Rail"
                    StrPartWidth = StileW
                    RailX = StileW
                    StileY = RailW - 0.75
                    RailZ = StileW
                    StileZ = RailW - 0.75
                    RailDX = StileW - 0.75
                    StileDY = RailW - 0.5
                    RailDZ = StileW - 0.75
                    StileDZ = RailW - 0.5
                Case "LeftSide", "RightSide"

                    sDesc = "Stile"
                    StrPartWidth = RailW
                    RailX = StileW - 0.75
                    StileY = RailW
                    RailZ = StileW - 0.75
                    StileZ = RailW
                    RailDX = StileW - 0.5
                    StileDY = RailW - 0.75
                    RailDZ = StileW - 0.5
                    StileDZ = RailW - 0.75

            End Select


            sLPart = BOM_CreatePartDescription(sDesc, sIntSpecies, "", sPosition, True)

            ' oMullSegments is created once before the loop and only added to, so each part
            ' receives every instruction added so far, including those from earlier segments and
            ' parts.
            oMullSegments.Add(New MultilevelBomInstruction("Part Width", StrPartWidth))
            oMullSegments.Add(New MultilevelBomInstruction("Interior Species", sIntSpecies))
            oMullSegments.Add(New MultilevelBomInstruction("Exterior Species", sExtSpecies))
            oMullSegments.Add(New MultilevelBomInstruction("Color", sStickingFC & "/" & sExtColor))

            ' Each part is made by this pair of calls: the settings call fills the shared
            ' oCompSettings, and the create call passes it along with the part number and
            ' description.
            CreatePartGeoBOM_GetCompSettings(RailX, StileY, RailZ, StileZ, RailDX, StileDY, RailDZ, StileDZ, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSettings)

            CreatePartGeoBOM_CreatePart(sLPart, sZPart, "Wood Part", sDesc, 0, oCompSettings, oWindow, oAssembly, oGlassSegs, oGlassSeg, oMullSegments)

            ' Only stationary values ("S" or "SS") add a spacer block on each segment. Its offsets
            ' are 2.75 on the rail ends (3.953125 - 1.203125) and 2.890625 on the stile ends
            ' (3.953125 - 1.0625).
            If sAwCa = "S" Or sAwCa = "SS" Then

                sZPart = "PE029"
                sDesc = "Stationary Spacer Block"

                sLPart = BOM_CreatePartDescription(sDesc, "", "", sPosition, False)

                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, StileW - (1 + 13 / 64), RailW - (1 + 1 / 16), StileW - (1 + 13 / 64), RailW - (1 + 1 / 16), "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)

                ' Weatherstrip-category parts are created against oUnit.Windows(0), while wood
                ' parts use oWindow.
                CreatePartGeoBOM_CreatePart(sLPart, sZPart, "Weatherstrip", sDesc, 0, oCompSettings, oUnit.Windows(0), oAssembly, oGlassSegs, oGlassSeg, oMullSegments)


            End If


            sDesc = "Sash Weatherstrip"

            sZPart = "B5068"
            ' The default cut-back of 1.25 on both ends gives offsets of 2.703125. In an LR pair,
            ' the left sash changes the rail-adjustment end and the right sash the
            ' stile-adjustment end: 0.609375 (3.34375) when that sash leads on its inner stile,
            ' otherwise 1.078125 (2.875).
            Dim LStileAdjustment As Single = 1.25
            Dim LRailAdjustment As Single = 1.25

            If sAwCa.StartsWith("LR") Then

                If oAssembly.Name = "Sash - Left" Then
                    If sLeadText = "Right Stile" Then
                        LRailAdjustment = 0.609375
                    Else
                        LRailAdjustment = 1.078125
                    End If
                ElseIf oAssembly.Name = "Sash - Right" Then
                    If sLeadText = "Left Stile" Then
                        LStileAdjustment = 0.609375
                    Else
                        LStileAdjustment = 1.078125
                    End If
                End If
            End If

            sLPart = BOM_CreatePartDescription(sDesc, "", "", sPosition, False)

            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, StileW - 1.25, RailW - LStileAdjustment, StileW - 1.25, RailW - LRailAdjustment, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)

            CreatePartGeoBOM_CreatePart(sLPart, sZPart, "Weatherstrip", sDesc, 0, oCompSettings, oUnit.Windows(0), oAssembly, oGlassSegs, oGlassSeg, oMullSegments)


            ' The head alone gets a top rail weatherstrip with only stile-end offsets. The default
            ' cut-back of 1/2 gives 3.453125; the adjusted end in an LR pair uses 1 + 7/64
            ' (2.84375) on the lead side, otherwise 23/32 (3.234375).
            If sPosition = "Head" Then

                sDesc = "Top Rail Weatherstrip"
                sZPart = "ACF4527"
                LStileAdjustment = 1 / 2
                LRailAdjustment = 1 / 2

                If sAwCa.StartsWith("LR") Then

                    If oAssembly.Name = "Sash - Left" Then
                        If sLeadText = "Right Stile" Then
                            LRailAdjustment = (1 + 7 / 64)
                        Else
                            LRailAdjustment = (23 / 32)
                        End If
                    ElseIf oAssembly.Name = "Sash - Right" Then
                        If sLeadText = "Left Stile" Then
                            LStileAdjustment = (1 + 7 / 64)
                        Else
                            LStileAdjustment = (23 / 32)
                        End If
                    End If
                End If

                sLPart = BOM_CreatePartDescription(sDesc, "", "", sPosition, False)

                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, RailW - LStileAdjustment, 0, RailW - LRailAdjustment, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", oCompSettings)

                CreatePartGeoBOM_CreatePart(sLPart, sZPart, "Weatherstrip", sDesc, 0, oCompSettings, oUnit.Windows(0), oAssembly, oGlassSegs, oGlassSeg, oMullSegments)



            End If

            ' Cleared so an unmatched bead profile gives an empty part number rather than the
            ' previous part's.
            sZPart = ""
            If sGlazingBeadProfile = "Traditional" Then
                sZPart = "7003"
            ElseIf sGlazingBeadProfile = "Cosmopolitan" Then
                sZPart = "7008"
            End If

            Dim sMullions As String = ""

            ' Glass type picks a bead size class. Unlisted types fall to ".8x" like the first
            ' list, and a "Triple Glazed" thickness overrides the type.
            Select Case sGlassType

                Case "Lami20", "Lami21", "Lami22", "Lami23", "Lami24", "Lami25", "Lami27", "Lami28", "Lami42", "Lami47", "Lami60", "Lami61", "Lami62", "Lami63", "Lami64", "Lami65", "Lami66", "Lami69"
                    sMullions = ".8x"
                Case "Lami34", "Lami44", "Lami67", "Lami70"
                    sMullions = "1.147"
                Case Else
                    sMullions = ".8x"
            End Select

            If sGlassThickness = "Triple Glazed" Then
                sMullions = "1.398"
            End If

            ' Bead widths: ".8x" is 1.28125, "1.147" is 1 and "1.398" is 0.71875.
            Select Case sMullions

                Case ".8x"
                    StrPartWidth = 1 + 9 / 32
                Case "1.147"
                    StrPartWidth = 1
                Case "1.398"
                    StrPartWidth = 23 / 32
            End Select
            sDesc = "Glazing Bead"
            sLPart = BOM_CreatePartDescription(sDesc, sIntSpecies, "", sPosition, True)

            ' The bead carries no exterior species ("-") and only the interior color.
            oMullSegments.Add(New MultilevelBomInstruction("Interior Species", sIntSpecies))
            oMullSegments.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            oMullSegments.Add(New MultilevelBomInstruction("Color", sStickingFC))
            oMullSegments.Add(New MultilevelBomInstruction("Part Width", StrPartWidth))

            ' A 1/4 inset on all four ends overwrites the rail/stile offsets; the next pass resets
            ' them.
            RailDX = 1 / 4
            StileDY = 1 / 4
            RailDZ = 1 / 4
            StileDZ = 1 / 4

            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, RailDX, StileDY, RailDZ, StileDZ, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oCompSettings)

            CreatePartGeoBOM_CreatePart(sLPart, sZPart, "Wood Part", sDesc, 0, oCompSettings, oWindow, oAssembly, oGlassSegs, oGlassSeg, oMullSegments)


            ' The astragal and its weatherstrip are added only on the segment whose side matches
            ' the lead text. For example, the RightSide segment of a left sash whose lead text is
            ' "Right Stile" gets them; with empty lead text, none are added.
            If (sAwCa.StartsWith("LR") Or sAwCa = "SS") AndAlso ((sLeadText = "Right Stile" And sPosition = "RightSide") Or (sLeadText = "Left Stile" And sPosition = "LeftSide")) Then

                sZPart = ""
                If sArchitecturalProfile = "Traditional" Then
                    sZPart = "7107"
                ElseIf sArchitecturalProfile = "Cosmopolitan" Then
                    sZPart = "7127"
                End If

                sDesc = "Astragal"
                sLPart = BOM_CreatePartDescription(sDesc, sIntSpecies, "", sPosition, True)

                oMullSegments.Add(New MultilevelBomInstruction("Interior Species", sIntSpecies))
                oMullSegments.Add(New MultilevelBomInstruction("Exterior Species", "-"))
                oMullSegments.Add(New MultilevelBomInstruction("Color", sStickingFC))

                ' Astragal end offset is 3.953125 - 2.15625 = 1.796875, with no stile-end offset.
                RailDX = StileW - 2 - 5 / 32
                StileDY = 0
                RailDZ = StileW - 2 - 5 / 32
                StileDZ = 0

                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, RailDX, StileDY, RailDZ, StileDZ, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSettings)

                CreatePartGeoBOM_CreatePart(sLPart, sZPart, "Wood Part", sDesc, 0, oCompSettings, oWindow, oAssembly, oGlassSegs, oGlassSeg, oMullSegments)


                sDesc = "Astragal Weatherstrip"
                sZPart = "B5068"

                ' The astragal weatherstrip reuses the astragal's offsets and codes, but its
                ' description gets no position.
                sLPart = BOM_CreatePartDescription(sDesc, "", "", "", False)
                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, RailDX, StileDY, RailDZ, StileDZ, "", "", "", "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSettings)

                CreatePartGeoBOM_CreatePart(sLPart, sZPart, "Weatherstrip", sDesc, 0, oCompSettings, oUnit.Windows(0), oAssembly, oGlassSegs, oGlassSeg, oMullSegments)

            End If
        Next

        ' Recorded once after the loop. Both values are empty unless the hinging starts with LR
        ' and the assembly is one of the two named sashes.
        AddNewAssembyInstruction(oAssembly, "Astragal Location", sLeadText)
        AddNewAssembyInstruction(oAssembly, "Lock Stile Location", sLagText)

        ' Sorted once, after every part from all segments has been added.
        oAssembly.Parts.Sort()


    End Sub

End Class
