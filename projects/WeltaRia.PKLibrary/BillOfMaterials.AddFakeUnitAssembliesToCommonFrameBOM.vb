' Restructures the multilevel BOMs of every frame group that joins two or more windows and shares
' at least one window with Common.Windows. One window's "Frame" child becomes the common frame
' assembly. For each group window that is also in Common.Windows, each top-level BOM is copied
' into a "Unit <indicator>" assembly appended beneath it, and the sources of those copies receive
' the shared RemoveAssembly instruction. The Unit frames are then dissolved into the common frame:
' their parts, children and routings move up, and their instructions are merged header by header
' onto the common frame assembly and then, from the Units, onto its parent BOM. On that parent,
' rating headers are overwritten from one Unit picked by PG and DP rating, and energy headers from
' one Unit picked by U-Value, VT, SHGC and CR. Each Unit then gets route codes and lead-time
' instructions and is pruned of most frame-pattern instructions, and every group window is passed
' to AFilterUnitBOMAssemblies last.
Imports System.Text.RegularExpressions
Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Additional Assemblies Routines"
    ''' <summary>
    ''' Expects Common.Windows to hold at least one item, since item 0 is read for the vinyl flag,
    ''' the production line, the frame groups and the lead-time call. All work is done in place on
    ''' the windows' MultiLevelBOM collections and nothing is returned.
    ''' </summary>
    Private Sub AddFakeUnitAssembliesToCommonFrameBOM(ByVal Common As VSACommon)
        ' A single instruction object is created, and that same object is added to every assembly
        ' marked below, so all marks share one name and value; changing its Value would change
        ' every mark at once.
        Dim newWrongAssemblyInst As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        ' Read from the first window only, yet this flag later chooses the route-code set and the
        ' assembly workstation for every Unit in every group.
        Dim IsVinyl As Boolean = CC_IsVinyl(DirectCast(Common.Windows.Item(0), Window))
        Dim IsForgent As Boolean = CC_IsForgent(DirectCast(Common.Windows.Item(0), Window))

        ' Fetched once through the library call with the first window and "Unit". It is later
        ' compared only against "Radius and Direct Set Assembly", and any other value falls
        ' through to the default route.
        Dim ProductionLine As String = LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", Common.Windows.Item(0), "Unit")

        'FRAME AND MULLION ASSEMBLIES
        Dim FG As FrameGroupCollection = GetCommonFrameGroups(Common.Windows.Item(0))


        ' When the group collection is Nothing or empty, nothing at all happens, not even the
        ' final filtering of windows.
        If FG IsNot Nothing AndAlso FG.Count > 0 Then

            Dim index As Integer = 0
            ' Each group is handled on its own; the common frame, the Unit lists and the header
            ' lists are rebuilt for every group.
            For Each fg_i As FrameGroup In FG
                'only set the related assemblies on drawing windows that pass through the loadwindow function
                'if the WID is in the frame group, but doesn't go through loadwindow, don't worry about it
                If fg_i.WIDs.Count > 1 Then ' we only need to do fake assemblies if we are combining two or more windows together
                    ' Becomes True when any window of the group is the very same object as a
                    ' window in Common.Windows, since Is compares references. Exit For leaves only
                    ' the inner loop, so the outer loop keeps running, but the flag never returns
                    ' to False.
                    Dim passedCommonLoadWindow As Boolean = False
                    For Each pWID As AWindow In fg_i.WIDs
                        For Each cWID As AWindow In Common.Windows
                            If pWID Is cWID Then
                                passedCommonLoadWindow = True
                                Exit For
                            End If
                        Next
                    Next
                    ' A group none of whose windows are in Common.Windows is skipped entirely,
                    ' including the final marking and filtering of its windows.
                    If passedCommonLoadWindow Then
                        ' CommonFrameBOM is the top-level BOM that holds a "Frame" child, and
                        ' CommonFrameAssembly_New is that child. The unit-frame headers are merged
                        ' onto the child, and the Unit-level headers onto the parent.
                        Dim CommonFrameBOM As MultilevelBom = Nothing
                        Dim CommonFrameAssembly_New As MultilevelBom = Nothing
                        ' Windows are scanned in group order, and the first top-level BOM with a
                        ' "Frame" child wins. Any BOM scanned before that which has no "Frame" but
                        ' has a "Screen" child sends its window to AFilterUnitBOMAssemblies here,
                        ' before any copying starts.
                        For Each pWID As AWindow In fg_i.WIDs
                            For Each pFGBOM_i As MultilevelBom In pWID.MultiLevelBOM
                                If pFGBOM_i.Item("Frame") IsNot Nothing Then
                                    CommonFrameBOM = pFGBOM_i
                                    CommonFrameAssembly_New = pFGBOM_i.Item("Frame")
                                    Exit For
                                ElseIf pFGBOM_i.Item("Screen") IsNot Nothing Then
                                    AFilterUnitBOMAssemblies(pWID)
                                End If
                            Next
                            ' Stops at the first window that supplied a frame, so later windows
                            ' never reach the Screen branch above.
                            If CommonFrameBOM IsNot Nothing Then Exit For
                        Next

                        ' Both variables are assigned at the same step, so this checks only that
                        ' some window had a "Frame" child. If none did, no Unit is built and the
                        ' merge block is skipped, but the final marking of empty BOMs still runs.
                        If CommonFrameBOM IsNot Nothing And CommonFrameAssembly_New IsNot Nothing Then 'if one of them doesn't have a frame assembly = we can't do anything so just bail
                            For Each pWID As AWindow In fg_i.WIDs
                                ' Repeats the membership test per window. Only windows that are
                                ' also in Common.Windows get Units, while the group's other
                                ' windows are left as they are until the final loop.
                                Dim passedCommonLoadWindow_Inner As Boolean = False
                                For Each cWID As AWindow In Common.Windows
                                    If cWID Is pWID Then
                                        passedCommonLoadWindow_Inner = True
                                        Exit For
                                    End If
                                Next

                                If passedCommonLoadWindow_Inner Then

                                    '---------------------------------------------
                                    'NEW CODE
                                    '---------------------------------------------
                                    For Each pFGBOM_i As MultilevelBom In pWID.MultiLevelBOM
                                        ' The Unit container is a copy of each top-level BOM. Its
                                        ' Unit Location ID, read just below, is the key that
                                        ' decides which children move into this Unit.
                                        Dim newFGOM As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, pFGBOM_i, False, False)
                                        ' Later loops tell Units apart from other children of the
                                        ' common frame only by the "Unit " prefix. For example, a
                                        ' VisualIndicator of "B" gives "Unit B".
                                        newFGOM.Name = "Unit " & pWID.VisualIndicator

                                        'loop through and move anything that needs to go into the newFGOM
                                        For Each pFGBOMAsm_i As MultilevelBom In pFGBOM_i
                                            ' A child whose Unit Location ID equals the Unit's is
                                            ' copied whole, with its sub-assemblies and parts,
                                            ' under the Unit, and the source child is marked.
                                            ' Example: with Unit ID "7", a child with "7" moves,
                                            ' while a child with "8" goes on to the Frame check or
                                            ' stays unchanged.
                                            If GetInstructionValues(newFGOM.Instructions.Item("Unit Location ID")) = GetInstructionValues(pFGBOMAsm_i.Instructions.Item("Unit Location ID")) Then
                                                ' The copy is attached to the Unit first, and only
                                                ' then is it filled from the original by
                                                ' CopyAllSubAssembliesWithParts.
                                                Dim newFrame As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, pFGBOMAsm_i, True, True)
                                                pFGBOMAsm_i.Instructions.Add(newWrongAssemblyInst)
                                                newFGOM.Add(newFrame)
                                                ' The source still holds its children at this point
                                                ' because marking only added an instruction to it,
                                                ' so the sub-assembly copy reads complete data.
                                                CopyAllSubAssembliesWithParts(pFGBOMAsm_i, newFrame, True)

                                            ElseIf pFGBOMAsm_i.Name = "Frame" Then
                                                ' Reference check against the common frame assembly.
                                                ' Any other Frame is copied whole
                                                ' into this Unit and marked. Its children
                                                ' that belong to this Unit go directly under the
                                                ' Unit, and the rest stay inside the copied frame.
                                                ' For the common frame, only matching children move,
                                                ' and the Frame itself is neither copied nor marked.
                                                If pFGBOMAsm_i IsNot CommonFrameAssembly_New Then
                                                    ' The copied non-common frame goes under the Unit as
                                                    ' a container for those of its children that belong
                                                    ' to other Units, so they stay nested in a frame
                                                    ' inside this Unit.
                                                    Dim newCommonFrameBOMFrame As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, pFGBOMAsm_i, True, True)
                                                    pFGBOMAsm_i.Instructions.Add(newWrongAssemblyInst)
                                                    Dim newRealUnitFrame As MultilevelBom
                                                    newFGOM.Add(newCommonFrameBOMFrame)
                                                    ' Every child of the non-common frame is copied and
                                                    ' its source marked, whichever parent receives the
                                                    ' copy.
                                                    For Each tmpFrame As MultilevelBom In pFGBOMAsm_i
                                                        newRealUnitFrame = CopyBOMAssemblies(New MultilevelBom, tmpFrame, True, True)
                                                        If GetInstructionValues(newFGOM.Instructions.Item("Unit Location ID")) = GetInstructionValues(tmpFrame.Instructions.Item("Unit Location ID")) Then
                                                            newFGOM.Add(newRealUnitFrame)
                                                        Else
                                                            newCommonFrameBOMFrame.Add(newRealUnitFrame)
                                                        End If
                                                        tmpFrame.Instructions.Add(newWrongAssemblyInst)
                                                        CopyAllSubAssembliesWithParts(tmpFrame, newRealUnitFrame, True)
                                                    Next
                                                Else
                                                    ' Within the common frame, only children matching
                                                    ' this Unit's ID are copied and marked. The others
                                                    ' wait for the Unit of their own window, or stay
                                                    ' unmarked if no Unit matches.
                                                    For Each tmpFrame As MultilevelBom In pFGBOMAsm_i
                                                        If GetInstructionValues(newFGOM.Instructions.Item("Unit Location ID")) = GetInstructionValues(tmpFrame.Instructions.Item("Unit Location ID")) Then
                                                            Dim newFrame As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, tmpFrame, True, True)
                                                            newFGOM.Add(newFrame)
                                                            tmpFrame.Instructions.Add(newWrongAssemblyInst)
                                                            CopyAllSubAssembliesWithParts(tmpFrame, newFrame, True)
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        Next


                                        'Must be done after we get all the parts so we can set the Frame Designation to the new assembly Frame Number and Subrame Number correctly
                                        If pWID.QuestionGroups.Item("Unit") IsNot Nothing AndAlso pWID.QuestionGroups.Item("Unit").Questions.Item("Frame Designation") IsNot Nothing Then
                                            ' The answer is expected in "frame.subframe" form; a
                                            ' value without a dot adds neither a Frame Number nor
                                            ' a Subframe Number instruction.
                                            Dim userWrittenFrameDactyl As String = pWID.QuestionGroups.Item("Unit").Questions.Item("Frame Designation").CurrentStringValue
                                            If userWrittenFrameDactyl.Contains(".") Then
                                                ' Example: "2.1" gives "Frame 2" and "Subframe 1".
                                                ' For "2.1.3" only the first two pieces are used,
                                                ' and ".5" gives "Frame " with an empty number and
                                                ' "Subframe 5".
                                                Dim frameDesignation As String = "Frame " & Split(userWrittenFrameDactyl, ".")(0)
                                                AddNewAssembyInstruction(newFGOM, "Frame Number", frameDesignation)
                                                Dim subframeDesignation As String = "Subframe " & Split(userWrittenFrameDactyl, ".")(1)
                                                AddNewAssembyInstruction(newFGOM, "Subframe Number", subframeDesignation)
                                            End If
                                        End If

                                        ' Every Unit becomes a direct child of the common frame
                                        ' assembly, appended after its existing children. This
                                        ' includes the Unit built from the BOM that holds the
                                        ' common frame itself.
                                        CommonFrameAssembly_New.Add(newFGOM)
                                    Next

                                    'Delete everything from the original Common Frame
                                    AFilterUnitBOMAssemblies(pWID)
                                    '------------------------------------------
                                    'END NEW CODE
                                    '------------------------------------------
                                End If

                            Next
                        End If

                        If CommonFrameAssembly_New IsNot Nothing Then

                            'Loop through and move all non-unit assemblies associated with a Unit to that Unit
                            Dim tmpAsm As MultilevelBom
                            ' Pairs each non-Unit child with every Unit that has the same Unit
                            ' Location ID. If two Units share an ID, each gets its own copy, and
                            ' the source gets the mark once per match.
                            For Each tmpAsm In CommonFrameAssembly_New
                                ' Units are recognised only by the "Unit " name prefix, so a
                                ' non-Unit child named that way would be handled as a Unit here
                                ' and in every later loop.
                                If tmpAsm.Name.StartsWith("Unit ") = False Then
                                    For Each tmpAsmU As MultilevelBom In CommonFrameAssembly_New
                                        If tmpAsmU.Name.StartsWith("Unit ") Then
                                            If GetInstructionValues(tmpAsmU.Instructions.Item("Unit Location ID")) = GetInstructionValues(tmpAsm.Instructions.Item("Unit Location ID")) Then
                                                Dim tmpAsmU_New As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, tmpAsm, True, True)

                                                tmpAsmU.Add(tmpAsmU_New)
                                                tmpAsm.Instructions.Add(newWrongAssemblyInst)
                                                CopyAllSubAssembliesWithParts(tmpAsm, tmpAsmU_New, True)
                                            End If
                                        End If
                                    Next
                                End If
                            Next

                            'Set instructions for the Common Frame Assembly
                            Const CommonFrameAssemblyPrefix As String = "BOM_CommonFrame_"
                            ' Matches names that begin with four digits, one uppercase letter and
                            ' " - ", for example "1002M - Sash". Such headers are skipped during
                            ' both merges and are pruned from Units at the end.
                            Dim FrameAssmblyRegex As Regex = New Regex("^[0-9][0-9][0-9][0-9][A-Z][ ][-][ ]")
                            ' Insertion point for the unit frames' children. It stays -1 only when
                            ' no Unit exists, and then UnitBOMs is empty, so no insertion happens.
                            Dim firstUnitIndex As Integer = -1
                            Dim UnitBOMs As New MultilevelBomList

                            ' Walks the children by index, so both firstUnitIndex and the order of
                            ' UnitBOMs follow the order in which the Units sit.
                            For z As Integer = 0 To CommonFrameAssembly_New.Count - 1
                                If CommonFrameAssembly_New.Item(z).Name.StartsWith("Unit ") Then
                                    ' This records the slot just before the first "Unit " child,
                                    ' or 0 when that Unit is at index 0. Example: if
                                    ' Units sit at 2 and 3, unit frame children are inserted
                                    ' starting at 1. A first Unit at 0 or 1 both leave this at 0.
                                    If firstUnitIndex = -1 Then
                                        firstUnitIndex = If(z > 0, z - 1, 0)
                                    End If
                                    ' Each Unit's child named "Frame" is looked up by name. A Unit
                                    ' without one contributes nothing to the merge or to the
                                    ' header combining below.
                                    Dim newUnit As MultilevelBom = CommonFrameAssembly_New.Item(z).Item("Frame")

                                    If newUnit IsNot Nothing Then
                                        UnitBOMs.Add(newUnit)
                                    End If
                                End If
                            Next

                            Dim ExtractGlassCodeInstruction_CommonFrame As MultilevelBomInstruction
                            Dim ExtractGlassCodeInstruction_Unit As MultilevelBomInstruction
                            ' Each unit frame is dissolved into the common frame assembly in the
                            ' order its Unit appears.
                            For Each pFGBOM_i As MultilevelBom In UnitBOMs
                                'Code to Update Frame Assemblies in Common Frame to view updated Unit Location ID
                                ExtractGlassCodeInstruction_CommonFrame = CommonFrameAssembly_New.Instructions.Item("Unit Location ID")
                                ExtractGlassCodeInstruction_Unit = pFGBOM_i.Instructions.Item("Unit Location ID")
                                ' The update routine is called only when both ID instructions
                                ' exist and their values differ. It receives the unit frame, the
                                ' frame's own ID value and the common frame's ID value.
                                If ExtractGlassCodeInstruction_Unit IsNot Nothing AndAlso ExtractGlassCodeInstruction_CommonFrame IsNot Nothing Then
                                    If ExtractGlassCodeInstruction_Unit.Value <> ExtractGlassCodeInstruction_CommonFrame.Value Then
                                        AddFakeUnitAssembliesToCommonFrameBOM_UpdateFakeFrameInstructions(pFGBOM_i, ExtractGlassCodeInstruction_Unit.Value, ExtractGlassCodeInstruction_CommonFrame.Value)
                                    End If
                                End If


                                ' Parts and children are added upward before the unit frame's own
                                ' collections are cleared at the end of this loop, so the clearing
                                ' has to stay after these adds.
                                CommonFrameAssembly_New.Parts.AddRange(pFGBOM_i.Parts)
                                For Each childNFGBOM As MultilevelBom In pFGBOM_i
                                    ' Children are inserted one after another from firstUnitIndex,
                                    ' which keeps advancing across all unit frames. Example: with
                                    ' children A and B and Units at 2 and 3, two inserted children
                                    ' land at 1 and 2, ahead of B, and the Units move to 4 and 5.
                                    CommonFrameAssembly_New.Insert(firstUnitIndex, childNFGBOM)
                                    firstUnitIndex += 1
                                Next

                                'Add all routings to the common frame bom 
                                For Each newRoute As Scheduling.Workstation In pFGBOM_i.Routing
                                    Dim alreadyInRouting As Boolean = False
                                    For Each oldRoute As Scheduling.Workstation In CommonFrameAssembly_New.Routing
                                        If newRoute.ID = oldRoute.ID Then
                                            alreadyInRouting = True
                                            Exit For
                                        End If
                                    Next
                                    If alreadyInRouting = False Then
                                        CommonFrameAssembly_New.Routing.Add(newRoute)
                                    End If
                                Next

                                ' The emptied unit frame stays under its Unit until the removal
                                ' loop further down.
                                pFGBOM_i.Parts.Clear()
                                pFGBOM_i.Clear()
                                pFGBOM_i.Routing.Clear()
                            Next

                            'Add Missing Common IE Headers
                            Dim AssemblyInstructions_Headers As New List(Of String)

                            ' Header names are collected from the common frame assembly first and
                            ' then from each unit frame, with each name kept once.
                            For Each tmpInst As MultilevelBomInstruction In CommonFrameAssembly_New.Instructions
                                If AssemblyInstructions_Headers.Contains(tmpInst.Name) = False Then
                                    AssemblyInstructions_Headers.Add(tmpInst.Name)
                                End If
                            Next

                            'Get the rest from units
                            For Each tmpUnitAsm As MultilevelBom In UnitBOMs
                                For Each tmpInst As MultilevelBomInstruction In tmpUnitAsm.Instructions
                                    If AssemblyInstructions_Headers.Contains(tmpInst.Name) = False Then
                                        AssemblyInstructions_Headers.Add(tmpInst.Name)
                                    End If
                                Next
                            Next

                            'Add Values
                            AssemblyInstructions_Headers.Sort()
                            ' The list was sorted just above, so headers are processed, and new
                            ' instructions appended, in alphabetical order.
                            For Each tmpHeader As String In AssemblyInstructions_Headers

                                ' Headers matching the frame pattern, any header starting with
                                ' "Leadtime", "Releasing View" and any "BOM_CommonFrame_" header
                                ' are left untouched on the common frame assembly.
                                If FrameAssmblyRegex.IsMatch(tmpHeader) Then
                                    'skip this instruction
                                ElseIf tmpHeader.StartsWith("Leadtime") Then
                                    'skip this instruction
                                ElseIf tmpHeader = "Releasing View" Then
                                    'skip this instruction
                                ElseIf tmpHeader.StartsWith(CommonFrameAssemblyPrefix) Then
                                    'skip this instruction
                                ElseIf AssemblyInstructions_Headers.Contains(CommonFrameAssemblyPrefix & tmpHeader) Then
                                    'This is a Unit Frame Instruction that has a corresponding Common Frame Intruction
                                    Dim tmpValue As String = GetInstructionValues(CommonFrameAssembly_New.Instructions.Item(CommonFrameAssemblyPrefix & tmpHeader))
                                    ' For a header X that has a "BOM_CommonFrame_X" partner, X
                                    ' takes the common frame's prefixed value, or else the first
                                    ' non-empty prefixed value found on a unit frame. If every one
                                    ' is empty, X is set to an empty string.
                                    If tmpValue = "" Then
                                        For Each tmpUnitAsm As MultilevelBom In UnitBOMs
                                            tmpValue = GetInstructionValues(tmpUnitAsm.Instructions.Item(CommonFrameAssemblyPrefix & tmpHeader))
                                            If tmpValue <> "" Then
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    ' Adds the header or overwrites it, so the common frame ends
                                    ' with exactly this value and its previous value is replaced.
                                    If CommonFrameAssembly_New.Instructions.Item(tmpHeader) Is Nothing Then
                                        CommonFrameAssembly_New.Instructions.Add(New MultilevelBomInstruction(tmpHeader, tmpValue))
                                    Else
                                        CommonFrameAssembly_New.Instructions.Item(tmpHeader).Value = tmpValue
                                    End If
                                Else

                                    'Add Values to the rest of the items. 
                                    Dim CharToUseToJoinInstructions As String = ":"
                                    ' Hinging values are joined with "-"; every other header in
                                    ' this pass is joined with ":".
                                    If tmpHeader = "Hinging" Then
                                        CharToUseToJoinInstructions = "-"
                                    End If

                                    Dim AllValuesForEachAssembly As New List(Of String)
                                    Dim ValueString As String = ""
                                    ' The common frame's own value always comes first in the list,
                                    ' followed by one value per unit frame in UnitBOMs order.
                                    ValueString = GetInstructionValues(CommonFrameAssembly_New.Instructions.Item(tmpHeader))
                                    ' Missing or empty values become "N/A", so every entry is
                                    ' non-empty and the first entry always seeds FirstValueCommon.
                                    If ValueString = "" Then
                                        ValueString = "N/A"
                                    End If
                                    AllValuesForEachAssembly.Add(ValueString)

                                    For Each tmpUnitAsm As MultilevelBom In UnitBOMs
                                        ValueString = GetInstructionValues(tmpUnitAsm.Instructions.Item(tmpHeader))
                                        If ValueString = "" Then
                                            ValueString = "N/A"
                                        End If
                                        AllValuesForEachAssembly.Add(ValueString)
                                    Next

                                    Dim AreAllValuesTheSame As Boolean = True
                                    Dim FirstValueCommon As String = ""
                                    Dim AllValuesTogether As String = ""
                                    ' Example: the values "N/A", "2" and "2" are not all equal and
                                    ' give "N/A:2:2", while "3", "3" and "3" collapse to "3"
                                    ' below.
                                    For Each tmpValue As String In AllValuesForEachAssembly
                                        If FirstValueCommon = "" Then
                                            FirstValueCommon = tmpValue
                                            AllValuesTogether = tmpValue
                                        Else
                                            ' Every later value is appended with the separator,
                                            ' whether or not it matches; only the flag records a
                                            ' mismatch.
                                            If tmpValue <> FirstValueCommon Then
                                                AreAllValuesTheSame = False
                                            End If
                                            AllValuesTogether &= CharToUseToJoinInstructions & tmpValue
                                        End If
                                    Next

                                    'If Instructions separated by "-" should not be combined, overwrite what we have done above
                                    If tmpHeader = "Hinging" Or tmpHeader.StartsWith("Box ") Or tmpHeader.StartsWith("Call ") Then
                                        ' Hinging and headers starting with "Box " or "Call "
                                        ' always keep the joined form, so Hinging values "N/A",
                                        ' "L" and "L" stay "N/A-L-L".
                                        AreAllValuesTheSame = False
                                    End If

                                    If AreAllValuesTheSame Then
                                        AllValuesTogether = FirstValueCommon
                                    End If

                                    If CommonFrameAssembly_New.Instructions.Item(tmpHeader) Is Nothing Then
                                        CommonFrameAssembly_New.Instructions.Add(New MultilevelBomInstruction(tmpHeader, AllValuesTogether))
                                    Else
                                        CommonFrameAssembly_New.Instructions.Item(tmpHeader).Value = AllValuesTogether
                                    End If

                                End If

                            Next

                            ' Each Unit still holds its emptied unit frame, and this loop takes
                            ' those frame objects out of the Units.
                            For x As Integer = 0 To CommonFrameAssembly_New.Count - 1
                                If CommonFrameAssembly_New.Item(x).Name.StartsWith("Unit ") Then
                                    For Each pFGBOM_i As MultilevelBom In UnitBOMs
                                        If CommonFrameAssembly_New.Item(x).Contains(pFGBOM_i) Then
                                            CommonFrameAssembly_New.Item(x).Remove(pFGBOM_i)
                                        End If
                                    Next
                                End If
                            Next

                            'SPOOF PERFORMANCE

                            If CommonFrameBOM IsNot Nothing Then

                                Dim pFGBOM_i As MultilevelBom

                                ' UnitList holds the Unit assemblies themselves, not their frames.
                                ' The second merge therefore works on Unit-level instructions and
                                ' writes onto CommonFrameBOM, the parent of the common frame
                                ' assembly.
                                Dim UnitList As New MultilevelBomList
                                For i As Integer = 0 To CommonFrameAssembly_New.Count - 1
                                    If CommonFrameAssembly_New.Item(i).Name.StartsWith("Unit ") Then
                                        UnitList.Add(CommonFrameAssembly_New.Item(i))
                                    End If
                                Next
                                'Add all Unit assembly headers to the Common Frame BOM

                                AssemblyInstructions_Headers.Clear()
                                ' A header enters these lists only the first time it is seen
                                ' across the Units, and only if it appears in the fixed Case lists
                                ' below.
                                Dim FilterInstructions_Headers As New List(Of String)
                                Dim OverrideInstructions_Headers As New List(Of String)

                                For Each pFGBOM_i In UnitList

                                    For Each tmpInst As MultilevelBomInstruction In pFGBOM_i.Instructions
                                        If AssemblyInstructions_Headers.Contains(tmpInst.Name) = False Then
                                            AssemblyInstructions_Headers.Add(tmpInst.Name)
                                            ' Headers outside the listed names are only merged and
                                            ' are never overridden from a single Unit.
                                            Select Case tmpInst.Name
                                                Case "Current Calculated PG Rating", "Current Calculated Positive DP Rating", "Current Calculated Negative DP Rating",
                                                     "Current Calculated Positive DP Rating (metric)", "Current Calculated Negative DP Rating (metric)",
                                                     "Current Calculated Overall PG Rating", "R&D Test No.",
                                                     "AAMA/WDMA/CSA 101/I.S.2/A440-05", "AAMA/WDMA/CSA 101/I.S.2/A440-08",
                                                     "AAMA/WDMA/CSA 101/I.S.2/A440-17 (metric)", "AAMA/WDMA/CSA 101/I.S.2/A440-11 (metric)",
                                                     "AAMA/WDMA/CSA 101/I.S.2/A440-08 (metric)", "AAMA/WDMA/CSA 101/I.S.2/A440-11",
                                                     "AAMA/WDMA/CSA 101/I.S.2/A440-17", "CSA A440 S1-09", "CSA A440 S1-17", "CSA A440 S1-19",
                                                     "ASTM E 1886/1996", "TAS 201-94", "TAS 202-94", "TAS 203-94", "Test Report No.",
                                                     "Hallmark No.", "Florida Approval No.", "Texas Dept. of Insurance No.", "Miami-Dade Approval No.",
                                                     "Approval Agency", "Water Penetration Resistance Pressure",
                                                     "Water Penetration Resistance Pressure (metric)", "Canadian Air Infiltration/Exfiltration"
                                                    ' These rating and approval headers are later
                                                    ' replaced by the values of the Unit chosen by the
                                                    ' PG and DP comparison.
                                                    FilterInstructions_Headers.Add(tmpInst.Name)
                                                Case "U-Value", "SHGC", "VT", "AL", "CR", "NFRC CPD #", "ES S Zone", "ES S/C Zone",
                                                     "ES N/C Zone", "ES N Zone", "ES Door N & N/C Zones", "ES Door All 50 States",
                                                     "Canada ER", "Canada ES", "Metric U-Value", "Metric AL", "KK NFRC Product Code",
                                                     "Door Panel Configuration", "NFRC Description"
                                                    ' These headers, and those of the next Case, are
                                                    ' later replaced by the values of the Unit chosen by
                                                    ' the U-Value, VT, SHGC and CR comparison.
                                                    OverrideInstructions_Headers.Add(tmpInst.Name)
                                                Case "Solar Heat Gain Coefficient (SHGC)", "Visible Transmittance (VT)", "Air Leakage (AL)",
                                                     "Condensation Resistance (CR)", "Energy Star Southern Zone", "Energy Star South/Central Zone",
                                                     "Energy Star North/Central Zone", "Energy Star Northern Zone",
                                                     "Energy Star Door Northern & North/Central Zones", "Energy Star Door All 50 States",
                                                     "Canada Energy Rating (ER)", "Canada Energy Star", "Metric Air Leakage (AL)"
                                                    OverrideInstructions_Headers.Add(tmpInst.Name)

                                            End Select

                                        End If
                                    Next
                                Next
                                ' Sorting fixes the order in which headers are processed and
                                ' appended.
                                AssemblyInstructions_Headers.Sort()
                                FilterInstructions_Headers.Sort()
                                OverrideInstructions_Headers.Sort()

                                ' Applies the same skip rules and joining as the first merge, but
                                ' over the Units only, with no common-frame value in front, and
                                ' writes the result onto CommonFrameBOM.
                                For Each tmpHeader As String In AssemblyInstructions_Headers

                                    If FrameAssmblyRegex.IsMatch(tmpHeader) Then
                                        'skip this instruction
                                    ElseIf tmpHeader.StartsWith("Leadtime") Then
                                        'skip this instruction
                                    ElseIf tmpHeader = "Releasing View" Then
                                        'skip this instruction
                                    ElseIf tmpHeader.StartsWith(CommonFrameAssemblyPrefix) Then
                                        'skip this instruction
                                    ElseIf AssemblyInstructions_Headers.Contains(CommonFrameAssemblyPrefix & tmpHeader) Then
                                        'This is a Unit Frame Instruction that has a corresponding Common Frame Intruction
                                        Dim tmpValue As String = ""
                                        ' The prefixed value comes from the first Unit that has a
                                        ' non-empty one; if none is found, the value is an empty
                                        ' string.
                                        For Each SpoofUnitAsm As MultilevelBom In UnitList
                                            tmpValue = GetInstructionValues(SpoofUnitAsm.Instructions.Item(CommonFrameAssemblyPrefix & tmpHeader))
                                            If tmpValue <> "" Then
                                                Exit For
                                            End If
                                        Next
                                        If CommonFrameBOM.Instructions.Item(tmpHeader) Is Nothing Then
                                            CommonFrameBOM.Instructions.Add(New MultilevelBomInstruction(tmpHeader, tmpValue))
                                        Else
                                            CommonFrameBOM.Instructions.Item(tmpHeader).Value = tmpValue
                                        End If
                                    Else

                                        'Add Values to the rest of the items. 
                                        Dim CharToUseToJoinInstructions As String = ":"
                                        If tmpHeader = "Hinging" Then
                                            CharToUseToJoinInstructions = "-"
                                        End If
                                        ' Unit Location ID is joined with "|" in this pass only;
                                        ' for example, IDs "7" and "8" give "7|8", while "7" and
                                        ' "7" collapse to "7".
                                        If tmpHeader = "Unit Location ID" Then
                                            CharToUseToJoinInstructions = "|"
                                        End If

                                        Dim AllValuesForEachAssembly As New List(Of String)
                                        Dim tmpValue As String = ""
                                        For Each SpoofUnitAsm As MultilevelBom In UnitList
                                            tmpValue = GetInstructionValues(SpoofUnitAsm.Instructions.Item(tmpHeader))
                                            If tmpValue = "" Then
                                                tmpValue = "N/A"
                                            End If
                                            AllValuesForEachAssembly.Add(tmpValue)
                                        Next

                                        ' These merged values are written first, so the two
                                        ' override passes below can still replace or remove the
                                        ' listed headers.
                                        Dim AreAllValuesTheSame As Boolean = True
                                        Dim FirstValueCommon As String = ""
                                        Dim AllValuesTogether As String = ""
                                        For Each tmpUnitValue As String In AllValuesForEachAssembly
                                            If FirstValueCommon = "" Then
                                                FirstValueCommon = tmpUnitValue
                                                AllValuesTogether = tmpUnitValue
                                            Else
                                                If tmpUnitValue <> FirstValueCommon Then
                                                    AreAllValuesTheSame = False
                                                End If
                                                AllValuesTogether &= CharToUseToJoinInstructions & tmpUnitValue
                                            End If
                                        Next

                                        'If Instructions separated by "-" should not be combined, overwrite what we have done above
                                        If tmpHeader = "Hinging" Or tmpHeader.StartsWith("Box ") Or tmpHeader.StartsWith("Call ") Then
                                            AreAllValuesTheSame = False
                                        End If

                                        If AreAllValuesTheSame Then
                                            AllValuesTogether = FirstValueCommon
                                        End If

                                        If CommonFrameBOM.Instructions.Item(tmpHeader) Is Nothing Then
                                            CommonFrameBOM.Instructions.Add(New MultilevelBomInstruction(tmpHeader, AllValuesTogether))
                                        Else
                                            CommonFrameBOM.Instructions.Item(tmpHeader).Value = AllValuesTogether
                                        End If

                                    End If

                                Next

                                ' Keeps the Unit with the lower "Current Calculated PG Rating",
                                ' breaking ties by Positive DP and then Negative DP rating, where
                                ' lower again wins. A comparison happens only while the kept
                                ' Unit's value is above zero, so a kept Unit reading 0 is never
                                ' replaced. Example: PG values 50, 35 and 50 keep the second Unit.
                                Dim selectedUnit As MultilevelBom = Nothing
                                For Each pFGBOM_i In UnitList
                                    ' The first Unit starts as the kept one, and each later Unit
                                    ' is compared against whichever Unit is kept at that point.
                                    If selectedUnit Is Nothing Then
                                        selectedUnit = pFGBOM_i
                                    Else
                                        Dim strongestUnit_Value_Performance As Single = 0
                                        Dim thisUnit_Value_Performance As Single = 0

                                        strongestUnit_Value_Performance = GetInstructionValues_Numeric(selectedUnit.Instructions.Item("Current Calculated PG Rating"))
                                        If strongestUnit_Value_Performance > 0 Then
                                            thisUnit_Value_Performance = GetInstructionValues_Numeric(pFGBOM_i.Instructions.Item("Current Calculated PG Rating"))
                                            If thisUnit_Value_Performance < strongestUnit_Value_Performance Then
                                                selectedUnit = pFGBOM_i
                                            ElseIf thisUnit_Value_Performance = strongestUnit_Value_Performance Then
                                                strongestUnit_Value_Performance = GetInstructionValues_Numeric(selectedUnit.Instructions.Item("Current Calculated Positive DP Rating"))
                                                If strongestUnit_Value_Performance > 0 Then
                                                    thisUnit_Value_Performance = GetInstructionValues_Numeric(pFGBOM_i.Instructions.Item("Current Calculated Positive DP Rating"))
                                                    If thisUnit_Value_Performance < strongestUnit_Value_Performance Then
                                                        selectedUnit = pFGBOM_i
                                                    ElseIf thisUnit_Value_Performance = strongestUnit_Value_Performance Then
                                                        strongestUnit_Value_Performance = GetInstructionValues_Numeric(selectedUnit.Instructions.Item("Current Calculated Negative DP Rating"))
                                                        If strongestUnit_Value_Performance > 0 Then
                                                            thisUnit_Value_Performance = GetInstructionValues_Numeric(pFGBOM_i.Instructions.Item("Current Calculated Negative DP Rating"))
                                                            If thisUnit_Value_Performance < strongestUnit_Value_Performance Then
                                                                selectedUnit = pFGBOM_i
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                                ' For each filter header, the kept Unit's value replaces
                                ' CommonFrameBOM's. If the kept Unit lacks the header,
                                ' CommonFrameBOM's instruction is removed even though another Unit
                                ' had it.
                                If selectedUnit IsNot Nothing Then
                                    For Each tmpHeader_Performance As String In FilterInstructions_Headers
                                        If selectedUnit.Instructions.Item(tmpHeader_Performance) Is Nothing Then
                                            If CommonFrameBOM.Instructions.Item(tmpHeader_Performance) IsNot Nothing Then
                                                CommonFrameBOM.Instructions.Remove(CommonFrameBOM.Instructions.Item(tmpHeader_Performance))
                                            End If
                                        Else
                                            If CommonFrameBOM.Instructions.Item(tmpHeader_Performance) Is Nothing Then
                                                CommonFrameBOM.Instructions.Add(New MultilevelBomInstruction(tmpHeader_Performance, selectedUnit.Instructions.Item(tmpHeader_Performance).Value))
                                            Else
                                                CommonFrameBOM.Instructions.Item(tmpHeader_Performance).Value = selectedUnit.Instructions.Item(tmpHeader_Performance).Value
                                            End If
                                        End If
                                    Next
                                End If

                                ' Second pick, for the energy headers: a higher U-Value wins, with
                                ' ties going to the lower VT, then the higher SHGC, then the lower
                                ' CR. Example: U-Values of 0.30, 0.28 and 0.32 keep the first Unit
                                ' and then switch to the third, since 0.32 exceeds 0.30.
                                selectedUnit = Nothing
                                For Each pFGBOM_i In UnitList
                                    If selectedUnit Is Nothing Then
                                        selectedUnit = pFGBOM_i
                                    Else
                                        Dim strongestUnit_Value_Efficiency As Single = 0
                                        Dim thisUnit_Value_Efficiency As Single = 0 ' we dont need to initialize it... it's just to silence the compiler warning

                                        strongestUnit_Value_Efficiency = GetInstructionValues_Numeric(selectedUnit.Instructions.Item("U-Value"))
                                        If strongestUnit_Value_Efficiency > 0 Then
                                            thisUnit_Value_Efficiency = GetInstructionValues_Numeric(pFGBOM_i.Instructions.Item("U-Value"))
                                            ' A Unit reading 0 also replaces the kept one whenever
                                            ' the kept value is above zero, and the same rule
                                            ' applies to SHGC further in.
                                            If thisUnit_Value_Efficiency > strongestUnit_Value_Efficiency Or thisUnit_Value_Efficiency = 0 Then
                                                selectedUnit = pFGBOM_i
                                            ElseIf thisUnit_Value_Efficiency = strongestUnit_Value_Efficiency Then
                                                strongestUnit_Value_Efficiency = GetInstructionValues_Numeric(selectedUnit.Instructions.Item("VT"))
                                                If strongestUnit_Value_Efficiency > 0 Then
                                                    thisUnit_Value_Efficiency = GetInstructionValues_Numeric(pFGBOM_i.Instructions.Item("VT"))
                                                    If thisUnit_Value_Efficiency < strongestUnit_Value_Efficiency Then
                                                        selectedUnit = pFGBOM_i
                                                    ElseIf thisUnit_Value_Efficiency = strongestUnit_Value_Efficiency Then
                                                        strongestUnit_Value_Efficiency = GetInstructionValues_Numeric(selectedUnit.Instructions.Item("SHGC"))
                                                        If strongestUnit_Value_Efficiency > 0 Then
                                                            thisUnit_Value_Efficiency = GetInstructionValues_Numeric(pFGBOM_i.Instructions.Item("SHGC"))
                                                            If thisUnit_Value_Efficiency > strongestUnit_Value_Efficiency Or thisUnit_Value_Efficiency = 0 Then
                                                                selectedUnit = pFGBOM_i
                                                            ElseIf thisUnit_Value_Efficiency = strongestUnit_Value_Efficiency Then
                                                                strongestUnit_Value_Efficiency = GetInstructionValues_Numeric(selectedUnit.Instructions.Item("CR"))
                                                                If strongestUnit_Value_Efficiency > 0 Then
                                                                    thisUnit_Value_Efficiency = GetInstructionValues_Numeric(pFGBOM_i.Instructions.Item("CR"))
                                                                    If thisUnit_Value_Efficiency < strongestUnit_Value_Efficiency Then
                                                                        selectedUnit = pFGBOM_i
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                                ' Applies the same replace-or-remove rule as the rating headers,
                                ' this time to the energy header list.
                                If selectedUnit IsNot Nothing Then
                                    For Each tmpHeader_Efficiency As String In OverrideInstructions_Headers
                                        If selectedUnit.Instructions.Item(tmpHeader_Efficiency) Is Nothing Then
                                            If CommonFrameBOM.Instructions.Item(tmpHeader_Efficiency) IsNot Nothing Then
                                                CommonFrameBOM.Instructions.Remove(CommonFrameBOM.Instructions.Item(tmpHeader_Efficiency))
                                            End If
                                        Else
                                            If CommonFrameBOM.Instructions.Item(tmpHeader_Efficiency) Is Nothing Then
                                                CommonFrameBOM.Instructions.Add(New MultilevelBomInstruction(tmpHeader_Efficiency, selectedUnit.Instructions.Item(tmpHeader_Efficiency).Value))
                                            Else
                                                CommonFrameBOM.Instructions.Item(tmpHeader_Efficiency).Value = selectedUnit.Instructions.Item(tmpHeader_Efficiency).Value
                                            End If
                                        End If
                                    Next
                                End If
                            End If

                            'Add route codes and lead time instructions to each Unit
                            For Each unitAsm As MultilevelBom In CommonFrameAssembly_New
                                ' Runs over every Unit child of the common frame assembly,
                                ' including the Units created for each top-level BOM.
                                If unitAsm.Name.StartsWith("Unit ") Then
                                    Dim unitRouting As ArrayList = unitAsm.Routing
                                    ' The vinyl flag is checked before the production line, so a
                                    ' vinyl window always gets the first route-code set, whatever
                                    ' the line string says.
                                    If IsVinyl Then
                                        BOM_AddRouteCodes(unitRouting, "Manawa Windows", 1000177, 0, 0)
                                    ElseIf ProductionLine = "Radius and Direct Set Assembly" Then
                                        BOM_AddRouteCodes(unitRouting, "Bradedor Radius and Direct Set Assembly", 89, 0, 0)
                                    Else
                                        BOM_AddRouteCodes(unitRouting, "Bradedor Casement Assembly", 115, 0, 0)
                                    End If

                                    ' The workstation name follows the same three-way choice and
                                    ' is passed to the library's lead-time routine together with
                                    ' the Unit.
                                    Dim assemblyWorkstation As String = ""
                                    If IsVinyl Then
                                        assemblyWorkstation = "Manawa Final Assembly"
                                    ElseIf ProductionLine = "Radius and Direct Set Assembly" Then
                                        assemblyWorkstation = "Radius and Direct Set Assembly"
                                    Else
                                        assemblyWorkstation = "Bradedor Casement Assembly"
                                    End If
                                    ' Called before the pruning loop, so every instruction present
                                    ' after this call is considered for pruning.
                                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddLeadTimeRoutingInstructionsToAssemblies", Common, Common.Windows.Item(0), unitAsm, assemblyWorkstation)

                                    ' Iterates from the last index down, so removing an entry does
                                    ' not shift the indexes still to be visited.
                                    For instIndex As Integer = unitAsm.Instructions.Count - 1 To 0 Step -1
                                        If FrameAssmblyRegex.IsMatch(unitAsm.Instructions.Item(instIndex).Name) Then
                                            ' The first five characters of a matching name decide
                                            ' its fate. For example, "1006M - ..." stays on the
                                            ' Unit, while any other prefix is removed.
                                            Select Case Left(unitAsm.Instructions.Item(instIndex).Name, 5)
                                                Case "1002M", "1006M", "1007M"
                                                    'these instructions stay on the unit
                                                Case Else
                                                    RemovePartInstruction(unitAsm.Instructions, unitAsm.Instructions.Item(instIndex).Name)
                                            End Select
                                        End If
                                    Next
                                End If
                            Next
                        End If

                        ' Runs for every window in the group, including windows not in
                        ' Common.Windows and groups where no frame was found. Any top-level BOM
                        ' left with no children gets the shared mark before its window is passed
                        ' to AFilterUnitBOMAssemblies.
                        For Each WID As AWindow In fg_i.WIDs
                            For Each bom As MultilevelBom In WID.MultiLevelBOM
                                If bom.Count = 0 Then
                                    bom.Instructions.Add(newWrongAssemblyInst)
                                End If
                            Next
                            AFilterUnitBOMAssemblies(WID)
                        Next

                    End If
                End If
            Next
        End If
    End Sub


#End Region
End Class
