' Builds the frame part of a multilevel bill of materials for a Vivante casement window: a jamb
' and an interior stop for every frame segment, plus an interior frame weatherstrip and an
' exterior jamb extension where the conditions below allow. The routine first reads the window's
' question answers, its species and finish values, and the structural mulls on each of its four
' sides. It then rotates the segments and walks them in order. For each segment it picks part
' numbers from the segment's position, the hinge side and that side's mull state, appends
' instructions to one shared list, and passes geometry settings to the part-creation helpers. When
' every segment is done, it sorts the assembly's part list.
Imports System.Math
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

#Region "Vivante"
    ''' <summary>
    ''' oSegs is passed ByVal, so assigning the rotated array to it below replaces only the local
    ''' reference, never the caller's variable.
    ''' </summary>
    Private Sub CreateBOMParts_VivanteCasement_Frame(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oSegs() As CompSegment)

        'Acquire key variables
        Dim thisVSACom As VSACommon = oWindow.ParentCommon

        Dim smgMullExists As SubMullGroup = GetSMGFromWindow(oWindow)

        ' These flags steer hinging below. A French casement takes the hinged branch on both side
        ' jambs. Picture or transom combinations get a default hinge and never get the interior
        ' frame weatherstrip.
        Dim bFrenchCasement As Boolean = CC_IsFrenchCasement(oWindow)
        Dim bCasementAwningPicture As Boolean = CC_IsCasementAwningPicture(oWindow)
        Dim bCasementAwningTransom As Boolean = CC_IsCasementAwningTransom(oWindow)

        'Acquire user input
        Dim TiltType As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        Dim Hinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        Dim Glass_Thickness As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True, "")
        Dim FracGlass_Thickness As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Fractional Glass Thickness", True, "")
        Dim GlassThickness As Single = Frac2Num(FracGlass_Thickness)
        Dim GlassType As String = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")
        Dim ArchType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package", True, "")
        ' StopType starts as the same Architectural Detail Package answer as ArchType. Only a
        ' Specify or Custom package replaces it with the separate interior stops answer, so a
        ' package value of Traditional or Cosmopolitan selects the stop directly.
        Dim StopType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Architectural Detail Package", True, "")
        If ArchType = "Specify" Or ArchType = "Custom" Then 'V3.20 'V3.50 added"Custom"
            ArchType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Exterior Sticking Architectural Detail", True, "")
            StopType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Interior Stops Architectural Detail", True, "")
        End If
        Dim FracFrameDepth As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
        Dim FrameDepth As Single = Frac2Num(FracFrameDepth)
        ' The defaulted S is handled like a right-hand hinge on the side jambs. It also selects
        ' the S stop numbers and suppresses the stop weatherstrip.
        If Hinging = "" AndAlso (bCasementAwningPicture Or bCasementAwningTransom) Then
            Hinging = "S"
        End If

        'Prepare BomInstructionList Array
        Dim oBomList As New CommonLibrary.MultilevelBomInstructionList

        'Acquire key values from the Part Sequence Rules
        Dim ProductSeqCode As String = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        'Acquire key values from the window object by using the AddSpeciesFinishAssemblyInstructions procedure.
        Call AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)
        ' These reads pull species, colour and finish values from oAssembly.Instructions, and they
        ' run only after AddSpeciesFinishAssemblyInstructions_Frames_All has been called on that
        ' assembly.
        Dim FrameSpecies As String = GetInstructionValues(oAssembly.Instructions("Frame Species"))
        Dim InteriorSpecies As String = GetInstructionValues(oAssembly.Instructions("Interior Species"))
        Dim ExteriorSpecies As String = GetInstructionValues(oAssembly.Instructions("Exterior Species"))
        Dim ExteriorColor As String = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
        Dim FinishType As String = GetInstructionValues(oAssembly.Instructions("Finish Type"))

        ' Only the ColorFinish values feed the Color instructions below: the interior finish alone
        ' for stops, the exterior finish alone for extensions, and both joined for jambs.
        Dim colorInfoEx As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        Dim colorInfoIn As MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)

        Dim exteriorColorCode As String = colorInfoEx.ColorCode
        Dim exteriorColorAbbreviation As String = colorInfoEx.ColorAbbreviation
        Dim exteriorColorBOM As String = colorInfoEx.Color_QA
        Dim interiorFinish As String = colorInfoIn.ColorFinish
        Dim exteriorFinish As String = colorInfoEx.ColorFinish

        'Determine whether this window is in a mull group, and if so, what type
        Dim bFieldMulledJamb As Boolean = False
        Dim bFactoryMulledJamb As Boolean = False
        ' The field and factory flags come from every mull on every side. If both kinds occur, the
        ' stop's Flag for Mull instruction reports Field, because that branch is tested first.
        Dim aMullList As New MullList
        Dim SubMullGroupType As String = ""
        aMullList.AddRange(oWindow.TopMulls)
        aMullList.AddRange(oWindow.BottomMulls)
        aMullList.AddRange(oWindow.LeftMulls)
        aMullList.AddRange(oWindow.RightMulls)
        For Each tmpMull As Mull In aMullList
            If tmpMull.MullType = MullTypes.eField Then
                bFieldMulledJamb = True
            End If
            If tmpMull.MullType = MullTypes.eFactory Then
                bFactoryMulledJamb = True
            End If
        Next
        ' Per-side mull state. The side flag becomes True at the first mull that is not
        ' eNonStructural and is never reset. From then on, each mull on that side overwrites the
        ' option name and appends the ShortDescription of each window it lists for that side.
        ' Later code only tests these strings with Contains, so descriptions "Casement" and
        ' "DirectSet" give "CasementDirectSet", which matches DirectSet.
        Dim bottomSubMullGroupType As String = ""
        Dim leftSubMullGroupType As String = ""
        Dim topSubMullGroupType As String = ""
        Dim rightSubMullGroupType As String = ""
        Dim isBottomMulled As Boolean = False
        Dim isLeftMulled As Boolean = False
        Dim isTopMulled As Boolean = False
        Dim isRightMulled As Boolean = False
        Dim bottomMulltype As String = ""
        Dim leftMullOption As String = ""
        Dim topMulltype As String = ""
        Dim rightMulltype As String = ""

        ' A non-structural mull seen before any structural one is ignored. One seen after still
        ' overwrites bottomMulltype and adds its windows.
        For Each smgMull As Mull In oWindow.BottomMulls
            If smgMull.MullType <> WeltaRia.MullTypes.eNonStructural Then isBottomMulled = True
            If isBottomMulled Then
                bottomMulltype = smgMull.SelectedMullOption.BackendName
                For Each myWindow As AWindow In smgMull.BottomWindows
                    bottomSubMullGroupType = bottomSubMullGroupType & myWindow.ShortDescription
                Next
            End If
        Next
        For Each smgMull As Mull In oWindow.LeftMulls
            If smgMull.MullType <> WeltaRia.MullTypes.eNonStructural Then isLeftMulled = True
            If isLeftMulled Then
                leftMullOption = smgMull.SelectedMullOption.BackendName
                For Each myWindow As AWindow In smgMull.LeftWindows
                    leftSubMullGroupType = leftSubMullGroupType & myWindow.ShortDescription
                Next
            End If
        Next
        For Each smgMull As Mull In oWindow.TopMulls
            If smgMull.MullType <> WeltaRia.MullTypes.eNonStructural Then isTopMulled = True
            If isTopMulled Then
                topMulltype = smgMull.SelectedMullOption.BackendName
                For Each myWindow As AWindow In smgMull.TopWindows
                    topSubMullGroupType = topSubMullGroupType & myWindow.ShortDescription
                Next
            End If
        Next
        For Each smgMull As Mull In oWindow.RightMulls
            If smgMull.MullType <> WeltaRia.MullTypes.eNonStructural Then isRightMulled = True
            If isRightMulled Then
                rightMulltype = smgMull.SelectedMullOption.BackendName
                For Each myWindow As AWindow In smgMull.RightWindows
                    rightSubMullGroupType = rightSubMullGroupType & myWindow.ShortDescription
                Next
            End If
        Next

        'Rotate the comp segments
        'We will create the wood parts first and then the weatherstrip second
        oSegs = RotateCompSegments(oSegs)

        'Get the Mull Type and define the variable.
        Dim AssemblySeqCode As String = ""
        Dim ProductType As String = ""
        Dim PartType As String = ""
        Dim PartDescription As String = ""
        Dim NewCompSettings As CompSettings

        Dim PartHeight As Single = 0
        Dim PartWidth As Single = 0

        ' Each pass creates the parts for one segment. The Orientation text, compared below as
        ' Sill, LeftSide, Head or RightSide, chooses the part numbers and the extension type.
        For j As Integer = 0 To oSegs.Length - 1
            Dim oSeg As CompSegment = oSegs(j)
            Dim SegPosition As String = oSeg.Orientation.ToString()

            'Determine the segment ids to use for the corners.
            Dim jprev, jnext As Integer
            ' Neighbour indexes wrap around the array: with four segments, j = 0 gives jprev = 3
            ' and jnext = 1, and j = 3 gives jnext = 0. With one segment both neighbours are the
            ' segment itself.
            jprev = j - 1
            If jprev < 0 Then jprev = oSegs.Length - 1
            jnext = j + 1
            If jnext > oSegs.Length - 1 Then jnext = 0

            Dim thisSegPrev As CompSegment = oSegs(jprev)
            Dim thisSegNext As CompSegment = oSegs(jnext)
            Dim prevOrientation As String = thisSegPrev.Orientation.ToString()
            Dim nextOrientation As String = thisSegNext.Orientation.ToString()

            Dim LeftExtension, RightExtension As Single
            Dim LeftBottomExtension, LeftTopExtension As Single
            Dim RightBottomExtension, RightTopExtension As Single
            LeftExtension = 0
            LeftBottomExtension = 0
            LeftTopExtension = 0
            RightExtension = 0
            RightBottomExtension = 0
            RightTopExtension = 0

            'Acquire key values from the window object
            '''''''''''''Creation of Jambs/Stops'''''''''''''''''''

            AssemblySeqCode = "Jamb"

            'Figure out if this segment should be a jamb or header
            PartDescription = BOM_CreatePartDescription(AssemblySeqCode, "", "", SegPosition, False)

            ' The mull type on this segment's side decides the exterior jamb extension later.
            ' Empty gives the standard extension, Reinforced may give part 7136, and any other
            ' value gives none.
            Dim mullTypeForLeg As String = GetMullType(oWindow, SegPosition)

            ' The description built from the Jamb code and the position selects one of four
            ' branches. Sill and head depend only on their mull state; the two side jambs also
            ' depend on the hinge.
            If PartDescription = "Jamb Sill" Then

                'Stool is opposite of the head
                If isBottomMulled = False Then
                    PartType = "7113" 'Standard Sill
                Else
                    ' A mulled sill follows the last recorded option. Standard Mull gives 7118.
                    ' Reinforced Mull gives 7117, or 7137 when a neighbour description contains
                    ' DirectSet or StileAndRailDoor. Steel Stiffener and Spread Mull keep the
                    ' unmulled 7113.
                    If bottomMulltype = "Standard Mull" Then
                        PartType = "7118"
                    ElseIf bottomMulltype = "Reinforced Mull" Then
                        PartType = "7117"
                        If bottomSubMullGroupType.Contains("DirectSet") Or bottomSubMullGroupType.Contains("StileAndRailDoor") Then
                            PartType = "7137"
                        End If
                    ElseIf bottomMulltype = "Steel Stiffener" Or bottomMulltype = "Spread Mull" Then
                        PartType = "7113"
                    End If
                End If

            ElseIf PartDescription = "Jamb Left Side" Then

                'The hinge side determines the jamb part type
                If isLeftMulled = False Then
                    ' An unmulled left jamb gets the hinged number 7114 for left hinging or any
                    ' French casement. Right or S hinging gives 7113, the same number used for an
                    ' unmulled sill and head.
                    If Hinging = "L" Or bFrenchCasement = True Then
                        PartType = "7114"
                    ElseIf Hinging = "R" Or Hinging = "S" Then
                        PartType = "7113" 'Standard Sill
                    End If
                Else
                    ' Each mull option has a hinged and an unhinged number. For example, Standard
                    ' Mull gives 7115 with left hinging and 7118 with right hinging. Reinforced
                    ' Mull turns 7116 into 7135 and 7117 into 7137 for DirectSet or
                    ' StileAndRailDoor neighbours.
                    If leftMullOption = "Standard Mull" Then
                        If Hinging = "L" Or bFrenchCasement = True Then
                            PartType = "7115" 'standard mull jamb
                        ElseIf Hinging = "R" Or Hinging = "S" Then
                            PartType = "7118"
                        End If
                    ElseIf leftMullOption = "Reinforced Mull" Then
                        If Hinging = "L" Or bFrenchCasement = True Then
                            PartType = "7116"
                            If leftSubMullGroupType.Contains("DirectSet") Or leftSubMullGroupType.Contains("StileAndRailDoor") Then
                                PartType = "7135"
                            End If
                        ElseIf Hinging = "R" Or Hinging = "S" Then
                            PartType = "7117"
                            If leftSubMullGroupType.Contains("DirectSet") Or leftSubMullGroupType.Contains("StileAndRailDoor") Then
                                PartType = "7137"
                            End If
                        End If
                    ElseIf leftMullOption = "Steel Stiffener" Or leftMullOption = "Spread Mull" Then
                        If Hinging = "L" Or bFrenchCasement = True Then
                            PartType = "7114"
                        ElseIf Hinging = "R" Or Hinging = "S" Then
                            PartType = "7113"
                        End If
                    End If
                End If


            ElseIf PartDescription = "Jamb Head" Then

                'Header is never hinged
                If isTopMulled = False Then
                    ' The head repeats the sill logic, using the top mull state instead of the
                    ' bottom one.
                    PartType = "7113"
                Else
                    If topMulltype = "Standard Mull" Then
                        PartType = "7118"
                    ElseIf topMulltype = "Reinforced Mull" Then
                        PartType = "7117"
                        If topSubMullGroupType.Contains("DirectSet") Or topSubMullGroupType.Contains("StileAndRailDoor") Then
                            PartType = "7137"
                        End If
                    ElseIf topMulltype = "Steel Stiffener" Or topMulltype = "Spread Mull" Then
                        PartType = "7113"
                    End If
                End If

            ElseIf PartDescription = "Jamb Right Side" Then

                'The hinge side determines the jamb part type
                If isRightMulled = False Then
                    ' The right jamb mirrors the left with the hinge roles swapped. Because S
                    ' counts as right-hinged here, a picture or transom default of S makes this
                    ' jamb, not the left one, the hinged one.
                    If Hinging = "R" Or Hinging = "S" Or bFrenchCasement = True Then
                        PartType = "7114"
                    ElseIf Hinging = "L" Then
                        PartType = "7113" 'Standard Sill
                    End If
                Else
                    If rightMulltype = "Standard Mull" Then
                        If Hinging = "R" Or Hinging = "S" Or bFrenchCasement = True Then
                            PartType = "7115" 'standard mull jamb
                        ElseIf Hinging = "L" Then
                            PartType = "7118"
                        End If
                    ElseIf rightMulltype = "Reinforced Mull" Then
                        If Hinging = "R" Or Hinging = "S" Or bFrenchCasement = True Then
                            PartType = "7116"
                            If rightSubMullGroupType.Contains("DirectSet") Or rightSubMullGroupType.Contains("StileAndRailDoor") Then
                                PartType = "7135"
                            End If
                        ElseIf Hinging = "L" Then
                            PartType = "7117"
                            If rightSubMullGroupType.Contains("DirectSet") Or rightSubMullGroupType.Contains("StileAndRailDoor") Then
                                PartType = "7137"
                            End If
                        End If
                    ElseIf rightMulltype = "Steel Stiffener" Or rightMulltype = "Spread Mull" Then
                        If Hinging = "R" Or Hinging = "S" Or bFrenchCasement = True Then
                            PartType = "7114"
                        ElseIf Hinging = "L" Then
                            PartType = "7113"
                        End If
                    End If
                End If
            End If
            '''''''''''''''Creation of Jambs/stops''''''''''''''
            Dim InteriorFinishInstr As String = interiorFinish
            Dim ExteriorColorBomInstr As String = exteriorFinish
            Dim ExteriorColorCodeInstr As String = interiorFinish
            ' The jamb colour joins both finishes, interior first: interior finish A and exterior
            ' finish B give "A/B".
            ExteriorColorCodeInstr = interiorFinish + "/" + exteriorFinish
            ExteriorColorBomInstr = exteriorFinish

            'Add the Interior and Exterior Species Level Assembly tables.
            oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", InteriorSpecies))
            ' oBomList is created once before the loop and shared by every part this method makes.
            ' Each part's instructions are appended just before its CreatePartGeoBOM_CreatePart
            ' call, which receives the whole list.
            oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", ExteriorSpecies))
            ' The jamb geometry passes -1.734375 (minus 1 47/64) in the sixth and eighth offset
            ' positions, with SD in every edge code. This part and each later one is created
            ' against the first window of the parent VSACommon, not against oWindow.
            oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Color", ExteriorColorCodeInstr))

            'Determine the comp settings required for the part. In this case, generic geometry.
            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, 0, -1.734375, 0, -1.734375, "", "", "", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "SD", "", NewCompSettings)
            'Create the BOM part.
            CreatePartGeoBOM_CreatePart(PartDescription, PartType, "Wood Part", AssemblySeqCode, 0, NewCompSettings, thisVSACom.Windows(0), oAssembly, oSegs, oSeg, oBomList)

            'Stops
            AssemblySeqCode = "Stop"
            'Figure out if this segment should be a jamb or header
            PartDescription = BOM_CreatePartDescription(AssemblySeqCode, InteriorSpecies, "", SegPosition, False)
            ' The stop height offset is always -2.0625 (minus 2 1/16). The width is -2.59375 for
            ' Traditional and -3 for Cosmopolitan; any other style keeps width 0 and an empty
            ' PartType.
            Dim TopStopHeight As Single = -2.0625
            Dim TopStopWidth As Single = 0
            PartType = ""
            ' Each stop style has one number for S hinging and one for all other hinging; for
            ' example, Cosmopolitan with L hinging gives 7126.
            If StopType = "Traditional" Then
                TopStopWidth = -2.59375
                If Hinging = "S" Then
                    PartType = "7104"
                Else
                    PartType = "7119"
                End If
            ElseIf StopType = "Cosmopolitan" Then
                TopStopWidth = -3
                If Hinging = "S" Then
                    PartType = "7105"
                Else
                    PartType = "7126"
                End If
            End If
            'V2.65 added flag for mull for the Autobom
            If bFieldMulledJamb = True Then
                ' The mull flag is added only in the stop step, after the jamb part was created,
                ' so the jamb's call does not receive it.
                oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Flag for Mull", "Field"))
            ElseIf bFactoryMulledJamb = True Then
                oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Flag for Mull", "Factory"))
            End If
            ' Stops are interior-only: the exterior species is "-" and the colour is the interior
            ' finish alone.
            oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", InteriorSpecies))
            oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", "-"))
            oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Color", interiorFinish))
            'Determine the comp settings required for the part. In this case, generic geometry.
            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, TopStopHeight, TopStopWidth, TopStopHeight, TopStopWidth, "", "", "", "", "", "", "", "", "", "", "", "", "", "", NewCompSettings)
            'Create the BOM part.
            CreatePartGeoBOM_CreatePart(PartDescription, PartType, "Wood Part", AssemblySeqCode, 0, NewCompSettings, thisVSACom.Windows(0), oAssembly, oSegs, oSeg, oBomList)

            ' Weatherstrip B5068 is skipped for picture or transom combinations and for any S
            ' hinging, whether answered or defaulted. All four of its offsets are -2.21875 (minus
            ' 2 7/32).
            If bCasementAwningPicture <> True And bCasementAwningTransom <> True And Hinging <> "S" Then
                'Create Stop Weatherstrip
                PartType = "B5068" 'V1.82 renamed to Interior Frame Weatherstrip to differentiate partType
                AssemblySeqCode = "Interior Frame Weatherstrip"
                PartDescription = BOM_CreatePartDescription(AssemblySeqCode, "", "", SegPosition, False)
                'Determine the comp settings required for the part. In this case, generic geometry.
                oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Parent Assembly", "Frame"))
                oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "Frame Weatherstrip"))
                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, -2.21875, -2.21875, -2.21875, -2.21875, "", "", "", "", "", "", "", "", "", "", "", "", "", "", NewCompSettings)
                'Create the BOM part.
                CreatePartGeoBOM_CreatePart(PartDescription, PartType, "Weatherstrip", AssemblySeqCode, 0, NewCompSettings, thisVSACom.Windows(0), oAssembly, oSegs, oSeg, oBomList)
            End If


            'Create Exterior jamb extensions
            If mullTypeForLeg = "" Then
                ' A segment with no mull type gets the standard extension: 7101 on the sill and
                ' 7100 elsewhere. Its 1.15625 (1 5/32) width goes in as an instruction, and the
                ' geometry uses -0.84 and -1 offsets with HD and SL codes.
                AssemblySeqCode = "Exterior Jamb Extension"
                PartDescription = BOM_CreatePartDescription(AssemblySeqCode, ExteriorSpecies, "", SegPosition, False)
                '7100 for top jamb extension and 7101 for bottom jamb extension
                If SegPosition <> "Sill" Then
                    PartType = "7100"
                Else
                    PartType = "7101"
                End If
                Dim PartWidthJEx As Single = 1.15625
                oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", "-"))
                oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", ExteriorSpecies))
                oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Color", exteriorFinish))
                oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Part Width", PartWidthJEx))
                'Determine the comp settings required for the part. In this case, generic geometry.
                CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, -0.84, 0, -1, 0, "", "", "", "HD", "", "", "", "", "", "", "SL", "", "", "", NewCompSettings)
                'Create the BOM part.
                CreatePartGeoBOM_CreatePart(PartDescription, PartType, "Wood Part", AssemblySeqCode, 0, NewCompSettings, thisVSACom.Windows(0), oAssembly, oSegs, oSeg, oBomList)
            ElseIf mullTypeForLeg = "Reinforced" Then
                ' Only this segment's own side is tested; for example, a LeftSide segment uses
                ' just the left mull state. That side must carry a Reinforced Mull option and a
                ' DirectSet or StileAndRailDoor neighbour, otherwise no extension is made. The
                ' 7136 geometry uses a single -0.84375 offset and only the SL code.
                If (SegPosition = "Sill" And (bottomSubMullGroupType.Contains("DirectSet") Or bottomSubMullGroupType.Contains("StileAndRailDoor")) And bottomMulltype = "Reinforced Mull") Or _
                   (SegPosition = "LeftSide" And (leftSubMullGroupType.Contains("DirectSet") Or leftSubMullGroupType.Contains("StileAndRailDoor")) And leftMullOption = "Reinforced Mull") Or _
                   (SegPosition = "Head" And (topSubMullGroupType.Contains("DirectSet") Or topSubMullGroupType.Contains("StileAndRailDoor")) And topMulltype = "Reinforced Mull") Or _
                   (SegPosition = "RightSide" And (rightSubMullGroupType.Contains("DirectSet") Or rightSubMullGroupType.Contains("StileAndRailDoor")) And rightMulltype = "Reinforced Mull") Then
                    PartType = "7136"
                    AssemblySeqCode = "Exterior Jamb Extension"
                    PartDescription = BOM_CreatePartDescription(AssemblySeqCode, ExteriorSpecies, "", SegPosition, False)
                    Dim PartWidthJEx As Single = 1.15625
                    oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Interior Species", "-"))
                    oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Exterior Species", ExteriorSpecies))
                    oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Color", exteriorFinish))
                    oBomList.Add(New CommonLibrary.MultilevelBomInstruction("Part Width", PartWidthJEx))
                    'Determine the comp settings required for the part. In this case, generic geometry.
                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, -0.84375, 0, 0, 0, "", "", "", "", "", "", "", "", "", "", "SL", "", "", "", NewCompSettings)
                    'Create the BOM part.
                    CreatePartGeoBOM_CreatePart(PartDescription, PartType, "Wood Part", AssemblySeqCode, 0, NewCompSettings, thisVSACom.Windows(0), oAssembly, oSegs, oSeg, oBomList)
                End If
            End If
        Next
        ' Parts were appended segment by segment in rotated order. This sort reorders the whole
        ' list with the list's own comparison, so callers see sorted order rather than creation
        ' order.
        oAssembly.Parts.Sort()
    End Sub
#End Region
End Class
