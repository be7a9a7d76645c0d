' Builds the hardware section of a sliding patio door's multilevel BOM from the window's
' configuration answers and frame colours. The answers and colours are read once, and a
' single-pane unit returns at once. The method then walks each assembly of oMLB. The Frame
' assembly gets fixing blocks, keepers, plugs, weep covers and head and sill parts. The panel
' matching the hinging code gets locks, keyed kits, handles, rollers and auxiliary locks.
' Depending on the unit type answer, hardware parts are then copied into Frame Hardware or Panel
' Hardware sub-assemblies, and the originals are tagged for removal.
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.VSAInterface
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Works in place on the assemblies of oMLB and returns nothing. SourceWindow supplies the
    ''' answers, glass count, width and visual indicator. The colour suffix, base colour, quantity
    ''' and both instruction lists are locals shared by every loop pass, so values set for one
    ''' assembly are still present when the next one is processed.
    ''' </summary>
    Private Sub Hardware_TeutonicForgent_SlidingPatioDoor(ByVal SourceWindow As Window, ByVal oMLB As MultilevelBom)
        ' Passed unchanged to every CreatePartByLookup call below, so all parts made here land
        ' under the same folder.
        Dim BOMFolder As String = CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)
        Dim sProduct As String = CustomString("ReturnWindowProductName", Nothing, SourceWindow)

        ' A single instruction object is made here and attached to every original part that is
        ' copied into a Frame Hardware or Panel Hardware sub-assembly, so all those parts share
        ' this one instance.
        Dim oRemoveList As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        ' Both lists live for the whole call, and each CreatePartByLookup receives one of them, so
        ' anything added to a list is still there for every later call that passes it. The lock,
        ' keyed kit, handle, roller and auxiliary lock parts on panels are passed
        ' oFrameInstructions. The head and sill parts on the Frame are passed oPanelInstructions.
        Dim oFrameInstructions As New MultilevelBomInstructionList
        Dim oPanelInstructions As New MultilevelBomInstructionList
        Dim oPanelPart As MultilevelBom
        Dim faQty As Single
        Dim DoorHandleQty As Single
        Dim HeadandSill As Single
        Dim HorizontalTracks As Single
        Dim SplitLook As String
        ' The unit type answer drives the regrouping at the bottom of the loop: "Complete Unit",
        ' "Frame Only" and "Sash Only" are the values compared there.
        Dim LoosePackedControls As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim oUnitBom As MultilevelBom = SourceWindow.MultiLevelBOM("Unit")
        ' The hinging answer is compared only as whole strings such as AF, FA, AFFR, FFAL, FAFR,
        ' FAFL, AFFL, FAAFR and FAAFL. With the empty default, no panel matches the hardware test
        ' and no insert set or three-pane sill quantity is chosen.
        Dim SashLocation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        Dim DoorHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True, "")
        Dim AuxiliarySecurityLock As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Auxiliary Security Lock", True, "")
        ' An empty answer means no keyed-alike kit is added to any panel.
        Dim KeyedAlike As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Keyed Alike", True, "")
        Dim HardwareTheme As String
        Dim SubUnitType As String
        Dim subUnitPart As MultilevelBom
        Dim IsTwoWide As Boolean
        Dim IsThreeWide As Boolean
        Dim IsFourWide As Boolean
        Dim CreateLeftGroup As Boolean
        Dim CreateRightGroup As Boolean
        Dim CreateLeftCenterGroup As Boolean
        Dim CreateRightCenterGroup As Boolean
        Dim CreateFixedGroup As Boolean
        Dim oFrameHardware As MultilevelBom
        Dim FrameHardwareName As String
        Dim aCompSegs() As CompSegment
        Dim tempCompSeg As CompSegment
        Dim sOrientation As String
        Dim InstanceString As String = ""
        ' Holds the glass count as a Single. A count of 1 ends the method, and the quantity
        ' ladders below test only 2, 3 and 4.
        Dim InsideMembers As Single
        Dim InsidePanels As Single
        Dim TotalMembers As String = ""
        Dim sHardware As String
        Dim BaseColor As String
        Dim HardwareFinish As String
        Dim ExteriorColor As String
        Dim HardwareColor As String
        Dim InsideHardwareColor As String
        Dim PartType As String = ""
        Dim PartClass As String
        Dim NewDescription As String = ""
        Dim oPartHardware As MultilevelBom
        Dim oPartHardwarePart As MultilevelBomPart
        Dim PartHardwarePartNumber As String = ""
        Dim oNewPart As MultilevelBomPart
        Dim Interlocking As String

        InsideMembers = SourceWindow.glass.Count

        ' Three reads of the exterior description give base colour, finish and colour. The
        ' interior read supplies the colour that can later replace the base colour for plugs and
        ' weep covers.
        BaseColor = GetSpeciesFinishColorDescription(SourceWindow, "Frame", "Exterior", True).BaseColor
        HardwareFinish = GetSpeciesFinishColorDescription(SourceWindow, "Frame", "Exterior", True).Finish
        ExteriorColor = GetSpeciesFinishColorDescription(SourceWindow, "Frame", "Exterior", True).Color
        InsideHardwareColor = GetSpeciesFinishColorDescription(SourceWindow, "Frame", "Interior", True).Color

        ' A single-pane unit leaves oMLB untouched: no parts are added and no hardware
        ' sub-assembly is built.
        If InsideMembers = 1 Then
            Exit Sub
        End If

        'Dummy Sash Fixing Blocks
        If HardwareFinish = "None" Then
            ' The colour key is the base colour alone when there is no finish, for example
            ' "Cloud". Otherwise it is colour and base colour joined by " | ", for example
            ' "Midnight | Cloud".
            TotalMembers = BaseColor
        Else
            TotalMembers = ExteriorColor & " | " & BaseColor
        End If

        ' This suffix is changed later in the loop and never restored. With "Midnight | Cloud" it
        ' starts as "3M0" (fixing block 6198253M0). The pocket block step turns it into "1"
        ' (6197951). The bumper housing step then turns it into "3" (6194853).
        Dim FrameScrewColor As String = ""

        ' A key not listed leaves the suffix empty, and the instance strings below then carry
        ' only their prefix.
        Select Case TotalMembers
            Case "Cloud", "Moondance | Cloud"
                FrameScrewColor = "3"
            Case "Midnight | Cloud"
                FrameScrewColor = "3M0"
            Case "Silver | Cloud"
                FrameScrewColor = "3S0"
            Case "Bronze | Cloud"
                FrameScrewColor = "3Z0"
            Case "Sahara"
                FrameScrewColor = "6"
            Case "Midnight | Sahara"
                FrameScrewColor = "6M0"
            Case "Bronze | Sahara"
                FrameScrewColor = "6Z0"
        End Select

        ' Each assembly passes through three stages in order: part creation for the Frame or a
        ' matching panel, frame regrouping, then panel regrouping. Whatever this pass's
        ' CreatePartByLookup calls put into tempBomAssem.Parts is therefore seen by the regrouping
        ' scans in the same pass.
        For Each tempBomAssem As MultilevelBom In oMLB
            If tempBomAssem.Name = "Frame" Then
                ' A four-pane unit gets 4 fixing blocks; two- and three-pane units get 2.
                If InsideMembers = 4 Then
                    faQty = 4
                Else
                    faQty = 2
                End If

                ' The prefix and colour suffix form the part key, passed as both lookup values.
                ' For example, suffix "3" gives 6198253.
                InstanceString = "619825" & FrameScrewColor
                CreatePartByLookup(tempBomAssem, "Hardware", InstanceString, InstanceString, "Dummy Sash Fixing Block", faQty, "", "Dummy Sash Fixing Block", BOMFolder, oFrameInstructions, Nothing)
                ' "3 Point" is tested first, so an answer containing both phrases gets only the 3
                ' Point keeper (quantity 3). An answer containing neither adds no keeper.
                If (DoorHardware.Contains("3 Point")) Then
                    CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000375", "3 Point Keeper", 3, "", "3 Point Keeper", BOMFolder, oFrameInstructions, Nothing)
                ElseIf (DoorHardware.Contains("Dual Point")) Then
                    CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000372", "Dual Point Keeper", 2, "", "Dual Point Keeper", BOMFolder, oFrameInstructions, Nothing)
                End If

                ' Hole plug quantity is 2 for four panes and 1 otherwise.
                If InsideMembers = 4 Then
                    faQty = 2
                Else
                    faQty = 1
                End If
                ' BaseColor is overwritten here and not restored. Once the interior colour
                ' differs, it replaces the exterior base colour for the rest of the call, and the
                ' identical test before the weep cover then finds the two equal and takes the Else
                ' branch. TotalMembers was built earlier and is not affected.
                If InsideHardwareColor <> "" And InsideHardwareColor <> BaseColor Then
                    BaseColor = InsideHardwareColor
                Else
                    BaseColor = BaseColor
                End If
                ' Only Cloud, Sahara, Midnight and Bronze set a plug number; any other colour
                ' leaves PartHardwarePartNumber as it stood.
                Select Case BaseColor
                    Case "Cloud"
                        PartHardwarePartNumber = "500073"
                    Case "Sahara"
                        PartHardwarePartNumber = "9946018"
                    Case "Midnight"
                        PartHardwarePartNumber = "1100000418"
                    Case "Bronze"
                        PartHardwarePartNumber = "1100000515"
                End Select
                CreatePartByLookup(tempBomAssem, "Hardware", "", PartHardwarePartNumber, "3/8 Hole Plug", faQty, "", "3/8 Hole Plug", BOMFolder, oFrameInstructions, Nothing)

                If InsideMembers = 4 Then
                    faQty = 2
                Else
                    faQty = 1
                End If
                If InsideHardwareColor <> "" And InsideHardwareColor <> BaseColor Then
                    BaseColor = InsideHardwareColor
                Else
                    BaseColor = BaseColor
                End If
                ' Weep covers follow the same colour choice; Midnight and Bronze share one part
                ' number.
                Select Case BaseColor
                    Case "Cloud"
                        PartHardwarePartNumber = "6194953"
                    Case "Sahara"
                        PartHardwarePartNumber = "6194956"
                    Case "Midnight"
                        PartHardwarePartNumber = "1100000423"
                    Case "Bronze"
                        PartHardwarePartNumber = "1100000423"
                End Select
                CreatePartByLookup(tempBomAssem, "Hardware", "", PartHardwarePartNumber, "Weep Cover", faQty, "", "Weep Cover", BOMFolder, oFrameInstructions, Nothing)
                ' Segments are fetched for this window alone. A Nothing result skips every head
                ' and sill part, and orientations other than Sill and Head add nothing.
                aCompSegs = GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(New Window() {SourceWindow}), False, False, True)
                If Not aCompSegs Is Nothing Then
                    For Each tempCompSeg In aCompSegs
                        sOrientation = tempCompSeg.Orientation.ToString
                        Select Case sOrientation
                            Case "Sill", "Head"
                                HeadandSill = 0
                                HorizontalTracks = SourceWindow.Width
                                PartType = "Sash Pocket Block"
                                ' Any suffix that is not exactly "3" or "6" becomes "1", and this
                                ' change lasts for the rest of the call. For example, "6Z0" from
                                ' "Bronze | Sahara" gives pocket block 6197951.
                                If FrameScrewColor <> "3" And
                                    FrameScrewColor <> "6" Then
                                    FrameScrewColor = "1"
                                End If
                                InstanceString = "619795" & FrameScrewColor

                                ' Sill pocket blocks: 2 panes give 1; 3 panes with FFAL or AFFR
                                ' give 2; 3 panes with FAFR or FAFL give 1; 4 panes give 2.
                                If sOrientation = "Sill" Then
                                    If InsideMembers = 2 Then
                                        faQty = 1
                                    ElseIf InsideMembers = 3 And (SashLocation = "FFAL" Or SashLocation = "AFFR") Then
                                        faQty = 2
                                    ElseIf InsideMembers = 3 And (SashLocation = "FAFR" Or SashLocation = "FAFL") Then
                                        faQty = 1
                                    ElseIf InsideMembers = 4 Then
                                        faQty = 2
                                    End If
                                End If
                                PartType = "Sash Pocket Block"
                                If FrameScrewColor <> "3" And
                                    FrameScrewColor <> "6" Then
                                    FrameScrewColor = "1"
                                End If
                                InstanceString = "619795" & FrameScrewColor

                                ' Head pocket blocks rise with pane count: 2 panes give 1, 3 give
                                ' 2, 4 give 3.
                                If sOrientation = "Head" Then
                                    If InsideMembers = 2 Then
                                        faQty = 1
                                    ElseIf InsideMembers = 3 Then
                                        faQty = 2
                                    ElseIf InsideMembers = 4 Then
                                        faQty = 3
                                    End If
                                End If

                                NewDescription = BOM_CreatePartDescription(PartType, "", "", sOrientation, False)
                                ' The pocket block is filed under "Vinyl Extrusion" with its
                                ' orientation in the description, so head and sill blocks are
                                ' described separately.
                                CreatePartByLookup(tempBomAssem, "Vinyl Extrusion", InstanceString, InstanceString, NewDescription, faQty, "", PartType, BOMFolder, oPanelInstructions, Nothing)
                                'Dust Pad
                                PartType = "Dust Pad"
                                InstanceString = "6195550"
                                ' Dust pads are added once per head segment and once per sill
                                ' segment. A three-pane unit therefore gets 8 on the head and 8 on
                                ' the sill.
                                If InsideMembers = 2 Then
                                    faQty = 4
                                ElseIf InsideMembers = 3 Then
                                    faQty = 8
                                ElseIf InsideMembers = 4 Then
                                    faQty = 10
                                End If

                                NewDescription = BOM_CreatePartDescription(PartType, "", "", sOrientation, False)
                                CreatePartByLookup(tempBomAssem, "Weatherstripping", InstanceString, InstanceString, NewDescription, faQty, "", PartType, BOMFolder, oPanelInstructions, Nothing)
                                'Gasket
                                If sOrientation = "Head" Then
                                    PartType = "Head Gasket"
                                    InstanceString = "619585"
                                    faQty = 1
                                    ' Each head or sill segment adds another "Quantity"
                                    ' instruction to oPanelInstructions. The list grows by one per
                                    ' segment and is passed to every later call that uses it.
                                    oPanelInstructions.Add(New MultilevelBomInstruction("Quantity", faQty))
                                End If

                                If sOrientation = "Sill" Then
                                    PartType = "Sill Gasket"
                                    InstanceString = "619575"
                                    faQty = 1
                                    oPanelInstructions.Add(New MultilevelBomInstruction("Quantity", faQty))
                                End If

                                NewDescription = BOM_CreatePartDescription(PartType, "", "", sOrientation, False)
                                CreatePartByLookup(tempBomAssem, "Weatherstripping", InstanceString, InstanceString, NewDescription, faQty, "", PartType, BOMFolder, oPanelInstructions, Nothing)

                                'Jamb Chamber Foam Block Set
                                If sOrientation = "Sill" Then
                                    ' Foam block sets, bumper housings, insert sets and H-Mullion
                                    ' parts are added only for the sill segment. Foam block sets
                                    ' are 4 for four panes and 2 otherwise.
                                    PartType = "Jamb Chamber Foam Block Set"
                                    InstanceString = "619565"
                                    If InsideMembers = 4 Then
                                        faQty = 4
                                    Else
                                        faQty = 2
                                    End If
                                    NewDescription = BOM_CreatePartDescription(PartType, "", "", sOrientation, False)
                                    CreatePartByLookup(tempBomAssem, "Weatherstripping", InstanceString, InstanceString, NewDescription, faQty, "", PartType, BOMFolder, oPanelInstructions, Nothing)

                                    'Sash Stop Bumper Housing
                                    PartType = "Sash Stop Bumper Housing"
                                    ' The suffix may be "1" after the pocket block step, so it is
                                    ' rebuilt from the colour key: a key containing Cloud gives
                                    ' "3" and one containing Sahara gives "6". Any other key keeps
                                    ' "1". Example: "Midnight | Cloud" gives housing 6194853.
                                    If FrameScrewColor <> "3" And
                                        FrameScrewColor <> "6" Then
                                        If TotalMembers.Contains("Cloud") Then
                                            FrameScrewColor = "3"
                                        End If
                                        If TotalMembers.Contains("Sahara") Then
                                            FrameScrewColor = "6"
                                        End If
                                    End If
                                    InstanceString = "619485" & FrameScrewColor
                                    ' Bumper housings are 2 for four panes and 1 otherwise.
                                    If InsideMembers = 4 Then
                                        faQty = 2
                                    Else
                                        faQty = 1
                                    End If
                                    NewDescription = BOM_CreatePartDescription(PartType, "", "", sOrientation, False)
                                    CreatePartByLookup(tempBomAssem, "Weatherstripping", InstanceString, InstanceString, NewDescription, faQty, "", PartType, BOMFolder, oPanelInstructions, Nothing)
                                    'Sash Stop Bumper Housing Insert Set(Fixed)
                                    If SashLocation = "AF" Or
                                        SashLocation = "FAFR" Or
                                        SashLocation = "AFFR" Or
                                        SashLocation = "FAAFR" Or
                                        SashLocation = "FAAFL" Then
                                        ' FAAFR and FAAFL appear both here and in the moving
                                        ' insert list below, so those sills receive both insert
                                        ' sets, one of each.
                                        PartType = "Sash Stop Bumper Housing Insert Set"
                                        InstanceString = "619763"
                                        faQty = 1
                                        NewDescription = BOM_CreatePartDescription(PartType, "", "", sOrientation, False)
                                        CreatePartByLookup(tempBomAssem, "Weatherstripping", InstanceString, InstanceString, NewDescription, faQty, "", PartType, BOMFolder, oPanelInstructions, Nothing)
                                    End If
                                    'Sash Stop Bumper Housing Insert Set(Moving)
                                    If SashLocation = "FA" Or
                                        SashLocation = "FAFL" Or
                                        SashLocation = "AFFL" Or
                                        SashLocation = "FAAFR" Or
                                        SashLocation = "FAAFL" Then
                                        ' Moving insert set, added for FA, FAFL, AFFL, FAAFR and
                                        ' FAAFL hinging.
                                        PartType = "Sash Stop Bumper Housing Insert Set"
                                        InstanceString = "619753"
                                        faQty = 1
                                        NewDescription = BOM_CreatePartDescription(PartType, "", "", sOrientation, False)
                                        CreatePartByLookup(tempBomAssem, "Weatherstripping", InstanceString, InstanceString, NewDescription, faQty, "", PartType, BOMFolder, oPanelInstructions, Nothing)
                                    End If
                                    ' Only three-pane sills get one H-Mullion sill block and one
                                    ' pad. The block uses the same suffix rebuild as the bumper
                                    ' housing, and the descriptions carry no orientation.
                                    If InsideMembers = 3 Then
                                        PartType = "H-Mullion Sill Block"
                                        If FrameScrewColor <> "3" And
                                            FrameScrewColor <> "6" Then
                                            If TotalMembers.Contains("Cloud") Then
                                                FrameScrewColor = "3"
                                            End If
                                            If TotalMembers.Contains("Sahara") Then
                                                FrameScrewColor = "6"
                                            End If
                                        End If
                                        InstanceString = "638014" & FrameScrewColor
                                        NewDescription = BOM_CreatePartDescription(PartType, "", "", "", False)
                                        CreatePartByLookup(tempBomAssem, "Hardware", InstanceString, InstanceString, NewDescription, 1, "", PartType, BOMFolder, oPanelInstructions, Nothing)
                                        PartType = "H-Mullion Sill Block Pad"
                                        InstanceString = "619555"
                                        NewDescription = BOM_CreatePartDescription(PartType, "", "", "", False)
                                        CreatePartByLookup(tempBomAssem, "Weatherstripping", InstanceString, InstanceString, NewDescription, 1, "", PartType, BOMFolder, oPanelInstructions, Nothing)
                                    End If
                                End If
                        End Select
                    Next
                End If
            Else
                ' And binds tighter than Or, so the terms match as follows: Panel 1 with 2 panes
                ' and AF; Panel 2 with FA; Panel 1 with 3 panes and AFFR; Panel 3 with FFAL; Panel
                ' 2 with FAFR or FAFL. The last term is Panel 2 or 3 with 4 panes and FAAFR or
                ' FAAFL, so a four-pane FAAFL unit matches both Panel 2 and Panel 3. The FA, FFAL
                ' and FAFR/FAFL terms do not test the pane count.
                If (InsideMembers = 2 And
                    tempBomAssem.Name = "Panel 1" And
                    SashLocation = "AF") Or
                    (tempBomAssem.Name = "Panel 2" And
                    SashLocation = "FA") Or
                    (InsideMembers = 3 And
                    tempBomAssem.Name = "Panel 1" And
                    SashLocation = "AFFR") Or
                    (tempBomAssem.Name = "Panel 3" And
                    SashLocation = "FFAL") Or
                    (tempBomAssem.Name = "Panel 2" And
                    (SashLocation = "FAFR" Or SashLocation = "FAFL")) Or
                    (InsideMembers = 4 And
                    (tempBomAssem.Name = "Panel 2" Or tempBomAssem.Name = "Panel 3")) And
                    (SashLocation = "FAAFR" Or
                    SashLocation = "FAAFL") Then
                    ' Handle type and colour are re-read for each matching panel because the
                    ' handle loop below overwrites them with the additional handle answers.
                    HardwareTheme = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type", True, "")
                    HardwareColor = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True, "")
                    SplitLook = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Additional Handle Set(s) to Split Int/Ext Look", True, "")

                    ' Lock choice follows the same test order as the keepers: "3 Point" first,
                    ' then "Dual Point", else no lock. The lock goes on this panel's assembly.
                    If (DoorHardware.Contains("3 Point")) Then
                        CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000374", "3 Point Lock", 1, "", "3 Point Lock", BOMFolder, oFrameInstructions, Nothing)
                    ElseIf (DoorHardware.Contains("Dual Point")) Then
                        CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000373", "Dual Point Lock", 1, "", "Dual Point Lock", BOMFolder, oFrameInstructions, Nothing)
                    End If

                    ' Panel 2 of FAAFR and Panel 3 of FAAFL are excluded here. These are the same
                    ' panels that get a dummy handle set below, so they get no keyed kit.
                    If Not KeyedAlike = "" And Not ((InsideMembers = 4 And tempBomAssem.Name = "Panel 2" And SashLocation = "FAAFR") Or
                                                        (tempBomAssem.Name = "Panel 3" And SashLocation = "FAAFL")
                                                 ) Then
                        ' "Keyed As Pulled From Shelf" adds nothing. Allure handles get kit
                        ' 1100000352, and every other handle type gets 1100000560.
                        If KeyedAlike = "Keyed As Pulled From Shelf" Then
                        ElseIf HardwareTheme = "Allure" Then
                            ' The "Loose Keyed Cylinder" instruction goes into the shared list
                            ' before the lookup, so it also reaches every later call that passes
                            ' oFrameInstructions.
                            oFrameInstructions.Add(New MultilevelBomInstruction("Loose Keyed Cylinder", "Yes"))
                            CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000352", "Keyed - Alike Lock Kit", 1, "", "Keyed - Alike Lock Kit", BOMFolder, oFrameInstructions, Nothing)
                        Else
                            oFrameInstructions.Add(New MultilevelBomInstruction("Loose Keyed Cylinder", "Yes"))
                            CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000560", "Keyed - Alike Lock Kit", 1, "", "Keyed - Alike Lock Kit", BOMFolder, oFrameInstructions, Nothing)
                        End If
                    End If

                    'Handle
                    If Not HardwareTheme.Contains("No Handle") Then
                        ' The "No Handle" test looks only at the first handle type; the additional
                        ' handle type read on the second pass is not checked for it.
                        Dim InstructionCount As Integer = 0
                        Dim InstructionCheck2 As Boolean = False
                        ' if there isn't a second handle do the first iteration then exit the loop
                        ' if there is then do both iterations in the loop
                        While Not InstructionCheck2
                            InstructionCount = InstructionCount + 1
                            ' Any split-look answer other than "No", including the empty default,
                            ' allows the second pass.
                            If InstructionCount = 2 Or SplitLook = "No" Then
                                InstructionCheck2 = True
                            End If
                            If InstructionCount = 2 Then
                                ' The second pass replaces type and colour with the additional
                                ' handle answers, and the same panel branches below pick its part.
                                HardwareTheme = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Additional Door Handle Type", True, "")
                                HardwareColor = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Additional Door Handle Color", True, "")
                            End If
                            ' Panel 2 of a four-pane FAAFL or Panel 3 of FAAFR gets a handle set.
                            ' A colour and type pair not listed, such as Clay with Square, adds no
                            ' part, but the "Loose Handle" instruction is still added.
                            If (InsideMembers = 4 And tempBomAssem.Name = "Panel 2" And SashLocation = "FAAFL") OrElse (tempBomAssem.Name = "Panel 3" And SashLocation = "FAAFR") Then
                                oFrameInstructions.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                If (HardwareColor = "White") Then
                                    If HardwareTheme = "Allure" Then
                                        CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000271", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                    ElseIf (HardwareTheme = "Square") Then
                                        CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000548", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                    End If
                                ElseIf (HardwareColor = "Clay (Rustic)") Then
                                    If (HardwareTheme = "Allure") Then
                                        CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000272", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                    End If
                                ElseIf (HardwareColor = "Satin Nickel - PVD") Then
                                    If (HardwareTheme = "Signature") Then
                                        CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000273", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                    ElseIf (HardwareTheme = "Square") Then
                                        CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000550", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                    End If
                                ElseIf (HardwareColor = "Matte Black") Then
                                    If (HardwareTheme = "Signature") Then
                                        CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000419", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                    ElseIf (HardwareTheme = "Square") Then
                                        CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000549", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                    End If
                                End If
                            Else
                                ' The panels excluded from the keyed kit get a dummy handle set.
                                ' Signature and Square have their own dummy numbers, while Allure
                                ' reuses the handle numbers 1100000271 and 1100000272.
                                If (InsideMembers = 4 And tempBomAssem.Name = "Panel 2" And SashLocation = "FAAFR") OrElse (tempBomAssem.Name = "Panel 3" And SashLocation = "FAAFL") Then
                                    oFrameInstructions.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                    If (HardwareColor = "White") Then
                                        If (HardwareTheme = "Allure") Then
                                            CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000271", "Dummy Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                        ElseIf (HardwareTheme = "Square") Then
                                            CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000551", "Dummy Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                        End If
                                    ElseIf (HardwareColor = "Clay (Rustic)") Then
                                        If (HardwareTheme = "Allure") Then
                                            CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000272", "Dummy Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                        End If
                                    ElseIf (HardwareColor = "Satin Nickel - PVD") Then
                                        If (HardwareTheme = "Signature") Then
                                            CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000376", "Dummy Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                        ElseIf (HardwareTheme = "Square") Then
                                            CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000553", "Dummy Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                        End If
                                    ElseIf (HardwareColor = "Matte Black") Then
                                        If (HardwareTheme = "Signature") Then
                                            CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000484", "Dummy Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                        ElseIf (HardwareTheme = "Square") Then
                                            CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000552", "Dummy Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                        End If
                                    End If
                                Else
                                    ' Three-pane AFFR Panel 1 and FFAL Panel 3 use the same colour
                                    ' and type table as the four-pane handle branch.
                                    If (InsideMembers = 3 And tempBomAssem.Name = "Panel 1" And SashLocation = "AFFR") OrElse (tempBomAssem.Name = "Panel 3" And SashLocation = "FFAL") Then
                                        oFrameInstructions.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                        If (HardwareColor = "White") Then
                                            If HardwareTheme = "Allure" Then
                                                CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000271", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                            ElseIf HardwareTheme = "Square" Then
                                                CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000548", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                            End If
                                        ElseIf HardwareColor = "Clay (Rustic)" Then
                                            If HardwareTheme = "Allure" Then
                                                CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000272", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                            End If
                                        ElseIf HardwareColor = "Satin Nickel - PVD" Then
                                            If HardwareTheme = "Signature" Then
                                                CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000273", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                            ElseIf HardwareTheme = "Square" Then
                                                CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000550", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                            End If
                                        ElseIf HardwareColor = "Matte Black" Then
                                            If HardwareTheme = "Signature" Then
                                                CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000419", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                            ElseIf HardwareTheme = "Square" Then
                                                CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000549", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                            End If
                                        End If
                                    Else
                                        ' Every other matching panel, such as two-pane AF Panel 1,
                                        ' also uses that table and adds "Loose Handle" whether or
                                        ' not a part matches.
                                        oFrameInstructions.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                                        If HardwareColor = "White" Then
                                            If HardwareTheme = "Allure" Then
                                                CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000271", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                            ElseIf HardwareTheme = "Square" Then
                                                CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000548", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                            End If
                                        ElseIf HardwareColor = "Clay (Rustic)" Then
                                            If HardwareTheme = "Allure" Then
                                                CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000272", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                            End If
                                        ElseIf HardwareColor = "Satin Nickel - PVD" Then
                                            If HardwareTheme = "Signature" Then
                                                CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000273", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                            ElseIf HardwareTheme = "Square" Then
                                                CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000550", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                            End If
                                        ElseIf HardwareColor = "Matte Black" Then
                                            If HardwareTheme = "Signature" Then
                                                CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000419", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                            ElseIf HardwareTheme = "Square" Then
                                                CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000549", "Handle Set", 1, HardwareColor, "Handle Set", BOMFolder, oFrameInstructions, Nothing)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End While
                    End If
                    ' All three branches give 2, so every matching panel gets two sash rollers.
                    If (InsideMembers = 4 And tempBomAssem.Name = "Panel 2" And SashLocation = "FAAFL") OrElse
                   (tempBomAssem.Name = "Panel 3" And SashLocation = "FAAFR") Then
                        faQty = 2
                    ElseIf (InsideMembers = 4 And tempBomAssem.Name = "Panel 2" And SashLocation = "FAAFR") OrElse
                        (tempBomAssem.Name = "Panel 3" And SashLocation = "FAAFL") Then
                        faQty = 2
                    Else
                        faQty = 2
                    End If
                    CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000371", "Sash Roller", faQty, "", "Sash Roller", BOMFolder, oFrameInstructions, Nothing)
                    'AUXILIARY SECURITY LOCK
                    'Aux Sec Bolt Kit
                    If AuxiliarySecurityLock.Contains("White") Or
                    AuxiliarySecurityLock.Contains("Clay (Rustic)") Then
                        ' An answer containing "White" or "Clay (Rustic)" selects the bolt kit
                        ' built from a prefix and suffix; every branch here gives quantity 1.
                        If (InsideMembers = 4 And tempBomAssem.Name = "Panel 2" And SashLocation = "FAAFL") OrElse
                    (tempBomAssem.Name = "Panel 3" And SashLocation = "FAAFR") Then
                            faQty = 1
                        ElseIf (InsideMembers = 4 And tempBomAssem.Name = "Panel 2" And SashLocation = "FAAFR") OrElse
                        (tempBomAssem.Name = "Panel 3" And SashLocation = "FAAFL") Then
                            faQty = 1
                        Else
                            faQty = 1
                        End If
                        ' White wins if both colours appear. This overwrites the shared suffix, so
                        ' a Frame assembly processed later in oMLB builds its fixing block and
                        ' pocket block with "3" or "6".
                        If AuxiliarySecurityLock.Contains("White") Then
                            FrameScrewColor = "3"
                        Else
                            FrameScrewColor = "6"
                        End If
                        InstanceString = "619773" & FrameScrewColor
                        CreatePartByLookup(tempBomAssem, "Hardware", "", InstanceString, "Auxiliary Security Lock Bolt Kit", faQty, "", "Auxiliary Security Lock Bolt Kit", BOMFolder, oFrameInstructions, Nothing)
                    ElseIf AuxiliarySecurityLock.Contains("Matte Black") Then
                        If (InsideMembers = 4 And tempBomAssem.Name = "Panel 2" And SashLocation = "FAAFL") OrElse
                   (tempBomAssem.Name = "Panel 3" And SashLocation = "FAAFR") Then
                            faQty = 1
                        ElseIf (InsideMembers = 4 And tempBomAssem.Name = "Panel 2" And SashLocation = "FAAFR") OrElse
                    (tempBomAssem.Name = "Panel 3" And SashLocation = "FAAFL") Then
                            faQty = 1
                        Else
                            faQty = 1
                        End If
                        ' A Matte Black lock uses its own part number instead of the prefix and
                        ' suffix form, again with quantity 1 on every branch.
                        CreatePartByLookup(tempBomAssem, "Hardware", "", "1100000421", "Auxiliary Security Lock Bolt Kit", faQty, "", "Auxiliary Security Lock Bolt Kit", BOMFolder, oFrameInstructions, Nothing)
                    End If
                End If
            End If
            'End Panel Hardware parts and instructions

            'Frame Hardware Frame Hardware Frame Hardware Frame Hardware Frame Hardware Frame Hardware Frame Hardware Frame Hardware Frame Hardware Frame Hardware Frame Hardware

            If LoosePackedControls = "Complete Unit" Or LoosePackedControls = "Frame Only" Then
                ' For "Complete Unit" or "Frame Only", a new Frame Hardware sub-assembly is made
                ' on every pass, but it is attached only when parts were moved into it.
                oFrameHardware = New MultilevelBom("Frame Hardware", 1)

                ' This uses Contains, so any assembly whose name includes "Frame" is scanned,
                ' unlike the exact "Frame" test that creates parts above.
                If tempBomAssem.Name.Contains("Frame") Then
                    For Each tempPart As MultilevelBomPart In tempBomAssem.Parts
                        PartClass = ""
                        ' PartClass is reset for each part, so a part without a "Part Class"
                        ' instruction matches only through its part type.
                        If Not tempPart.Instructions("Part Class") Is Nothing Then PartClass = tempPart.Instructions("Part Class").Value
                        If Not tempPart.Instructions("Part Type") Is Nothing Then PartType = tempPart.Instructions("Part Type").Value
                        ' Parts qualify by a hardware class or by one of the head and sill part
                        ' types created above, which are filed under extrusion or weatherstripping
                        ' rather than hardware.
                        If PartClass.Contains("Hardware") Or
                            PartType = "Sash Pocket Block" Or
                            PartType = "Dust Pad" Or
                            PartType.Contains("Gasket") Or
                            PartType.Contains("Sash Stop Bumper") Or
                            PartType = "Jamb Chamber Foam Block Set" Or
                            PartType.Contains("H-Mullion Sill Block Pad") Then
                            'Create the new part pulling info from the 4d part
                            oNewPart = New MultilevelBomPart
                            ' Each qualifying part is copied into the sub-assembly, the original
                            ' is tagged with the shared remove instruction, and the copy is
                            ' stamped with the window's visual indicator as its unit location.
                            oNewPart = CopyBOMParts(oNewPart, tempPart)

                            'Add the part to the new hardware bom
                            oFrameHardware.Parts.Add(oNewPart)

                            tempPart.Instructions.Add(oRemoveList)
                            AddNewPartInstruction(oNewPart, "Unit Location ID", SourceWindow.VisualIndicator)
                        End If
                    Next
                    ' An empty sub-assembly is dropped. A non-empty one is added under this
                    ' assembly and inherits its "Is Subunit Included" value when present.
                    If oFrameHardware.Parts.Count > 0 Then
                        tempBomAssem.Add(oFrameHardware)
                        If Not tempBomAssem.Instructions("Is Subunit Included") Is Nothing Then
                            AddNewAssemblyInstruction(oFrameHardware, "Is Subunit Included", tempBomAssem.Instructions("Is Subunit Included").Value)
                        End If
                    End If
                End If
            End If

            'Panel Hardware Panel Hardware Panel Hardware Panel Hardware Panel Hardware Panel Hardware Panel Hardware Panel Hardware Panel Hardware Panel Hardware Panel Hardware

            IsTwoWide = CC_IsTwoWide(SourceWindow)
            IsThreeWide = CC_IsThreeWide(SourceWindow)
            IsFourWide = CC_IsFourWide(SourceWindow)

            ' For "Sash Only" units, the sub-unit answer picks which panel has its hardware
            ' regrouped.
            SubUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")

            CreateRightGroup = False
            CreateLeftGroup = False
            CreateLeftCenterGroup = False
            CreateRightCenterGroup = False
            CreateFixedGroup = False

            ' The five flags are reset on every pass and at most one is set, according to the
            ' sub-unit answer of a "Sash Only" unit.
            If LoosePackedControls = "Sash Only" And SubUnitType = "Right" Then
                CreateRightGroup = True
            ElseIf LoosePackedControls = "Sash Only" And SubUnitType = "Left" Then
                CreateLeftGroup = True
            ElseIf LoosePackedControls = "Sash Only" And SubUnitType = "Center" Then
                CreateFixedGroup = True
            ElseIf LoosePackedControls = "Sash Only" And SubUnitType = "Left Center" Then
                CreateLeftCenterGroup = True
            ElseIf LoosePackedControls = "Sash Only" And SubUnitType = "Right Center" Then
                CreateRightCenterGroup = True
            End If
            ' "Complete Unit" regroups every panel, and "Frame Only" never does. For "Sash Only",
            ' Right picks Panel 2 on a two-wide unit or Panel 4 on a four-wide unit, while "All"
            ' picks every panel.
            If (LoosePackedControls = "Complete Unit") OrElse
            (CreateRightGroup = True And tempBomAssem.Name = "Panel 2" And IsTwoWide = True) OrElse
            (CreateRightGroup = True And tempBomAssem.Name = "Panel 4" And IsFourWide = True) OrElse
            (CreateLeftGroup = True And tempBomAssem.Name = "Panel 1" And IsTwoWide = True) OrElse
            (CreateLeftGroup = True And tempBomAssem.Name = "Panel 1" And IsFourWide = True) OrElse
            (CreateFixedGroup = True And tempBomAssem.Name = "Panel 2" And IsThreeWide = True) OrElse
            (CreateLeftCenterGroup = True And tempBomAssem.Name = "Panel 2" And IsFourWide = True) OrElse
            (CreateRightCenterGroup = True And tempBomAssem.Name = "Panel 3" And IsFourWide = True) OrElse
            (LoosePackedControls = "Sash Only" And SubUnitType = "All") Then

                ' "Complete Unit" passes the test above for every assembly, including the Frame,
                ' so only names containing "Panel" are scanned here.
                If tempBomAssem.Name.Contains("Panel") Then
                    oPanelPart = New MultilevelBom("Panel Hardware", 1)
                    For Each tempPart As MultilevelBomPart In tempBomAssem.Parts
                        PartClass = ""
                        If Not tempPart.Instructions("Part Class") Is Nothing Then PartClass = tempPart.Instructions("Part Class").Value
                        ' Only parts whose class includes "Hardware" move; the weatherstripping
                        ' and extrusion types collected for the frame stay on the panel.
                        If PartClass.Contains("Hardware") Then

                            'Create the new part pulling info from the 4d part
                            oNewPart = New MultilevelBomPart
                            oNewPart = CopyBOMParts(oNewPart, tempPart)

                            oPanelPart.Parts.Add(oNewPart)

                            ' As for the frame, the original is tagged for removal and the copy
                            ' carries the unit location from the visual indicator.
                            tempPart.Instructions.Add(oRemoveList)
                            AddNewPartInstruction(oNewPart, "Unit Location ID", SourceWindow.VisualIndicator)
                        End If
                    Next
                    ' The Panel Hardware sub-assembly is attached only when it received parts, and
                    ' it inherits "Is Subunit Included" from its panel when that instruction
                    ' exists.
                    If oPanelPart.Parts.Count > 0 Then
                        tempBomAssem.Add(oPanelPart)
                        If Not tempBomAssem.Instructions("Is Subunit Included") Is Nothing Then
                            AddNewAssemblyInstruction(oPanelPart, "Is Subunit Included", tempBomAssem.Instructions("Is Subunit Included").Value)
                        End If
                    End If
                End If
            End If
        Next
    End Sub

End Class
