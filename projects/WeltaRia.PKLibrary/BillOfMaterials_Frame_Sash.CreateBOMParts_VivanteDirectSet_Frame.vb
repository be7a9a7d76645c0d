' Builds the frame bill of materials for one Vivante Direct Set window by adding three wood parts
' per frame segment to the multilevel BOM assembly: a jamb, a glazing bead and a jamb cover. It
' first reads the window's configuration answers (architectural detail, glass) and the species and
' finish instructions that AddSpeciesFinishAssemblyInstructions_Frames_All puts on the assembly.
' It then scans the mulls on each side to record the selected mull option there and the windows on
' the far side. The segments are rotated and walked in order, and each jamb's part number comes
' from its side's mull data and the stile type. All parts pass through the CreatePartGeoBOM
' helpers with one shared instruction list and bound variable, and the assembly's parts are sorted
' at the end.
Imports WeltaRia
Imports WeltaRia.Elevation9
Imports TormeVex
Imports System.Math

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

#Region " Frames "
    '''''''''''''''''''''
    ''''''FRAMES  ''''''''
    '''''''''''''''''''''
#Region " Vivante Direct Set "
    ''' <summary>
    ''' oSegs is ByVal, so replacing it with the rotated array later affects only this method's copy
    ''' of the reference. oWindow must have at least one sub-unit and a ParentWrapping for the
    ''' question lookups below.
    ''' </summary>
    Private Sub CreateBOMParts_VivanteDirectSet_Frame(ByVal oWindow As AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oSegs() As CompSegment)

        Dim VSACommon As VSACommon = oWindow.ParentCommon
        Dim oBound As CompSettings
        Dim oInstructionList As CommonLibrary.MultilevelBomInstructionList
        Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)


        Dim Style As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
        ' Indexes SubUnits(0) directly, so a window with no sub-units fails here. This answer is
        ' used only as the key of the bead-layer Select Case further down.
        Dim LiteThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.SubUnits(0), "Glass", "Glass Type", True)
        ' This value is only ever compared with "Triple Glazed", which forces the thickest bead
        ' layer and so the narrowest bead.
        Dim GlassType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True)
        Dim GlassThicknessText As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Fractional Glass Thickness", True)
        Dim GlassThickness As Single = CommonConstants.Frac2Num(GlassThicknessText)
        Dim GlassColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True)
        ' StileType and RailType start from the same package answer. StileType drives the jamb
        ' part numbers and RailType drives the glazing bead part number.
        Dim StileType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package", True)
        Dim RailType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package", True)
        ' Only a "Specify" or "Custom" package lets the stile and rail differ, because each then
        ' takes its own detail answer. Any other package value keeps the two equal.
        If StileType = "Specify" Or StileType = "Custom" Then
            StileType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Exterior Sticking Architectural Detail", True)
            RailType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Interior Stops Architectural Detail", True)
        End If

        Dim JambDepthText As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
        Dim JambDepth As Single = CommonConstants.Frac2Num(JambDepthText)

        oInstructionList = New CommonLibrary.MultilevelBomInstructionList

        Dim SequenceCode As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        ' Must run before the reads below, because they take their values from the instructions
        ' this call leaves on oAssembly.Instructions.
        AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)

        Dim FrameSpecies As String = GetInstructionValues(oAssembly.Instructions.Item("Frame Species"))
        Dim InteriorSpecies As String = GetInstructionValues(oAssembly.Instructions.Item("Interior Species"))
        Dim ExteriorSpecies As String = GetInstructionValues(oAssembly.Instructions.Item("Exterior Species"))
        Dim ExteriorColor As String = GetInstructionValues(oAssembly.Instructions.Item("Exterior Color"))
        Dim ExteriorFinish As String = GetInstructionValues(oAssembly.Instructions.Item("Finish Type"))


        Dim colorfinishInt As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).ColorFinish
        Dim colorfinishExt As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).ColorFinish

        ' The flags are set when a custom or leaf mull sits on any of the four sides, not only the
        ' bottom. Once a flag is True it stays True for the rest of the scan.
        Dim HasBottomCustomMull As Boolean = False
        Dim IsLeafCustomMull As Boolean = False
        Dim allMulls As New MullList
        allMulls.AddRange(oWindow.TopMulls)
        allMulls.AddRange(oWindow.BottomMulls)
        allMulls.AddRange(oWindow.LeftMulls)
        allMulls.AddRange(oWindow.RightMulls)
        For Each oMull As Mull In allMulls
            If oMull.MullType = MullTypes.CustomMull Then
                HasBottomCustomMull = True
            End If
            If oMull.MullType = MullTypes.LeafMull Then
                IsLeafCustomMull = True
            End If
        Next

        ' For each side, Spacing collects the ShortDescription of every window beyond that side's
        ' mulls, and Spacer holds the BackendName of a mull's selected option. An empty Spacing
        ' string later selects the plain jamb part.
        Dim BottomSpacing As String = ""
        Dim LeftSpacing As String = ""
        Dim TopSpacing As String = ""
        Dim RightSpacing As String = ""
        Dim IsStandardMullBottom As Boolean = False
        Dim IsStandardMullLeft As Boolean = False
        Dim IsStandardMullTop As Boolean = False
        Dim IsStandardMullRight As Boolean = False
        Dim BottomSpacer As String = ""
        Dim LeftSpacer As String = ""
        Dim TopSpacer As String = ""
        Dim RightSpacer As String = ""

        ' Once any bottom mull is a real mull, the flag stays True. From then on, every later
        ' bottom mull overwrites BottomSpacer and appends its windows' descriptions. Example: two
        ' mulls, each with one casement window below, leave BottomSpacer from the second mull and
        ' BottomSpacing as the two descriptions joined with no separator.
        For Each oMull As Mull In oWindow.BottomMulls
            If oMull.MullType <> MullTypes.NotAMull Then
                IsStandardMullBottom = True
            End If
            If IsStandardMullBottom = True Then
                BottomSpacer = oMull.SelectedMullOption.BackendName
                For Each bwindow As AWindow In oMull.BottomWindows
                    BottomSpacing += bwindow.ShortDescription
                Next
            End If
        Next
        ' Same accumulation as the bottom side, using LeftMulls and each mull's LeftWindows.
        For Each oMull As Mull In oWindow.LeftMulls
            If oMull.MullType <> MullTypes.NotAMull Then
                IsStandardMullLeft = True
            End If
            If IsStandardMullLeft = True Then
                LeftSpacer = oMull.SelectedMullOption.BackendName
                For Each lwindow As AWindow In oMull.LeftWindows
                    LeftSpacing += lwindow.ShortDescription
                Next
            End If
        Next
        ' Same accumulation as the bottom side, using TopMulls and each mull's TopWindows.
        For Each oMull As Mull In oWindow.TopMulls
            If oMull.MullType <> MullTypes.NotAMull Then
                IsStandardMullTop = True
            End If
            If IsStandardMullTop = True Then
                TopSpacer = oMull.SelectedMullOption.BackendName
                For Each twindow As AWindow In oMull.TopWindows
                    TopSpacing += twindow.ShortDescription
                Next
            End If
        Next
        ' Same accumulation as the bottom side, using RightMulls and each mull's RightWindows.
        For Each oMull As Mull In oWindow.RightMulls
            If oMull.MullType <> MullTypes.NotAMull Then
                IsStandardMullRight = True
            End If
            If IsStandardMullRight = True Then
                RightSpacer = oMull.SelectedMullOption.BackendName
                For Each rwindow As AWindow In oMull.RightWindows
                    RightSpacing += rwindow.ShortDescription
                Next
            End If
        Next

        ' The loop walks the array as returned by RotateCompSegments. The same rotated array is
        ' also passed to every CreatePart call, so each part is placed against the rotated order.
        oSegs = CSSharedFunctions.RotateCompSegments(oSegs)
        Dim PartName As String = ""
        Dim PartNum As String = ""
        Dim CutLength As String = ""
        Dim Description As String = ""
        oBound = Nothing
        Dim TotalMWs As Single = 0
        Dim MeasuredMW As Single = 0
        ' Neighbour indices wrap around the closed frame. With four segments, i = 0 gives previous
        ' 3 and next 1, and i = 3 gives previous 2 and next 0.
        For i As Integer = 0 To oSegs.Length - 1
            Dim oCurrentSeg As CompSegment = oSegs(i)
            Dim CurrentOrientation As String = oCurrentSeg.Orientation.ToString
            Dim i_prev As Integer = i - 1
            If i_prev < 0 Then
                i_prev = oSegs.Length - 1
            End If
            Dim oPrevSeg As CompSegment = oSegs(i_prev)
            Dim PreviousOrientation As String = oPrevSeg.Orientation.ToString
            Dim i_Next As Integer = i + 1
            If i_Next > oSegs.Length - 1 Then
                i_Next = 0
            End If
            Dim oNextSeg As CompSegment = oSegs(i_Next)
            Dim NextOrientation As String = oNextSeg.Orientation.ToString


            Dim JambCorrector As Single = 0
            Dim JambDepthCorrector As Single = 0
            Dim BottomBMCorrector As Single = 0
            Dim LeftMCorrector As Single = 0
            Dim RightMCorrector As Single = 0
            Dim TopTBMcorrector As Single = 0
            Dim TopMCorrector As Single = 0
            Dim RightMBeadCorrector As Single = 0
            Dim LeftMBeadCorrector As Single = 0
            Dim TopMBeadCorrector As Single = 0
            Dim BottomBeadCorrector As Single = 0

            ' The jamb description is built from the segment orientation alone. It must come out
            ' as one of the four jamb names compared below to receive a part number.
            PartName = "Jamb"
            Description = CSSharedFunctions.BOM_CreatePartDescription(PartName, "", "", CurrentOrientation, False)
            ' Part numbers are only assigned when the description exactly matches one of the four
            ' jamb names. PartNum is cleared first, so any other description leaves it empty. The
            ' same side logic is repeated for left, head and right.
            PartNum = ""
            ' For each side, no windows beyond the mull gives the plain jamb. A standard mull
            ' splits on whether the adjoining windows' descriptions contain "Casement" or
            ' "StileAndRailDoor". Reinforced mull, and steel stiffener or spread mull, each have
            ' their own pair. Example: "Jamb Head" with TopSpacer "Standard Mull", TopSpacing
            ' containing "Casement" and StileType "Cosmopolitan" gives 7025. A stile type other
            ' than the two tested leaves PartNum empty.
            If Description = "Jamb Sill" Then
                If BottomSpacing = "" Then
                    If StileType = "Traditional" Then
                        PartNum = "7005"
                    ElseIf StileType = "Cosmopolitan" Then
                        PartNum = "7006"
                    End If
                ElseIf BottomSpacer = "Standard Mull" Then
                    If BottomSpacing.Contains("Casement") Or BottomSpacing.Contains("StileAndRailDoor") Then
                        If StileType = "Traditional" Then
                            PartNum = "7026"
                        ElseIf StileType = "Cosmopolitan" Then
                            PartNum = "7025"
                        End If
                    Else
                        If StileType = "Traditional" Then
                            PartNum = "7002"
                        ElseIf StileType = "Cosmopolitan" Then
                            PartNum = "7007"
                        End If
                    End If
                ElseIf BottomSpacer = "Reinforced Mull" Then
                    If StileType = "Traditional" Then
                        PartNum = "7000"
                    ElseIf StileType = "Cosmopolitan" Then
                        PartNum = "7010"
                    End If
                ElseIf BottomSpacer = "Steel Stiffener" Or BottomSpacer = "Spread Mull" Then
                    If StileType = "Traditional" Then
                        PartNum = "7005"
                    ElseIf StileType = "Cosmopolitan" Then
                        PartNum = "7006"
                    End If
                End If
            ElseIf Description = "Jamb Left Side" Then
                If LeftSpacing = "" Then
                    If StileType = "Traditional" Then
                        PartNum = "7005"
                    ElseIf StileType = "Cosmopolitan" Then
                        PartNum = "7006"
                    End If
                ElseIf LeftSpacer = "Standard Mull" Then
                    If LeftSpacing.Contains("Casement") Or LeftSpacing.Contains("StileAndRailDoor") Then
                        If StileType = "Traditional" Then
                            PartNum = "7026"
                        ElseIf StileType = "Cosmopolitan" Then
                            PartNum = "7025"
                        End If
                    Else
                        If StileType = "Traditional" Then
                            PartNum = "7002"
                        ElseIf StileType = "Cosmopolitan" Then
                            PartNum = "7007"
                        End If
                    End If
                ElseIf LeftSpacer = "Reinforced Mull" Then
                    If StileType = "Traditional" Then
                        PartNum = "7000"
                    ElseIf StileType = "Cosmopolitan" Then
                        PartNum = "7010"
                    End If
                ElseIf LeftSpacer = "Steel Stiffener" Or LeftSpacer = "Spread Mull" Then
                    If StileType = "Traditional" Then
                        PartNum = "7005"
                    ElseIf StileType = "Cosmopolitan" Then
                        PartNum = "7006"
                    End If
                End If
            ElseIf Description = "Jamb Head" Then
                If TopSpacing = "" Then
                    If StileType = "Traditional" Then
                        PartNum = "7005"
                    ElseIf StileType = "Cosmopolitan" Then
                        PartNum = "7006"
                    End If
                ElseIf TopSpacer = "Standard Mull" Then
                    If TopSpacing.Contains("Casement") Or TopSpacing.Contains("StileAndRailDoor") Then
                        If StileType = "Traditional" Then
                            PartNum = "7026"
                        ElseIf StileType = "Cosmopolitan" Then
                            PartNum = "7025"
                        End If
                    Else
                        If StileType = "Traditional" Then
                            PartNum = "7002"
                        ElseIf StileType = "Cosmopolitan" Then
                            PartNum = "7007"
                        End If
                    End If
                ElseIf TopSpacer = "Reinforced Mull" Then
                    If StileType = "Traditional" Then
                        PartNum = "7000"
                    ElseIf StileType = "Cosmopolitan" Then
                        PartNum = "7010"
                    End If
                ElseIf TopSpacer = "Steel Stiffener" Or TopSpacer = "Spread Mull" Then
                    If StileType = "Traditional" Then
                        PartNum = "7005"
                    ElseIf StileType = "Cosmopolitan" Then
                        PartNum = "7006"
                    End If
                End If
            ElseIf Description = "Jamb Right Side" Then
                If RightSpacing = "" Then
                    If StileType = "Traditional" Then
                        PartNum = "7005"
                    ElseIf StileType = "Cosmopolitan" Then
                        PartNum = "7006"
                    End If
                ElseIf RightSpacer = "Standard Mull" Then
                    If RightSpacing.Contains("Casement") Or RightSpacing.Contains("StileAndRailDoor") Then
                        If StileType = "Traditional" Then
                            PartNum = "7026"
                        ElseIf StileType = "Cosmopolitan" Then
                            PartNum = "7025"
                        End If
                    Else
                        If StileType = "Traditional" Then
                            PartNum = "7002"
                        ElseIf StileType = "Cosmopolitan" Then
                            PartNum = "7007"
                        End If
                    End If
                ElseIf RightSpacer = "Reinforced Mull" Then
                    If StileType = "Traditional" Then
                        PartNum = "7000"
                    ElseIf StileType = "Cosmopolitan" Then
                        PartNum = "7010"
                    End If
                ElseIf RightSpacer = "Steel Stiffener" Or RightSpacer = "Spread Mull" Then
                    If StileType = "Traditional" Then
                        PartNum = "7005"
                    ElseIf StileType = "Cosmopolitan" Then
                        PartNum = "7006"
                    End If
                End If
            End If
            ' The jamb's Color instruction joins both finishes as interior/exterior. Interior "A"
            ' and exterior "B" give "A/B".
            Dim TempInteriorColorFinish, InteriorSpace, TBSpacingNew As String
            TempInteriorColorFinish = colorfinishInt
            InteriorSpace = colorfinishExt
            TBSpacingNew = colorfinishInt
            TBSpacingNew &= "/" & colorfinishExt
            InteriorSpace = colorfinishExt
            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", InteriorSpecies))
            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", ExteriorSpecies))
            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", TBSpacingNew))
            ' The jamb bounds use -1.5 in the sixth and eighth numeric arguments and "SD" strings.
            ' The bead and cover below instead pass -1.5 in the fifth through eighth arguments and
            ' empty strings. oBound, set to Nothing before the loop, is the variable filled here
            ' and then handed to CreatePart.
            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -1.5, 0, -1.5, "", "", "", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "", oBound)
            ' Every part is created from the same oInstructionList instance, which was built once
            ' before the loop.
            CSSharedFunctions.CreatePartGeoBOM_CreatePart(Description, PartNum, "Wood Part", PartName, 0, oBound, VSACommon.Windows(0), oAssembly, oSegs, oCurrentSeg, oInstructionList)
            PartName = "Glazing Bead"
            Description = CSSharedFunctions.BOM_CreatePartDescription(PartName, InteriorSpecies, "", CurrentOrientation, False)
            ' The bead number depends on RailType, so with a Specify or Custom package it can
            ' differ in style from the jamb on the same side.
            If RailType = "Traditional" Then
                PartNum = "7003"
            ElseIf RailType = "Cosmopolitan" Then
                PartNum = "7008"
            End If
            Dim eachBeadDepth As Single = 0
            Dim BeadLayerThickness As String = ""
            ' Only the four codes in the second Case give a different layer than Case Else. Every
            ' code in the first list maps to the same ".8x" value as any unlisted code.
            Select Case LiteThickness
                Case "Lami20", "Lami21", "Lami22", "Lami23", "Lami24", "Lami25", "Lami27", "Lami28", "Lami42", "Lami47", "Lami60", "Lami61", "Lami62", "Lami63", "Lami64", "Lami65", "Lami66", "Lami69"
                    BeadLayerThickness = ".8x"
                Case "Lami34", "Lami44", "Lami67", "Lami70"
                    BeadLayerThickness = "1.147"
                Case Else
                    BeadLayerThickness = ".8x"
            End Select
            ' Triple glazing overrides whatever the lite code selected.
            If GlassType = "Triple Glazed" Then
                BeadLayerThickness = "1.398"
            End If
            ' The layer key becomes the bead's Part Width. For example, "Lami34" double glazed
            ' gives "1.147" and a width of 1.0, while any code with "Triple Glazed" gives "1.398"
            ' and 0.71875. Every key the code can assign is handled here, so eachBeadDepth never
            ' stays at 0.
            Select Case BeadLayerThickness
                Case ".8x"
                    eachBeadDepth = 1.28125
                Case "1.147"
                    eachBeadDepth = 1.0
                Case "1.398"
                    eachBeadDepth = 0.71875
            End Select
            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", InteriorSpecies))
            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", "-"))
            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", colorfinishInt))
            ' Unlike the jamb, the bead carries a Part Width instruction and an exterior species
            ' of "-", with only the interior finish as its color.
            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Part Width", eachBeadDepth))
            Dim BoundCorrector As Single = -1.5
            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, BoundCorrector, BoundCorrector, BoundCorrector, BoundCorrector, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oBound)
            CSSharedFunctions.CreatePartGeoBOM_CreatePart(Description, PartNum, "Wood Part", PartName, 0, oBound, VSACommon.Windows(0), oAssembly, oSegs, oCurrentSeg, oInstructionList)
            ' The jamb cover has a fixed part number and a fixed 1.125 width, independent of
            ' glass, stile or mull data. It reuses the bead's -1.5 bound layout.
            PartName = "Jamb Cover"
            Description = CSSharedFunctions.BOM_CreatePartDescription(PartName, InteriorSpecies, "", CurrentOrientation, False)
            PartNum = "7024"
            eachBeadDepth = 1.125
            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", InteriorSpecies))
            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", "-"))
            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Color", colorfinishInt))
            oInstructionList.Add(New CommonLibrary.MultilevelBomInstruction("Part Width", eachBeadDepth))
            BoundCorrector = -1.5
            CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, BoundCorrector, BoundCorrector, BoundCorrector, BoundCorrector, "", "", "", "", "", "", "", "", "", "", "", "", "", "", oBound)
            CSSharedFunctions.CreatePartGeoBOM_CreatePart(Description, PartNum, "Wood Part", PartName, 0, oBound, VSACommon.Windows(0), oAssembly, oSegs, oCurrentSeg, oInstructionList)

        Next
        ' Sorting runs once, after every segment has added its three parts, so the final part
        ' order does not depend on segment order.
        oAssembly.Parts.Sort()
    End Sub
#End Region
#End Region

End Class
