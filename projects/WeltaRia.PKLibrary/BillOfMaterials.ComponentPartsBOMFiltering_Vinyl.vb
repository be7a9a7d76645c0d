' Builds a loose component-parts kit for a unit whose Unit Type answer is "Component Part Kit". It
' gathers matching parts from the shared and per-window multilevel BOM trees into one new
' MultilevelBom. The requested part comes from the first window's Unit answers (part name, part
' type, which piece). Candidates are matched through their five "Component Part Name"
' instructions, with extra piece, radius and glazing-bead rules at sub-assembly level, while
' source assemblies are tagged with one shared RemoveAssembly instruction object. The kit then
' gets optional custom or placeholder parts, kit-quantity scaling, paint routing, product
' sequence, work center and route codes, and is attached only when the first window's first BOM is
' named "Unit".
Imports System.Collections
Imports TormeVex
Imports TormeVex.Scheduling
Imports WeltaRia
Imports WeltaRia.VSAPKLibrary
Imports TormeVex.DataAccess
Imports ZALDETIA.Data.DataInterface
Imports TormeVex.Scheduling.Sequencing
Partial Public Class BillOfMaterials
        Inherits GeneratedScript_BillOfMaterials
''' <summary>
''' Expects Common.Windows to hold at least one window, since every answer and the series are read
''' from Common.Windows(0). The sub mull group found for that window drives the sub-window fallback
''' and part of the marking near the end. Nothing changes unless Unit Type equals "Component Part
''' Kit". The method also returns early, before touching any BOM, for the casing, extension jamb and
''' PDL Kit part types.
''' </summary>
Private Sub ComponentPartsBOMFiltering_Vinyl(ByVal Common As WeltaRia.AVSACommon)

        '*******************************************************************
        'Get Unit Type for filtering other Loose components
        '*******************************************************************
        Dim SpecificComponentPartsKitType As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type")
        ' Loop variable for the shared top-level assemblies in Common.MultiLevelBOM; declared here
        ' and reused by the For Each in the Case Else branch.
        Dim myBom As MultilevelBom
        '*******************************************************************
        '*******************************************************************
        '*******************************************************************

        '*******************************************************************
        '**********************************************************
        Dim smg As MullHelpers.SubMullGroup
        ' The sub mull group that contains the first window; its WIDs list is scanned for a
        ' sub-window that carries component part settings when the first window has none.
        smg = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        Dim IsPrimaryWindowExist As Boolean
        ' Reference comparison with Is, so this is True only when the group's first window is the
        ' very same object as Common.Windows(0), not merely an equal one. The inverse test,
        ' written out directly, guards an extra marking pass near the end.
        IsPrimaryWindowExist = smg.WIDs(0) Is Common.Windows(0)

        Dim Series As String
        ' Cached series name used to choose route codes at the end; the product sequence and
        ' Forgent glazing checks read Common.Windows(0).SeriesName directly instead.
        Series = Common.Windows(0).SeriesName

        ' Becomes True when a part inside a shared sub-assembly matches, or when a scanned window
        ' leaves the kit holding any parts. While it stays False, the fallback that marks every
        ' shared top assembly for removal and the special-order placeholder part can both apply.
        Dim IsAssemblyInstructionSet As Boolean = False
        ' Everything below runs only for this exact Unit Type answer; any other value, including
        ' an empty one, leaves every BOM as it was.
        If SpecificComponentPartsKitType = "Component Part Kit" Then
            ' The kit sub-assembly that collects every matched part. It is created up front so all
            ' the scans can add to it, but it only joins a BOM tree in the attachment step near
            ' the end.
            Dim ComponentPartsKitSUBU As New MultilevelBom("Loose Component Parts", 1)
            ' Keeps the raw Component Part answer before it can be replaced or suffixed, so the
            ' glazing-bead rules can still switch on the bead choice, such as "Bead for Top Sash".
            Dim Bead As String
            With ComponentPartsKitSUBU
                ' Temporary description; it is replaced by "Loose Component Parts" in the
                ' finishing step.
                .Description = "Component Parts"
            End With
            '*******************************************************************
            'Generate common, reusable assembly level and part level  instructions for SUBU and add to appropriate components
            '*******************************************************************
            Dim removeAssemblyInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
            ' ComponentPartName ends up as the exact text compared against each part's Component
            ' Part Name instructions; ComponentPartType selects the branch and ComponentWhichPiece
            ' narrows which pieces are taken.
            Dim ComponentPartName As String
            Dim ComponentPartType As String
            Dim ComponentWhichPiece As String
            ' All three answers come from the first window's Unit question group; sub-windows are
            ' consulted only for the type, and only when it is still empty.
            ComponentPartName = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Component Part")
            ComponentPartType = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Component Part Type")
            ' An empty Component Part Type falls back to the Replacement Component Part Type
            ' answer; if that is empty too, the sub-window scan below gets a chance to supply it.
            If ComponentPartType = "" Then
                ComponentPartType = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Replacement Component Part Type")
            End If
            ComponentWhichPiece = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Which Piece")

            'For sub windows getting Component settings
            If ComponentPartType.Length = 0 Then
                ' Takes the first window in the sub mull group, in WIDs order, that
                ' CC_IsSubUnitIncludedComponentParts accepts and that has a non-empty Component
                ' Part Type; accepted windows with an empty answer are skipped. If none qualifies,
                ' the type stays empty and the Case Else path runs with it.
                Dim w As AWindow
                For Each w In smg.WIDs
                    If CC_IsSubUnitIncludedComponentParts(w) = True Then
                        ComponentPartType = GetQuestionCurrentBackEndValue(w, "Unit", "Component Part Type")
                        If ComponentPartType.Length > 0 Then
                            Exit For
                        End If
                    End If
                Next
            End If
            '*********************************

            Bead = ComponentPartName
            ' With no specific name, or the catch-all bead choice, the part type itself becomes
            ' the match text. Example: name "" with type "Glazing Bead" gives "Glazing Bead"; a
            ' named part such as "Sash Stop" is kept as is.
            If ComponentPartName = "" Or ComponentPartName = "Bead for All" Then
                ComponentPartName = ComponentPartType
            End If

            ' A specific bead choice gets the piece appended with a hyphen. Example: name "Bead
            ' for Sash", type "Glazing Bead", piece "Left" gives "Bead for Sash-Left". Bead still
            ' holds "Bead for Sash", which the bead Select Case below relies on.
            If ComponentPartType = "Glazing Bead" And Bead <> "" And Bead <> "Bead for All" Then
                ComponentPartName = ComponentPartName & "-" & ComponentWhichPiece
            End If
            If ComponentPartType = "Exterior Casing/Accessories" Or ComponentPartType = "Interior Casing/Accessories" Or ComponentPartType = "Extension Jambs" Then
                ComponentPartName = ComponentPartName & "-" & ComponentWhichPiece
            End If
            '************************************************************************

            Dim SUBUFound As Boolean = False
            ' Only the Case Else branch does any work; the three casing-style types and PDL Kit
            ' leave at once, so for them no kit is built and no RemoveAssembly mark is placed.
            Select Case ComponentPartType
                Case "Exterior Casing/Accessories", "Interior Casing/Accessories", "Extension Jambs"
                    Exit Sub
                Case "PDL Kit"
                    Exit Sub
                Case Else
                    'Determine if part is not a specified component part or a radius piece BUT also is an extension jamb.  In that case add that part to kit also
                    For Each myBom In Common.MultiLevelBOM
                        Dim PartFound As Boolean = False
                        ' A part matches when any of its five Component Part Name instructions
                        ' exists and equals ComponentPartName. And binds tighter than Or, so each
                        ' IsNot Nothing guard pairs with its own comparison, and a missing
                        ' instruction only fails that one test.
                        For Each PartA As MultilevelBomPart In myBom.Parts
                            '*********************************************************
                            If PartA.Instructions("Component Part Name") IsNot Nothing AndAlso PartA.Instructions("Component Part Name").Value = ComponentPartName _
                                Or PartA.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartA.Instructions("Component Part Name 2").Value = ComponentPartName _
                                Or PartA.Instructions("Component Part Name 3") IsNot Nothing AndAlso PartA.Instructions("Component Part Name 3").Value = ComponentPartName _
                                Or PartA.Instructions("Component Part Name 4") IsNot Nothing AndAlso PartA.Instructions("Component Part Name 4").Value = ComponentPartName _
                                Or PartA.Instructions("Component Part Name 5") IsNot Nothing AndAlso PartA.Instructions("Component Part Name 5").Value = ComponentPartName Then
                                ComponentPartsKitSUBU.Parts.Add(PartA)
                                PartFound = True
                            Else
                                ' Fallback for parts not matched by name. When the assembly is
                                ' named after the part type, or is the interior casing assembly
                                ' while the type is Extension Jambs, and the piece answer is
                                ' "Radius Piece Only", any part carrying a Radius instruction is
                                ' taken. Example: type "Glazing Bead", assembly "Glazing Bead",
                                ' part with Radius: added.
                                If (myBom.Name = ComponentPartType Or (myBom.Name = "Interior Casing/Accessories" And ComponentPartType = "Extension Jambs")) _
                                    And ComponentWhichPiece = "Radius Piece Only" And PartA.Instructions("Radius") IsNot Nothing Then
                                    ComponentPartsKitSUBU.Parts.Add(PartA)
                                    PartFound = True
                                End If
                            End If
                        Next

                        ' Iterating a MultilevelBom yields its child sub-assemblies. Matches here
                        ' also set IsAssemblyInstructionSet, which the top-level matches above do
                        ' not.
                        For Each SubMyBom As MultilevelBom In myBom
                            For Each PartB As MultilevelBomPart In SubMyBom.Parts
                                '*********************************************************
                                If PartB.Instructions("Component Part Name") IsNot Nothing AndAlso PartB.Instructions("Component Part Name").Value = ComponentPartName _
                                    Or PartB.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 2").Value = ComponentPartName _
                                    Or PartB.Instructions("Component Part Name 3") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 3").Value = ComponentPartName _
                                    Or PartB.Instructions("Component Part Name 4") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 4").Value = ComponentPartName _
                                    Or PartB.Instructions("Component Part Name 5") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 5").Value = ComponentPartName Then
                                    ComponentPartsKitSUBU.Parts.Add(PartB)
                                    IsAssemblyInstructionSet = True
                                    PartFound = True
                                End If
                            Next
                            ' Every child sub-assembly is marked with the shared RemoveAssembly
                            ' instruction whether or not anything matched in it. The same
                            ' instruction object is added everywhere, so all marks carry one name
                            ' and value.
                            SubMyBom.Instructions.Add(removeAssemblyInstruction)
                        Next
                        ' In this pass the parent window assembly is not marked for removal;
                        ' instead its production line is relabelled as loose. Every other assembly
                        ' is marked, and the ones that supplied a part hand their routing and
                        ' assembly instructions to the kit.
                        If myBom.Name <> "Parent Window Assembly Instructions" Then
                            myBom.Instructions.Add(removeAssemblyInstruction)
                            If PartFound Then
                                ' SUBUFound records that at least one shared assembly contributed;
                                ' later it adds the loose sub-assemblies route and triggers
                                ' marking every window's top assemblies.
                                SUBUFound = True
                                ' Workstations are appended in each assembly's routing order, so
                                ' the kit inherits the routes of all contributing assemblies one
                                ' after another.
                                For Each FirstRoutingWorkcenter As Workstation In myBom.Routing
                                    ComponentPartsKitSUBU.Routing.Add(FirstRoutingWorkcenter)
                                Next
                                For Each AsmInstruction As MultilevelBomInstruction In myBom.Instructions
                                    ' An instruction is copied only when the kit has none of that
                                    ' name yet, so the first contributing assembly wins on
                                    ' duplicate names. RemoveAssembly is excluded because it was
                                    ' added to this assembly just above and must not travel into
                                    ' the kit.
                                    If ComponentPartsKitSUBU.Instructions(AsmInstruction.Name) Is Nothing AndAlso AsmInstruction.Name <> "RemoveAssembly" Then
                                        ComponentPartsKitSUBU.Instructions.Add(AsmInstruction)
                                    End If
                                Next
                            End If
                        Else
                            ' Example: with type "Glazing Bead" the production line becomes "Loose
                            ' Glazing Bead", and the shipping schedule instruction, when present,
                            ' is set to that same text. Nothing changes if the parent assembly has
                            ' no Production Line instruction.
                            If myBom.Instructions("Production Line") IsNot Nothing Then
                                myBom.Instructions("Production Line").Value = "Loose " & ComponentPartType
                                If myBom.Instructions("1025M - Shipping Schedule") IsNot Nothing Then
                                    myBom.Instructions("1025M - Shipping Schedule").Value = myBom.Instructions("Production Line").Value
                                End If
                            End If
                        End If


                        '*********************************************************

                        If ComponentPartType = "Exterior Casing/Accessories" Or ComponentPartType = "Interior Casing/Accessories" Or ComponentPartType = "Extension Jambs" Then
                            If IsPrimaryWindowExist = False Then
                                For Each CommonW As WeltaRia.AWindow In Common.Windows
                                    For Each SUBU As MultilevelBom In CommonW.MultiLevelBOM
                                        SUBU.Instructions.Add(removeAssemblyInstruction)
                                        AddAssembyInstructionToAllSubassemblies(SUBU, removeAssemblyInstruction)
                                    Next
                                    For Each SUBU As MultilevelBom In Common.MultiLevelBOM
                                        SUBU.Instructions.Add(removeAssemblyInstruction)
                                        AddAssembyInstructionToAllSubassemblies(SUBU, removeAssemblyInstruction)
                                    Next
                                Next
                                Exit Sub
                            End If


                        End If


                    Next



                    ' Second pass, over each window's own BOM tree. After the loop this flag holds
                    ' only the result for the last window checked, and that value feeds the
                    ' fallback test further down.
                    Dim IsSubUnitExist As Boolean
                    IsSubUnitExist = False
                    ' Each window is checked on its own: a window that includes component parts is
                    ' scanned, and any other window with a BOM only has its first assembly marked.
                    For i As Integer = 0 To Common.Windows.Count - 1
                        IsSubUnitExist = CC_IsSubUnitIncludedComponentParts(Common.Windows(i))
                        If IsSubUnitExist Then
                            ' For a window that includes component parts, three levels are
                            ' scanned: the window's top assemblies by exact name, their
                            ' sub-assemblies with the piece and glazing-bead rules, and the
                            ' sub-assemblies below those by exact name again.
                            For Each PartLevelMultilevelBom As MultilevelBom In Common.Windows(i).MultiLevelBOM
                                For Each PartB As MultilevelBomPart In PartLevelMultilevelBom.Parts
                                    '*********************************************************
                                    If PartB.Instructions("Component Part Name") IsNot Nothing AndAlso PartB.Instructions("Component Part Name").Value = ComponentPartName _
                                        Or PartB.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 2").Value = ComponentPartName _
                                        Or PartB.Instructions("Component Part Name 3") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 3").Value = ComponentPartName _
                                        Or PartB.Instructions("Component Part Name 4") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 4").Value = ComponentPartName _
                                        Or PartB.Instructions("Component Part Name 5") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 5").Value = ComponentPartName Then
                                        ' Window top-level parts match by exact name only and set
                                        ' no flag here; the kit count check after the loop covers
                                        ' them.
                                        ComponentPartsKitSUBU.Parts.Add(PartB)
                                    End If
                                Next

                                For Each SubMyBom As MultilevelBom In PartLevelMultilevelBom
                                    ' Sub-assembly name kept for the glazing-bead cases, which
                                    ' pick sash or panel assemblies by substrings of it.
                                    Dim strSubAssemblyName As String = SubMyBom.Name
                                    For Each PartB As MultilevelBomPart In SubMyBom.Parts
                                        '*********************************************************
                                        If PartB.Instructions("Component Part Name") IsNot Nothing AndAlso PartB.Instructions("Component Part Name").Value = ComponentPartName _
                                            Or PartB.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 2").Value = ComponentPartName _
                                            Or PartB.Instructions("Component Part Name 3") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 3").Value = ComponentPartName _
                                            Or PartB.Instructions("Component Part Name 4") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 4").Value = ComponentPartName _
                                            Or PartB.Instructions("Component Part Name 5") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 5").Value = ComponentPartName Then
                                            ' For a name match, Balance Cover and Sash Stop parts
                                            ' are taken outright only when the piece is "Complete
                                            ' Set"; any other part, or one without the first name
                                            ' instruction, is taken directly. Otherwise the
                                            ' description must mention the requested side.
                                            ' Example: a Sash Stop with piece "Head" fails the
                                            ' first test and is kept only if its description
                                            ' contains "Head" or "Top".
                                            If PartB.Instructions("Component Part Name") Is Nothing OrElse ((PartB.Instructions("Component Part Name").Value = "Balance Cover" Or PartB.Instructions("Component Part Name").Value = "Sash Stop") And ComponentWhichPiece <> "Complete Set") = False Then
                                                ComponentPartsKitSUBU.Parts.Add(PartB)
                                            Else
                                                ' Balance covers offer only Left and Right; any
                                                ' other piece answer adds no balance cover part.
                                                If PartB.Instructions("Component Part Name").Value = "Balance Cover" And ComponentWhichPiece <> "Complete Set" Then
                                                    If ComponentWhichPiece = "Left" And PartB.Description.Contains("Left") = True Then
                                                        ComponentPartsKitSUBU.Parts.Add(PartB)
                                                    End If
                                                    If ComponentWhichPiece = "Right" And PartB.Description.Contains("Right") = True Then
                                                        ComponentPartsKitSUBU.Parts.Add(PartB)
                                                    End If
                                                ElseIf PartB.Instructions("Component Part Name").Value = "Sash Stop" And ComponentWhichPiece <> "Complete Set" Then
                                                    If ComponentWhichPiece = "Left" And PartB.Description.Contains("Left") = True Then
                                                        ComponentPartsKitSUBU.Parts.Add(PartB)
                                                    End If
                                                    If ComponentWhichPiece = "Right" And PartB.Description.Contains("Right") = True Then
                                                        ComponentPartsKitSUBU.Parts.Add(PartB)
                                                    End If
                                                    ' Head accepts descriptions containing either "Head"
                                                    ' or "Top"; Sill needs "Sill". String.Contains is an
                                                    ' ordinal, case-sensitive match, so the
                                                    ' description's casing matters.
                                                    If ComponentWhichPiece = "Head" And (PartB.Description.Contains("Head") = True Or PartB.Description.Contains("Top") = True) Then
                                                        ComponentPartsKitSUBU.Parts.Add(PartB)
                                                    End If
                                                    If ComponentWhichPiece = "Sill" And PartB.Description.Contains("Sill") = True Then
                                                        ComponentPartsKitSUBU.Parts.Add(PartB)
                                                    End If
                                                End If
                                            End If

                                        Else
                                            ' Parts that did not match by name can still join
                                            ' through their description: a glazing bead part, when
                                            ' the type is Glazing Bead and a bead choice was
                                            ' given, is filtered by the sash or panel that the
                                            ' bead choice names.
                                            If PartB.Description.Contains("Glazing Bead") = True And ComponentPartType = "Glazing Bead" And Bead <> "" Then
                                                ' Each case first restricts the sub-assembly by
                                                ' name; then "Complete Set" takes every bead part
                                                ' there, while any other piece keeps only parts
                                                ' whose Component Part Name or Component Part Name 2
                                                ' contains the piece text. Example: bead "Bead for
                                                ' Top Sash", sub-assembly "Top Sash", piece "Head",
                                                ' a part named "Glazing Bead Head": added.
                                                Select Case Bead
                                                    ' The catch-all bead choice takes every glazing bead
                                                    ' part found, with no sub-assembly or piece filter.
                                                    Case "Bead for All"
                                                        ComponentPartsKitSUBU.Parts.Add(PartB)

                                                    ' Sash and stationary panel beads are not limited by
                                                    ' sub-assembly name; only the piece filter applies.
                                                    Case "Bead for Sash", "Bead for Stationary Panel"

                                                        'If the Component Part Name contains  'Exact kit to add what is found in the Component Part Name
                                                        If ComponentWhichPiece = "Complete Set" Then
                                                            ComponentPartsKitSUBU.Parts.Add(PartB)
                                                        Else
                                                            If (PartB.Instructions("Component Part Name") IsNot Nothing AndAlso PartB.Instructions("Component Part Name").Value.Contains(ComponentWhichPiece)) _
                                                          Or (PartB.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 2").Value.Contains(ComponentWhichPiece)) Then
                                                                ComponentPartsKitSUBU.Parts.Add(PartB)
                                                            End If
                                                        End If

                                                    ' Sash-specific bead choices only look inside
                                                    ' sub-assemblies whose name contains the matching
                                                    ' word: "Top", "Bottom", "Left", "Right" or "Center"
                                                    ' in the cases that follow.
                                                    Case "Bead for Top Sash"
                                                        If strSubAssemblyName.Contains("Top") = True Then
                                                            'If the Component Part Name contains  'Exact kit to add what is found in the Component Part Name
                                                            If ComponentWhichPiece = "Complete Set" Then
                                                                ComponentPartsKitSUBU.Parts.Add(PartB)
                                                            Else
                                                                If (PartB.Instructions("Component Part Name") IsNot Nothing AndAlso PartB.Instructions("Component Part Name").Value.Contains(ComponentWhichPiece)) _
                                                              Or (PartB.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 2").Value.Contains(ComponentWhichPiece)) Then
                                                                    ComponentPartsKitSUBU.Parts.Add(PartB)
                                                                End If
                                                            End If

                                                        End If
                                                    Case "Bead for Bottom Sash"
                                                        If strSubAssemblyName.Contains("Bottom") = True Then
                                                            'If the Component Part Name contains  'Exact kit to add what is found in the Component Part Name
                                                            If ComponentWhichPiece = "Complete Set" Then
                                                                ComponentPartsKitSUBU.Parts.Add(PartB)
                                                            Else
                                                                If (PartB.Instructions("Component Part Name") IsNot Nothing AndAlso PartB.Instructions("Component Part Name").Value.Contains(ComponentWhichPiece)) _
                                                              Or (PartB.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 2").Value.Contains(ComponentWhichPiece)) Then
                                                                    ComponentPartsKitSUBU.Parts.Add(PartB)
                                                                End If
                                                            End If
                                                        End If
                                                    Case "Bead for Left Sash"
                                                        If strSubAssemblyName.Contains("Left") = True Then
                                                            'If the Component Part Name contains  'Exact kit to add what is found in the Component Part Name
                                                            If ComponentWhichPiece = "Complete Set" Then
                                                                ComponentPartsKitSUBU.Parts.Add(PartB)
                                                            Else
                                                                If (PartB.Instructions("Component Part Name") IsNot Nothing AndAlso PartB.Instructions("Component Part Name").Value.Contains(ComponentWhichPiece)) _
                                                              Or (PartB.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 2").Value.Contains(ComponentWhichPiece)) Then
                                                                    ComponentPartsKitSUBU.Parts.Add(PartB)
                                                                End If
                                                            End If
                                                        End If
                                                    Case "Bead for Right Sash"
                                                        If strSubAssemblyName.Contains("Right") = True Then
                                                            'If the Component Part Name contains  'Exact kit to add what is found in the Component Part Name
                                                            If ComponentWhichPiece = "Complete Set" Then
                                                                ComponentPartsKitSUBU.Parts.Add(PartB)
                                                            Else
                                                                If (PartB.Instructions("Component Part Name") IsNot Nothing AndAlso PartB.Instructions("Component Part Name").Value.Contains(ComponentWhichPiece)) _
                                                              Or (PartB.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 2").Value.Contains(ComponentWhichPiece)) Then
                                                                    ComponentPartsKitSUBU.Parts.Add(PartB)
                                                                End If
                                                            End If
                                                        End If
                                                    Case "Bead for Center Sash"
                                                        If strSubAssemblyName.Contains("Center") = True Then
                                                            'If the Component Part Name contains  'Exact kit to add what is found in the Component Part Name
                                                            If ComponentWhichPiece = "Complete Set" Then
                                                                ComponentPartsKitSUBU.Parts.Add(PartB)
                                                            Else
                                                                If (PartB.Instructions("Component Part Name") IsNot Nothing AndAlso PartB.Instructions("Component Part Name").Value.Contains(ComponentWhichPiece)) _
                                                              Or (PartB.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 2").Value.Contains(ComponentWhichPiece)) Then
                                                                    ComponentPartsKitSUBU.Parts.Add(PartB)
                                                                End If
                                                            End If
                                                        End If
                                                    ' All direct-set bead choices look only in
                                                    ' sub-assemblies whose name contains "Frame".
                                                    Case "Bead for Direct Set", "Bead for Top (Direct Set)", "Bead for Right (Direct Set)", "Bead for Center (Direct Set)"
                                                        If strSubAssemblyName.Contains("Frame") = True Then
                                                            'If the Component Part Name contains  'Exact kit to add what is found in the Component Part Name
                                                            If ComponentWhichPiece = "Complete Set" Then
                                                                ComponentPartsKitSUBU.Parts.Add(PartB)
                                                            Else
                                                                If (PartB.Instructions("Component Part Name") IsNot Nothing AndAlso PartB.Instructions("Component Part Name").Value.Contains(ComponentWhichPiece)) _
                                                              Or (PartB.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 2").Value.Contains(ComponentWhichPiece)) Then
                                                                    ComponentPartsKitSUBU.Parts.Add(PartB)
                                                                End If
                                                            End If
                                                        End If
                                                    Case "Bead for Left Panel"
                                                        ' Left panel accepts names with "Left" or "Panel 1"
                                                        ' but not one that also contains "Center", so
                                                        ' center-left assemblies are left to their own case;
                                                        ' right panel below follows the same pattern with
                                                        ' "Right" or "Panel 2".
                                                        If (strSubAssemblyName.Contains("Left") = True Or strSubAssemblyName.Contains("Panel 1") = True) And strSubAssemblyName.Contains("Center") = False Then
                                                            'If the Component Part Name contains  'Exact kit to add what is found in the Component Part Name
                                                            If ComponentWhichPiece = "Complete Set" Then
                                                                ComponentPartsKitSUBU.Parts.Add(PartB)
                                                            Else
                                                                If (PartB.Instructions("Component Part Name") IsNot Nothing AndAlso PartB.Instructions("Component Part Name").Value.Contains(ComponentWhichPiece)) _
                                                              Or (PartB.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 2").Value.Contains(ComponentWhichPiece)) Then
                                                                    ComponentPartsKitSUBU.Parts.Add(PartB)
                                                                End If
                                                            End If
                                                        End If
                                                    Case "Bead for Right Panel"
                                                        If (strSubAssemblyName.Contains("Right") = True Or strSubAssemblyName.Contains("Panel 2") = True) And strSubAssemblyName.Contains("Center") = False Then
                                                            'If the Component Part Name contains  'Exact kit to add what is found in the Component Part Name
                                                            If ComponentWhichPiece = "Complete Set" Then
                                                                ComponentPartsKitSUBU.Parts.Add(PartB)
                                                            Else
                                                                If (PartB.Instructions("Component Part Name") IsNot Nothing AndAlso PartB.Instructions("Component Part Name").Value.Contains(ComponentWhichPiece)) _
                                                              Or (PartB.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 2").Value.Contains(ComponentWhichPiece)) Then
                                                                    ComponentPartsKitSUBU.Parts.Add(PartB)
                                                                End If
                                                            End If
                                                        End If
                                                    Case "Bead for Center Panel"
                                                        ' Center panel is located by "Panel 3" alone.
                                                        If strSubAssemblyName.Contains("Panel 3") = True Then
                                                            'If the Component Part Name contains  'Exact kit to add what is found in the Component Part Name
                                                            If ComponentWhichPiece = "Complete Set" Then
                                                                ComponentPartsKitSUBU.Parts.Add(PartB)
                                                            Else
                                                                If (PartB.Instructions("Component Part Name") IsNot Nothing AndAlso PartB.Instructions("Component Part Name").Value.Contains(ComponentWhichPiece)) _
                                                              Or (PartB.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 2").Value.Contains(ComponentWhichPiece)) Then
                                                                    ComponentPartsKitSUBU.Parts.Add(PartB)
                                                                End If
                                                            End If
                                                        End If
                                                    Case "Bead for Center Left Panel"
                                                        ' And is evaluated before Or, so this reads (Left
                                                        ' and Center) or "Panel 3". A sub-assembly named
                                                        ' with "Panel 3" therefore matches here as well as
                                                        ' for Bead for Center Panel.
                                                        If strSubAssemblyName.Contains("Left") = True And strSubAssemblyName.Contains("Center") = True Or strSubAssemblyName.Contains("Panel 3") = True Then
                                                            'If the Component Part Name contains  'Exact kit to add what is found in the Component Part Name
                                                            If ComponentWhichPiece = "Complete Set" Then
                                                                ComponentPartsKitSUBU.Parts.Add(PartB)
                                                            Else
                                                                If (PartB.Instructions("Component Part Name") IsNot Nothing AndAlso PartB.Instructions("Component Part Name").Value.Contains(ComponentWhichPiece)) _
                                                              Or (PartB.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 2").Value.Contains(ComponentWhichPiece)) Then
                                                                    ComponentPartsKitSUBU.Parts.Add(PartB)
                                                                End If
                                                            End If
                                                        End If
                                                    Case "Bead for Center Right Panel"
                                                        ' Same grouping as the center-left case: (Right and
                                                        ' Center) or "Panel 4".
                                                        If strSubAssemblyName.Contains("Right") = True And strSubAssemblyName.Contains("Center") = True Or strSubAssemblyName.Contains("Panel 4") = True Then
                                                            'If the Component Part Name contains  'Exact kit to add what is found in the Component Part Name
                                                            If ComponentWhichPiece = "Complete Set" Then
                                                                ComponentPartsKitSUBU.Parts.Add(PartB)
                                                            Else
                                                                If (PartB.Instructions("Component Part Name") IsNot Nothing AndAlso PartB.Instructions("Component Part Name").Value.Contains(ComponentWhichPiece)) _
                                                              Or (PartB.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartB.Instructions("Component Part Name 2").Value.Contains(ComponentWhichPiece)) Then
                                                                    ComponentPartsKitSUBU.Parts.Add(PartB)
                                                                End If
                                                            End If
                                                        End If

                                                End Select

                                            ElseIf (PartB.Description.Contains("Glazing Bead") = True And ComponentPartType = "Glazing Bead" And ComponentWhichPiece = "Radius Piece Only" And PartB.Instructions("Radius") IsNot Nothing) Then
                                                ComponentPartsKitSUBU.Parts.Add(PartB)
                                            ElseIf Common.Windows(0).SeriesName = "Forgent Series" And (PartB.Description.Contains("Glazing Bead") = True Or PartB.Description.Contains("Stops")) Then
                                                If ComponentPartType = "Glazing Bead" Then
                                                    ComponentPartsKitSUBU.Parts.Add(PartB)
                                                End If

                                            End If
                                            '*********************************************************
                                        End If

                                    Next

                                    ' Third level: sub-assemblies of the sub-assembly are matched
                                    ' by exact name only, with no piece filter.
                                    For Each RoutingBom As MultilevelBom In SubMyBom
                                        For Each PartC As MultilevelBomPart In RoutingBom.Parts
                                            '*********************************************************
                                            If PartC.Instructions("Component Part Name") IsNot Nothing AndAlso PartC.Instructions("Component Part Name").Value = ComponentPartName _
                                                Or PartC.Instructions("Component Part Name 2") IsNot Nothing AndAlso PartC.Instructions("Component Part Name 2").Value = ComponentPartName _
                                                Or PartC.Instructions("Component Part Name 3") IsNot Nothing AndAlso PartC.Instructions("Component Part Name 3").Value = ComponentPartName _
                                                Or PartC.Instructions("Component Part Name 4") IsNot Nothing AndAlso PartC.Instructions("Component Part Name 4").Value = ComponentPartName _
                                                Or PartC.Instructions("Component Part Name 5") IsNot Nothing AndAlso PartC.Instructions("Component Part Name 5").Value = ComponentPartName Then
                                                ComponentPartsKitSUBU.Parts.Add(PartC)
                                            End If
                                        Next
                                        ' Marked for removal whether or not a part was taken from
                                        ' it.
                                        RoutingBom.Instructions.Add(removeAssemblyInstruction)
                                    Next

                                    ' The sub-assembly is marked whether or not any of its parts
                                    ' were taken; the window's top assemblies themselves are not
                                    ' marked in this branch.
                                    SubMyBom.Instructions.Add(removeAssemblyInstruction)
                                Next


                            Next
                            ' Counts every part now in the kit, including those from the
                            ' shared-BOM pass, so a kit filled earlier also sets the flag here.
                            If ComponentPartsKitSUBU.Parts.Count > 0 Then
                                IsAssemblyInstructionSet = True
                            End If
                        Else
                            'Adding RemoveSubAssembly instructions in the Unit Level, if the window has any component part irrespective of its component part type
                            If (Common.Windows(i).MultiLevelBOM.Count > 0) And IsSubUnitExist = False Then
                                ' A window that does not include component parts has only its
                                ' first top assembly marked, and that assembly is passed with the
                                ' same instruction to AddAssembyInstructionToAllSubassemblies. A
                                ' window with no BOM is skipped.
                                Common.Windows(i).MultiLevelBOM(0).Instructions.Add(removeAssemblyInstruction)
                                AddAssembyInstructionToAllSubassemblies(Common.Windows(i).MultiLevelBOM(0), removeAssemblyInstruction)
                            End If
                        End If

                    Next


                    ' Uses the last window's IsSubUnitExist value. When nothing matched at
                    ' sub-assembly level and the kit stayed empty, every shared top assembly is
                    ' marked and handed to the same helper.
                    If Not IsAssemblyInstructionSet And Not IsSubUnitExist Then
                        'Adding RemoveSubAssembly instructions in the Unit Level, if the window doesn't have any component part irrespective of its component part type
                        For Each Result As MultilevelBom In Common.MultiLevelBOM
                            Result.Instructions.Add(removeAssemblyInstruction)
                            AddAssembyInstructionToAllSubassemblies(Result, removeAssemblyInstruction)
                        Next
                    End If


                    '****************************************************************

                    If Common.Windows(0).QuestionGroups("Unit") IsNot Nothing Then
                        ' A free-form part number is used only when the question exists, is
                        ' visible and has text. Its description and part type come from two
                        ' sibling questions under the same three checks, and stay empty strings
                        ' otherwise.
                        If Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Part Number (If Available)") IsNot Nothing Then
                            If CBool(Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Part Number (If Available)").Visible) Then
                                If Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Part Number (If Available)").CurrentStringValue.Length > 0 Then
                                    Dim sPartName As String = Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Part Number (If Available)").CurrentStringValue
                                    Dim PartDesc As String = ""
                                    If Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Description (Required)") IsNot Nothing Then
                                        If CBool(Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Description (Required)").Visible) Then
                                            If Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Description (Required)").CurrentStringValue.Length > 0 Then
                                                PartDesc = Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Description (Required)").CurrentStringValue
                                            End If
                                        End If
                                    End If
                                    Dim OtherPartType As String = ""

                                    If Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Type of Part") IsNot Nothing Then
                                        If CBool(Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Type of Part").Visible) Then
                                            If Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Type of Part").CurrentStringValue.Length > 0 Then
                                                OtherPartType = Common.Windows(0).QuestionGroups("Unit").Questions("Other Component Type of Part").CurrentStringValue
                                            End If
                                        End If
                                    End If
                                    ' The custom part starts at quantity 1 and carries the unit's
                                    ' part type and piece answers, so it is scaled by Kit Quantity
                                    ' like any found part.
                                    Dim becSpecialPart As New TormeVex.MultilevelBomPart(sPartName, 1)
                                    becSpecialPart.Description = PartDesc

                                    AddNewPartInstruction(becSpecialPart, "Quantity", 1)
                                    AddNewPartInstruction(becSpecialPart, "Part Type", OtherPartType)
                                    AddNewPartInstruction(becSpecialPart, "Component Part Type", ComponentPartType)
                                    AddNewPartInstruction(becSpecialPart, "Which Piece", ComponentWhichPiece)
                                    ComponentPartsKitSUBU.Parts.Add(becSpecialPart)


                                End If
                            End If
                        End If
                    End If
                    '****************************************************************
                    If (ComponentPartsKitSUBU.Parts.Count = 0) And (IsAssemblyInstructionSet = False) Then
                        ' Placeholder used only when the kit is still empty and no sub-assembly
                        ' match was recorded. It runs after the custom part step, so an entered
                        ' custom part number keeps it out. The requested name goes into Part Type,
                        ' and the part is flagged as special order with a fixed ID.
                        Dim becSpecialPart As New TormeVex.MultilevelBomPart("Special Order Component Part", 1)
                        becSpecialPart.ID = "CustomSpecialOrderPart"
                        becSpecialPart.SpecialOrder = True
                        AddNewPartInstruction(becSpecialPart, "Quantity", 1)
                        AddNewPartInstruction(becSpecialPart, "Part Type", ComponentPartName)
                        AddNewPartInstruction(becSpecialPart, "Component Part Type", ComponentPartType)
                        AddNewPartInstruction(becSpecialPart, "Which Piece", ComponentWhichPiece)
                        ComponentPartsKitSUBU.Parts.Add(becSpecialPart)
                    End If

                    '****************************************************************
                    'Check for quantity
                    '****************************************************************
                    Dim dKitQuantity As Single = 1
                    ' dKitQuantity starts at 1 but is applied only inside this block, so without a
                    ' Unit group or Kit Quantity question no part is scaled.
                    If Common.Windows(0).QuestionGroups("Unit") IsNot Nothing Then
                        If Common.Windows(0).QuestionGroups("Unit").Questions("Kit Quantity") IsNot Nothing Then
                            dKitQuantity = Common.Windows(0).QuestionGroups("Unit").Questions("Kit Quantity").CurrentFloatValue
                            Dim dOrderedQuantity As Single
                            For Each SUBPN As MultilevelBomPart In ComponentPartsKitSUBU.Parts
                                If SUBPN.Instructions("Quantity") IsNot Nothing Then
                                    If IsNumeric(SUBPN.Instructions("Quantity").Value) Then
                                        ' Each numeric Quantity is multiplied by Kit Quantity and
                                        ' written back as text, mirrored into EDI Quantity when
                                        ' present, and the part Value is scaled too. Example:
                                        ' Quantity "2" with Kit Quantity 3 gives "6" in both
                                        ' instructions. A part without a numeric Quantity keeps
                                        ' its instructions and Value unchanged.
                                        dOrderedQuantity = CDbl(SUBPN.Instructions("Quantity").Value) * dKitQuantity
                                        SUBPN.Instructions("Quantity").Value = CStr(dOrderedQuantity)
                                        If SUBPN.Instructions("EDI Quantity") IsNot Nothing Then
                                            SUBPN.Instructions("EDI Quantity").Value = CStr(dOrderedQuantity)
                                        End If
                                        SUBPN.Value = SUBPN.Value * dKitQuantity
                                        If ComponentPartType = "Glazing Bead" Then
                                            Dim AsmInstruction As MultilevelBomInstruction
                                            For Each AsmInstruction In SUBPN.Instructions
                                                Select Case AsmInstruction.Name

                                                    ' For glazing bead kits, the first part with a real
                                                    ' exterior coating color (not "None" and not empty)
                                                    ' adds paint shop routing and three paint
                                                    ' instructions to the kit. The 1067M - Paint Label
                                                    ' check makes this happen once, so later parts with
                                                    ' other colors do not change the recorded color.
                                                    Case "Exterior Coating Color"
                                                        If AsmInstruction.Value <> "None" And AsmInstruction.Value <> "" Then
                                                            Dim RoutingList As ArrayList
                                                            RoutingList = ComponentPartsKitSUBU.Routing
                                                            If ComponentPartsKitSUBU.Instructions("1067M - Paint Label") Is Nothing Then
                                                                'Add 1067M routing to component part kit sub assembly


                                                                BOM_AddRouteCodes(RoutingList, "Manawa Paint Shop", 8)
                                                                ' These instructions go onto the kit itself, with
                                                                ' the paint color taken from the part that triggered
                                                                ' the step.
                                                                AddNewAssembyInstruction(ComponentPartsKitSUBU, "1067M - Paint Label", "Loose Glazing Bead")
                                                                AddNewAssembyInstruction(ComponentPartsKitSUBU, "Paint Shop-Color", AsmInstruction.Value)
                                                                AddNewAssembyInstruction(ComponentPartsKitSUBU, "Paint Shop-Deliver To", "Shipping")
                                                            End If

                                                        End If
                                                End Select


                                            Next

                                        End If
                                    End If
                                End If
                            Next

                        End If
                    End If

                    ' Attachment and finishing happen only when the first window's first top
                    ' assembly is named "Unit". Otherwise the kit is left unattached, although the
                    ' removal marks and quantity changes made above stay in place.
                    If Common.Windows(0).MultiLevelBOM.Count > 0 AndAlso Common.Windows(0).MultiLevelBOM(0).Name = "Unit" Then
                        'Add Component Part Kit to Unit Level Assembly
                        '******************************************************************************
                        '******************************************************************************
                        '******************************************************************************
                        Select Case ComponentPartType
                            Case "Exterior Casing/Accessories", "Interior Casing/Accessories", "Extension Jambs"


                                Common.MultiLevelBOM.Add(ComponentPartsKitSUBU)

                            Case Else
                                ' The kit goes under the first top assembly of the first window
                                ' that includes component parts and has a BOM; Exit For keeps it
                                ' to one parent. If no window qualifies, the kit is not attached,
                                ' yet the finishing steps below still run on it.
                                For Each w As WeltaRia.AWindow In Common.Windows

                                    If CC_IsSubUnitIncludedComponentParts(w) = True And w.MultiLevelBOM.Count > 0 Then
                                        w.MultiLevelBOM(0).Add(ComponentPartsKitSUBU)

                                        Exit For
                                    End If

                                Next
                        End Select

                        '******************************************************************************
                        '******************************************************************************
                        '******************************************************************************
                        ComponentPartsKitSUBU.Description = "Loose Component Parts"
                        ' The kit's own value is fixed at 1; Kit Quantity was already applied to
                        ' each part instead.
                        ComponentPartsKitSUBU.Value = 1
                        AddNewAssembyInstruction(ComponentPartsKitSUBU, "Assembly Description", "Loose Component Parts")



                        ' Product sequence depends on the series; any other series keeps an empty
                        ' value. This one instruction object may be added to the kit, the window's
                        ' Unit assembly and the parent window assembly.
                        Dim ProductSequenceInstruction As New MultilevelBomInstruction("Product Sequence", "")

                        If Common.Windows(0).SeriesName = "Latitude Series" Then
                            ProductSequenceInstruction.Value = "L990 Loose Component Parts"
                        End If
                        If Common.Windows(0).SeriesName = "Windquest Series" Then
                            ProductSequenceInstruction.Value = "W995 Loose Component Parts"
                        End If
                        If Common.Windows(0).SeriesName = "Teutonic Series" Then
                            ProductSequenceInstruction.Value = "T992 Loose Component Parts"
                        End If
                        If Common.Windows(0).SeriesName = "Forgent Series" Then
                            ProductSequenceInstruction.Value = "F991 Loose Component Parts"
                        End If
                        ComponentPartsKitSUBU.Instructions.Add(ProductSequenceInstruction)
                        ' An existing Product Sequence on the Unit assembly only gets its value
                        ' overwritten; otherwise the instruction object itself is added.
                        If Common.Windows(0).MultiLevelBOM(0).Instructions("Product Sequence") IsNot Nothing Then
                            Common.Windows(0).MultiLevelBOM(0).Instructions("Product Sequence").Value = ProductSequenceInstruction.Value
                        Else
                            Common.Windows(0).MultiLevelBOM(0).Instructions.Add(ProductSequenceInstruction)
                        End If

                        ' When the Unit assembly already has a Work Center it is set to "Manawa
                        ' Loose"; if not, the instruction is added to the kit instead of the Unit
                        ' assembly.
                        If Common.Windows(0).MultiLevelBOM(0).Instructions("Work Center") IsNot Nothing Then
                            Common.Windows(0).MultiLevelBOM(0).Instructions("Work Center").Value = "Manawa Loose"
                        Else
                            AddNewAssembyInstruction(ComponentPartsKitSUBU, "Work Center", "Manawa Loose")
                        End If
                        If Common.MultiLevelBOM.Count > 0 Then
                            ' Only a parent window assembly in first position receives the
                            ' sequence, the All Product Sequences value when that instruction
                            ' exists, the category code as container type, and the Loose value
                            ' from GetLooseInstructionValueForComponentPartKits.
                            If Common.MultiLevelBOM(0).Name = "Parent Window Assembly Instructions" Then
                                If Common.MultiLevelBOM(0).Instructions("Product Sequence") IsNot Nothing Then
                                    Common.MultiLevelBOM(0).Instructions("Product Sequence").Value = ProductSequenceInstruction.Value
                                Else
                                    Common.MultiLevelBOM(0).Instructions.Add(ProductSequenceInstruction)
                                End If
                                If Common.MultiLevelBOM(0).Instructions("All Product Sequences") IsNot Nothing Then
                                    Common.MultiLevelBOM(0).Instructions("All Product Sequences").Value = ProductSequenceInstruction.Value
                                End If
                                '****************************************************************************
                                AddNewAssembyInstruction(Common.MultiLevelBOM(0), "Container Type", Common.CategoryCode)
                                Dim Looseinstruction As String = GetLooseInstructionValueForComponentPartKits(Common, Common.Windows(0))

                                AddNewAssembyInstruction(Common.MultiLevelBOM(0), "Loose", Looseinstruction)
                            End If
                        End If

                        ' When parts came from the shared BOMs, every top assembly of every window
                        ' is marked for removal and passed to
                        ' AddAssembyInstructionToAllSubassemblies with the same instruction.
                        If SUBUFound Then
                            For i As Integer = 0 To Common.Windows.Count - 1
                                For Each PartLevelMultilevelBom As MultilevelBom In Common.Windows(i).MultiLevelBOM
                                    PartLevelMultilevelBom.Instructions.Add(removeAssemblyInstruction)
                                    AddAssembyInstructionToAllSubassemblies(PartLevelMultilevelBom, removeAssemblyInstruction)
                                Next
                            Next
                            ' If the first window is not the group's first window, each window's
                            ' top assemblies and their direct children, then every shared top
                            ' assembly, receive the same RemoveAssembly object again, the children
                            ' here without the helper.
                            If smg.WIDs(0) IsNot Common.Windows(0) Then
                                For j As Integer = 0 To Common.Windows.Count - 1
                                    For Each PartLevelMultilevelBom As MultilevelBom In Common.Windows(j).MultiLevelBOM
                                        PartLevelMultilevelBom.Instructions.Add(removeAssemblyInstruction)
                                        For Each revMyBom As MultilevelBom In PartLevelMultilevelBom
                                            revMyBom.Instructions.Add(removeAssemblyInstruction)
                                        Next
                                    Next

                                Next

                                For Each PartLevelMultilevelBom As MultilevelBom In Common.MultiLevelBOM
                                    PartLevelMultilevelBom.Instructions.Add(removeAssemblyInstruction)
                                Next
                            End If

                        End If


                        Dim ActionRoutings As ArrayList
                        ActionRoutings = ComponentPartsKitSUBU.Routing
                        'Changes start for TFS Case # 2417
                        If Series <> "Teutonic Series" And Series <> "Forgent Series" Then
                            ' Series other than Teutonic and Forgent get the Manawa Loose route,
                            ' plus the loose sub-assemblies route when parts came from the shared
                            ' BOMs; those two series get Manawa Loose 2 instead. The numbers are
                            ' passed to BOM_AddRouteCodes as they stand.
                            BOM_AddRouteCodes(ActionRoutings, "Manawa Loose", 62)
                            If SUBUFound Then
                                BOM_AddRouteCodes(ActionRoutings, "Manawa Loose Sub Assemblies", 68)
                            End If

                        Else
                            BOM_AddRouteCodes(ActionRoutings, "Manawa Loose 2", 182) 'TFS Case#:2881, End
                        End If
                        ' args(3) declares four slots; the first three stay fixed, and slot 3 is
                        ' refilled with each workstation's description before every library call.
                        Dim args(3) As Object
                        args(0) = Common
                        args(1) = Common.Windows(0)
                        args(2) = ComponentPartsKitSUBU

                        Dim WS As Workstation
                        For Each WS In ActionRoutings
                            args(3) = WS.Description
                            ' Runs the library's AddLeadTimeRoutingInstructionsToAssemblies once
                            ' per workstation in the kit's routing, in routing order, with Common,
                            ' the first window, the kit and that workstation's description.
                            LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddLeadTimeRoutingInstructionsToAssemblies", args)
                        Next

                        '******************************************************
                        '* Set Warehouse location to Perpetual Inventory for parts with  
                        '*     PartTypes of "Hardware/Packaging", "Hardware Packaging" 
                        '******************************************************
                        SetWarehouseLocationsToPerpetualInternalParts(Common)
                    End If
            End Select
        End If

    End Sub

    End Class
