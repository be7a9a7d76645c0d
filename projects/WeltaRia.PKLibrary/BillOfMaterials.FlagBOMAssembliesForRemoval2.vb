' Walks a window's multilevel bill of materials recursively, marking assemblies and parts for
' removal by attaching a shared "RemoveAssembly" instruction. It also copies chosen assemblies and
' parts into a list that is later added to the unit assembly. Decisions rest on question answers
' read from the window (unit type, series, replacement item, which piece) and on "Is Subunit
' Included" instructions, some of which the method sets itself before reading them. Each call
' handles one assembly first and then recurses into its children, so a child always sees its
' parent's flags; the "Unit" level is filtered only after its whole subtree is done. A second
' function finds the assembly that directly holds a given part object, searching by reference
' through six nesting levels of each window's BOM and then of the common BOM.
#Region "Imports"
Imports System
Imports System.Xml.XPath
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic
Imports stdole
Imports WeltaRia
Imports WeltaRia.Utilities
Imports ZALDETIA.Utilities
Imports ZALDETIA.User
Imports TormeVex
Imports ZALDETIA.ClassLibrary
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.Interfaces
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.PKLibrary
Imports ZALDETIA.Templates
Imports ZALDETIA.Forms
Imports ZALDETIA.LanguageControl

#End Region

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Methods"

#Region "Overloaded Methods"

    Private Sub FlagBOMAssembliesForRemoval2(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oAssemblyListToAddToUnitAssembly As MultilevelBomList)
        ' Read only by the "Unit" branch further down, where a true value stops the unit's own
        ' parts from being flagged.
        Dim bComboViv As Boolean = CSSharedFunctions.CC_IsFenTechUnit(oWindow)
        ' One instruction object is made per call and the same instance is attached to every
        ' assembly and part flagged in this call; presence checks look it up by its name,
        ' "RemoveAssembly".
        Dim oRemoveAssemblyInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        Dim strSeries As String = oWindow.SeriesName.ToString
        ' The unit type and series picked here choose the Select Case branch below and the
        ' Teutonic screen test in the included-subunit branch. The screen override runs after the
        ' glass one, so if both stand-alone checks are true, "Screen Only" wins and the series
        ' becomes the "Component Series" answer.
        Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oWindow) Then strUnitType = "Glass Only"
        If CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(oWindow) Then
            strUnitType = "Screen Only"
            strSeries = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Series", True)
        End If

        ' A "Loose Component Parts" assembly ends the call at once, so nothing in its subtree is
        ' flagged, recursed into or filtered.
        If oAssembly.Name = "Loose Component Parts" Then
            Exit Sub
        Else

            'For Balance assembly, remove if subunit is not included.
            If oAssembly.Name = "Balance" And Not CSSharedFunctions.CC_IsSubUnitIncludedJambliner(oWindow) Then
                ' The instruction is written before the subunit test below, so the same call
                ' immediately treats this assembly as excluded.
                AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
            ElseIf oAssembly.Name = "Hardware" And Not CSSharedFunctions.CC_IsSubUnitIncludedSash(oWindow) Then
                'For Hardware assembly, remove if subunit is not included.
                AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
            ElseIf oAssembly.Name = "Hardware" Then
                ' A Hardware assembly whose sash subunit is included still takes exclusion from a
                ' parent whose name contains "Sash" and whose own "Is Subunit Included" value is
                ' "False".
                Dim oParentAssembly As TormeVex.MultilevelBom = CSSharedFunctions.BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
                ' The Nothing test is evaluated before AndAlso, so GetInstructionValues is reached
                ' only when the parent actually has the instruction.
                If oParentAssembly.Name.Contains("Sash") And (Not oParentAssembly.Instructions("Is Subunit Included") Is Nothing) AndAlso GetInstructionValues(oParentAssembly.Instructions("Is Subunit Included")) = "False" Then
                    AddNewAssembyInstruction(oAssembly, "Is Subunit Included", "False")
                End If
            End If

            'Subunits
            If oAssembly.Name <> "Unit" Then
                ' Assemblies other than "Unit" split here: an excluded subunit is flagged and may
                ' have parts salvaged into the list, while an included one may be re-added when
                ' its parent was removed.
                If GetInstructionValues(oAssembly.Instructions("Is Subunit Included")) = "False" Then
                    ' The name lookup keeps the remove flag from being attached twice to the same
                    ' assembly.
                    If (oAssembly.Instructions(oRemoveAssemblyInstruction.Name) Is Nothing) And oAssembly.Name <> "Loose Component Parts" Then
                        oAssembly.Instructions.Add(oRemoveAssemblyInstruction)

                        'This code enables an Astragal only unit to be built when a window is flagged for Field Service.
                        Dim strProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

                        ' With Field Service on and a non-empty Replacement Item, that answer
                        ' replaces the unit type for the rest of this call. For example, a
                        ' Replacement Item of "Astragal Only" sends an excluded panel into the
                        ' astragal branch even if Unit Type says otherwise.
                        Dim strReplacementItem As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True)
                        Dim bIsFieldService As Boolean = CSSharedFunctions.CC_IsFieldService(oWindow)
                        If bIsFieldService And strReplacementItem <> "" Then strUnitType = strReplacementItem

                        ' The assembly is already flagged at this point, so salvaged material
                        ' reaches the build only through the new copies placed in the list.
                        Select Case strUnitType
                            Case "Astragal Only"
                                If strProductName = "QuadSlidingDoor" Then
                                    If oAssembly.Name.Contains("Panel") AndAlso oAssembly.Instructions("Astragal Location") IsNot Nothing Then
                                        ' The copy is renamed and added to the list before any
                                        ' parts are copied into it. Only parts whose Part Type
                                        ' contains "Astragal" are copied, and each qualifying
                                        ' panel yields its own "Astragal" entry.
                                        Dim oNewMainAssembly As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, oAssembly, True, False)
                                        oNewMainAssembly.Name = "Astragal"
                                        oAssemblyListToAddToUnitAssembly.Add(oNewMainAssembly)

                                        For Each oPart As CommonLibrary.MultilevelBomPart In oAssembly.Parts
                                            If GetInstructionValues(oPart.Instructions("Part Type")).Contains("Astragal") Then
                                                Dim oNewPart As MultilevelBomPart = CopyBOMParts(New MultilevelBomPart, oPart)
                                                oNewMainAssembly.Parts.Add(oNewPart)
                                            End If
                                        Next oPart
                                    End If
                                End If
                            Case "Glass Only"
                                If strProductName = "Exterior Swinging Door" Then
                                    Dim strSashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
                                    ' Only fiberglass-sash panels are searched for the glass part.
                                    If strSashMaterial = "Fiberglass" And oAssembly.Name.Contains("Panel") Then
                                        For Each oPart As CommonLibrary.MultilevelBomPart In oAssembly.Parts
                                            Select Case oPart.ID
                                                Case Is = "DoorGlass-BradedorSupply"
                                                    ' A separate "Loose Glass" copy is made for every
                                                    ' part with this ID, so two matching parts in one
                                                    ' panel produce two entries.
                                                    Dim oNewMainAssembly As MultilevelBom = CopyBOMAssemblies(New MultilevelBom, oAssembly, True, False)
                                                    oNewMainAssembly.Name = "Loose Glass"
                                                    Dim oNewPart As MultilevelBomPart = CopyBOMParts(New MultilevelBomPart, oPart)
                                                    oNewMainAssembly.Parts.Add(oNewPart)
                                                    ' The panel is passed alongside the new copy, and
                                                    ' that helper adds the copy to the shared list.
                                                    AddAssemblyAndSubAssembliesToAssemblyList(oAssembly, oNewMainAssembly, oAssemblyListToAddToUnitAssembly)

                                            End Select
                                        Next oPart
                                    End If
                                End If
                            Case "Screen Only"
                                If strSeries = "Teutonic Series" And strProductName = "Tilt-Turn" Then
                                    Dim strScreenReceiverKit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Receiver Kit", True)
                                    ' With the frame subunit excluded, every direct part of this
                                    ' assembly is flagged, whatever the assembly's name.
                                    If Not CSSharedFunctions.CC_IsSubUnitIncludedFrame(oWindow) Then
                                        For Each oPart As MultilevelBomPart In oAssembly.Parts
                                            oPart.Instructions.Add(oRemoveAssemblyInstruction)
                                        Next
                                    End If

                                    If strScreenReceiverKit = "Yes" AndAlso oAssembly.Name = "Frame" Then
                                        For Each oSubAssembly As MultilevelBom In oAssembly
                                            If oSubAssembly.Name = "Screen Receiver" Then
                                                ' The kit is looked up by name in the shared list,
                                                ' so every "Screen Receiver" subassembly, across all
                                                ' frames visited, feeds one kit instead of creating
                                                ' a new one each time.
                                                Dim oScreenReceiverKit As MultilevelBom = oAssemblyListToAddToUnitAssembly("Screen Receiver Kit")
                                                If oScreenReceiverKit Is Nothing Then
                                                    oScreenReceiverKit = New MultilevelBom("Screen Receiver Kit", 1)
                                                    oAssemblyListToAddToUnitAssembly.Add(oScreenReceiverKit)
                                                End If
                                                For Each oPart As MultilevelBomPart In oSubAssembly.Parts
                                                    Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
                                                    ' Only "Screen Channel" and "Fastener" parts go into
                                                    ' the kit; any other part type is left out.
                                                    If strPartType.Equals("Screen Channel") Then
                                                        Dim oNewPart As MultilevelBomPart = CopyBOMParts(New MultilevelBomPart, oPart)
                                                        oScreenReceiverKit.Parts.Add(oNewPart)
                                                    ElseIf strPartType.Equals("Fastener") Then
                                                        Dim oNewPart As MultilevelBomPart = CopyBOMParts(New MultilevelBomPart, oPart)
                                                        oScreenReceiverKit.Parts.Add(oNewPart)
                                                    End If
                                                Next oPart
                                            End If 'Is screen receiver
                                        Next oSubAssembly 'in frame
                                    End If

                                    ' The kit copies were taken above, before this loop attaches
                                    ' the remove flag to the source parts and the direct
                                    ' subassemblies of a Frame or Sash.
                                    If oAssembly.Name = "Frame" Or oAssembly.Name = "Sash" Then
                                        For Each oSubassembly As MultilevelBom In oAssembly
                                            For Each oPart As MultilevelBomPart In oSubassembly.Parts
                                                oPart.Instructions.Add(oRemoveAssemblyInstruction)
                                            Next oPart
                                            ' Parts get the flag without a check, but each
                                            ' subassembly gets it only once, found by name.
                                            If oSubassembly.Instructions(oRemoveAssemblyInstruction.Name) Is Nothing Then
                                                oSubassembly.Instructions.Add(oRemoveAssemblyInstruction)
                                            End If
                                        Next oSubassembly
                                    End If
                                End If
                        End Select
                    End If
                Else
                    ' An included subunit under a flagged parent that is not "Unit" is handed to
                    ' the list helper along with the window's first top-level assembly, so it is
                    ' still built even though its parent is removed.
                    Dim oParentAssembly As TormeVex.MultilevelBom = CSSharedFunctions.BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)
                    If Not oParentAssembly.Name = "Unit" And Not oParentAssembly.Instructions(oRemoveAssemblyInstruction.Name) Is Nothing Then
                        ' Guards the index below, which needs at least one top-level assembly.
                        If Not oWindow.MultiLevelBOM Is Nothing AndAlso oWindow.MultiLevelBOM.Count > 0 Then
                            Dim oWindowParentAssembly As TormeVex.MultilevelBom = oWindow.MultiLevelBOM(0)
                            If Not oWindowParentAssembly Is Nothing Then
                                ' Teutonic screen-only units skip this re-adding; their screen
                                ' material is gathered through the Frame and Sash handling
                                ' instead.
                                If Not (strSeries = "Teutonic Series" And strUnitType = "Screen Only") Then
                                    AddAssemblyAndSubAssembliesToAssemblyList(oWindowParentAssembly, oAssembly, oAssemblyListToAddToUnitAssembly)
                                End If
                            End If
                        End If
                    End If

                    'This code enables a right or left only unit to be built.
                    Dim strPieceType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece", True)
                    ' Keeps only parts whose Description contains the chosen piece word and flags
                    ' the rest. For example, "Left" keeps "Left Jamb" and flags "Head Jamb";
                    ' "Radius Piece Only" keeps "Head" parts. Any other answer, including an empty
                    ' one, flags nothing. The match is case-sensitive.
                    For Each oPart As MultilevelBomPart In oAssembly.Parts
                        Select Case strPieceType
                            Case "Left"
                                If Not oPart.Description.Contains("Left") Then oPart.Instructions.Add(oRemoveAssemblyInstruction)
                            Case "Right"
                                If Not oPart.Description.Contains("Right") Then oPart.Instructions.Add(oRemoveAssemblyInstruction)
                            Case "Head"
                                If Not oPart.Description.Contains("Head") Then oPart.Instructions.Add(oRemoveAssemblyInstruction)
                            Case "Sill"
                                If Not oPart.Description.Contains("Sill") Then oPart.Instructions.Add(oRemoveAssemblyInstruction)
                            Case "Radius Piece Only"
                                If Not oPart.Description.Contains("Head") Then oPart.Instructions.Add(oRemoveAssemblyInstruction)
                        End Select
                    Next oPart
                End If
            ElseIf oAssembly.Name = "Unit" And Not bComboViv AndAlso Not CSSharedFunctions.CC_IsSubUnitIncludedFrame(oWindow) Then
                ' Only the unit's direct parts are flagged here; its subassemblies are handled by
                ' the recursive calls below.
                For Each oPart As MultilevelBomPart In oAssembly.Parts
                    oPart.Instructions.Add(oRemoveAssemblyInstruction)
                Next
            End If

            ' Recursion comes after this assembly's own flags are set, because a child's checks on
            ' its parent, such as the Sash test for Hardware and the removed-parent test for
            ' included subunits, depend on them.
            For Each oSubAssembly As TormeVex.MultilevelBom In oAssembly
                FlagBOMAssembliesForRemoval2(oWindow, oSubAssembly, oAssemblyListToAddToUnitAssembly)
            Next

            'This code enables an Astragal, Glass, or screen only unit to be built.
            If oAssembly.Name = "Unit" Then
                ' Runs after every call below has returned, so the filter sees all flags and list
                ' entries from the whole unit subtree.
                AFilterBOMAssemblies(oAssembly)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the assembly whose own Parts list holds this exact part object, or Nothing. Window
    ''' BOMs are searched before the common BOM, and the first match wins. Parts nested deeper than
    ''' six levels are never found.
    ''' </summary>
    Private Function GetCurrentAssemblyForPart(ByVal Common As WeltaRia.VSACommon,
                                                ByVal oWindow As WeltaRia.AWindow,
                                                ByVal oPart As TormeVex.MultilevelBomPart) _
                                                As TormeVex.MultilevelBom
        ' Stays Nothing and is returned only when no level holds the part.
        Dim oMLB As TormeVex.MultilevelBom = Nothing

        For Each oWin As WeltaRia.AWindow In Common.Windows
            For Each oBOM As TormeVex.MultilevelBom In oWin.MultiLevelBOM
                For Each oProd As TormeVex.MultilevelBomPart In oBOM.Parts
                    ' Is compares references, so a copy made by CopyBOMParts, even with identical
                    ' data, never matches the original part.
                    If oProd Is oPart Then
                        Return oBOM
                    End If
                Next

                ' Each deeper level repeats the same scan: first the level's own parts, then each
                ' child assembly, returning the innermost assembly that holds the part directly.
                For Each oUnit As TormeVex.MultilevelBom In oBOM
                    For Each oProd As TormeVex.MultilevelBomPart In oUnit.Parts
                        If oProd Is oPart Then
                            Return oUnit
                        End If
                    Next

                    For Each oPanel As TormeVex.MultilevelBom In oUnit
                        For Each oProd As TormeVex.MultilevelBomPart In oPanel.Parts
                            If oProd Is oPart Then
                                Return oPanel
                            End If
                        Next

                        For Each oSubPanel As TormeVex.MultilevelBom In oPanel
                            For Each oProd As TormeVex.MultilevelBomPart In oSubPanel.Parts
                                If oProd Is oPart Then
                                    Return oSubPanel
                                End If
                            Next
                            For Each oAssy As TormeVex.MultilevelBom In oSubPanel
                                For Each oProd As TormeVex.MultilevelBomPart In oAssy.Parts
                                    If oProd Is oPart Then
                                        Return oAssy
                                    End If
                                Next
                                For Each oSubAssy As TormeVex.MultilevelBom In oAssy
                                    For Each oProd As TormeVex.MultilevelBomPart In oSubAssy.Parts
                                        If oProd Is oPart Then
                                            Return oSubAssy
                                        End If
                                    Next
                                Next
                            Next
                        Next
                    Next
                Next
            Next
        Next


        ' The common BOM is searched only when no window's BOM holds the part, using the same
        ' six-level scan.
        For Each oBOM As TormeVex.MultilevelBom In Common.MultiLevelBOM
            For Each oProd As TormeVex.MultilevelBomPart In oBOM.Parts
                If oProd Is oPart Then
                    Return oBOM
                End If
            Next

            For Each oUnit As TormeVex.MultilevelBom In oBOM
                For Each oProd As TormeVex.MultilevelBomPart In oUnit.Parts
                    If oProd Is oPart Then
                        Return oUnit
                    End If
                Next

                For Each oPanel As TormeVex.MultilevelBom In oUnit
                    For Each oProd As TormeVex.MultilevelBomPart In oPanel.Parts
                        If oProd Is oPart Then
                            Return oPanel
                        End If
                    Next

                    For Each oSubPanel As TormeVex.MultilevelBom In oPanel
                        For Each oProd As TormeVex.MultilevelBomPart In oSubPanel.Parts
                            If oProd Is oPart Then
                                Return oSubPanel
                            End If
                        Next

                        For Each oAssy As TormeVex.MultilevelBom In oSubPanel
                            For Each oProd As TormeVex.MultilevelBomPart In oAssy.Parts
                                If oProd Is oPart Then
                                    Return oAssy
                                End If
                            Next

                            For Each oSubAssy As TormeVex.MultilevelBom In oAssy
                                For Each oProd As TormeVex.MultilevelBomPart In oSubAssy.Parts
                                    If oProd Is oPart Then
                                        Return oSubAssy
                                    End If
                                Next
                            Next
                        Next
                    Next
                Next
            Next
        Next
        ' Reached only when neither the windows nor the common BOM contain the part.
        Return oMLB
    End Function

#End Region

#End Region

End Class
