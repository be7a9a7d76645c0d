' Post-processes the multilevel bills of materials held by a VSACommon: the shared top-level BOM,
' each window's BOM, and, for one step, the additional lines of the order and of each window set's
' parent group. Each private step walks these assembly trees and does one job. It copies
' instructions from an assembly down onto selected parts, adds derived instructions such as
' "Unfinished" and "EDI"-prefixed copies, adds an express packaging route, or sets assembly names
' and descriptions from their "Assembly Description" instruction. The steps share no fields, and
' all state lives in the VSACommon BOMs they change in place. Two steps read Windows(0), so they
' expect at least one window.
Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "3.54"
    ''' <summary>
    ''' Works in two passes. First, in each top-level assembly of Common.MultiLevelBOM, parts whose
    ''' ID starts with "HeadSeatBoard" or "ExtensionJamb" get "Special Order " prefixed to their
    ''' description and inherit the assembly's instructions. Then, inside each window BOM, parts
    ''' with four exact IDs inherit the instructions of the child assembly that holds them.
    ''' </summary>
    Private Sub SpecialOrderPartInstructions(ByVal Common As VSACommon)
        Dim instructions As TormeVex.MultilevelBomInstructionList
        Dim oAssembly As TormeVex.MultilevelBom
        Dim assemblyName As String
        Dim x As Integer
        Dim part As TormeVex.MultilevelBomPart
        Dim instruction As TormeVex.MultilevelBomInstruction
        ' Only the first level of Common.MultiLevelBOM is scanned here; child assemblies of these
        ' entries are not visited.
        For x = 0 To Common.MultiLevelBOM.Count - 1
            oAssembly = Common.MultiLevelBOM(x)
            assemblyName = oAssembly.Name
           
            instructions = oAssembly.Instructions
            For Each part In oAssembly.Parts
                ' The test is a case-sensitive prefix match, so for example "HeadSeatBoard-36"
                ' qualifies but "headseatboard" does not.
                If part.ID.StartsWith("HeadSeatBoard") Or part.ID.StartsWith("ExtensionJamb") Then
                    Dim desc As String = part.Description
                    ' Nothing checks for an existing prefix, so each call to this method prepends
                    ' "Special Order " once more.
                    part.Description = "Special Order " & desc
                    For Each instruction In instructions
                        Dim instructionName As String = instruction.Name
                        Dim newInstruction As TormeVex.MultilevelBomInstruction
                        ' A lookup by name that returns Nothing means the part lacks this
                        ' instruction; only then is a copy added, so a value the part already
                        ' carries is never overwritten by the assembly's.
                        If (part.Instructions.Item(instructionName) Is Nothing) = True Then
                            ' A new instruction object is built from the name and value, rather
                            ' than the assembly's own instance being added to a second list.
                            newInstruction = New TormeVex.MultilevelBomInstruction(instructionName, instruction.Value)
                            part.Instructions.Add(newInstruction)
                        End If
                    Next
                End If
            Next
        Next
        ' This pass works one level down: for each top-level window assembly it enumerates the
        ' child assemblies and uses each child's instructions, not the parent's.
        For Each Window As WeltaRia.AWindow In Common.Windows
            For x = 0 To Window.MultiLevelBOM.Count - 1
                instructions = Window.MultiLevelBOM(x).Instructions
                For Each part In Window.MultiLevelBOM(x).Parts
                    Select Case part.ID
                        Case "DoorUnit-Engeri"
                        Case "DoorUnit - Rehau"
                    End Select
                Next
                ' Enumerating a MultilevelBom yields its child assemblies; the instructions
                ' variable set above is replaced here by each child's list.
                For Each oAssembly In Window.MultiLevelBOM(x)
                    instructions = oAssembly.Instructions
                    For Each part In oAssembly.Parts
                        ' IDs must match exactly as written, spelling included; any other part is
                        ' skipped by Continue For, which moves on to the next part.
                        Select Case part.ID
                            Case "SashAssembly-Energi"
                            Case "FrameAssembly-Energi"
                            Case "ScreenAssembly-Engeri"
                            Case "Hardware-Engeri"
                            Case Else
                                Continue For
                        End Select
                        Dim newInstruction As TormeVex.MultilevelBomInstruction
                        ' Same copy rule as the first pass: only instruction names the part does
                        ' not already carry are added.
                        For Each instruction In instructions
                            Dim instructionName As String = instruction.Name
                            If (part.Instructions.Item(instructionName) Is Nothing) = True Then
                                newInstruction = New TormeVex.MultilevelBomInstruction(instructionName, instruction.Value)
                                part.Instructions.Add(newInstruction)
                            End If
                        Next
                    Next
                Next
            Next
        Next
    End Sub
#End Region

#Region "3.53"
    ''' <summary>
    ''' Renames the top-level entries of the shared BOM from their "Assembly Description"
    ''' instruction. In window BOMs it sets descriptions at three levels instead, and also renames
    ''' the deepest level for grille or PDL bar assemblies unless the first window is vinyl.
    ''' </summary>
    Private Sub ChangeAssemblyNames(ByVal common As VSACommon)
        Dim min As Integer = 0
        Dim u As Boolean = False
        ' The vinyl test uses only the first window and applies to every window below; Windows
        ' must hold at least one entry.
        u = CSSharedFunctions.CC_IsVinyl(common.Windows(0))
        Dim oAssembly As TormeVex.MultilevelBom
        Dim assemblyName As String
        Dim newAssemblyName As Object

        For min = 0 To common.MultiLevelBOM.Count - 1 '3.39 fix

            oAssembly = common.MultiLevelBOM(min)

            assemblyName = oAssembly.Name

            ' Starting from the current name means an assembly without the instruction is assigned
            ' its own name, leaving it unchanged.
            newAssemblyName = assemblyName

            If Not oAssembly.Instructions("Assembly Description") Is Nothing Then
                newAssemblyName = oAssembly.Instructions("Assembly Description").Value
            End If

            ' An empty description value leaves the existing name in place.
            If newAssemblyName <> "" Then
                oAssembly.Name = newAssemblyName
            End If
        Next
        For Each Window As WeltaRia.AWindow In common.Windows
            Dim assemblyDesc As String = ""
            ' Windows with no BOM, or an empty one, are skipped.
            If Not Window.MultiLevelBOM Is Nothing Then
                If Window.MultiLevelBOM.Count > 0 Then
                    For min = 0 To Window.MultiLevelBOM.Count - 1
                        Dim oAssembly2 As TormeVex.MultilevelBom = Window.MultiLevelBOM(min)
                        Dim assemblyName2 As String = oAssembly2.Name
                        ' At the window's first level, a missing or empty description leaves
                        ' Description as it was.
                        If Not oAssembly2.Instructions("Assembly Description") Is Nothing Then
                            assemblyDesc = oAssembly2.Instructions("Assembly Description").Value
                        Else
                            assemblyDesc = ""
                        End If
                        If assemblyDesc <> "" Then
                            oAssembly2.Description = assemblyDesc
                        End If
                        ' The same rule applies one level down, to the child assemblies of each
                        ' first-level window assembly.
                        For Each oAssembly3 As TormeVex.MultilevelBom In Window.MultiLevelBOM(min)
                            If Not oAssembly3.Instructions("Assembly Description") Is Nothing Then
                                assemblyDesc = oAssembly3.Instructions("Assembly Description").Value
                            Else
                                assemblyDesc = ""
                            End If
                            If assemblyDesc <> "" Then
                                oAssembly3.Description = assemblyDesc
                            End If
                            ' At the third level, a missing instruction falls back to the
                            ' assembly's own Name, so a grandchild without the instruction still
                            ' gets its Name as Description.
                            For Each oAssembly4 As TormeVex.MultilevelBom In oAssembly3
                                If Not oAssembly4.Instructions("Assembly Description") Is Nothing Then
                                    assemblyDesc = oAssembly4.Instructions("Assembly Description").Value
                                ElseIf oAssembly4.Instructions("Assembly Description") Is Nothing Then
                                    assemblyDesc = oAssembly4.Name
                                End If
                                If assemblyDesc <> "" Then
                                    oAssembly4.Description = assemblyDesc
                                End If
                                ' Example: a non-vinyl grandchild named "Grille Bars" whose
                                ' instruction reads "Colonial" ends with Name and Description both
                                ' "Colonial"; for vinyl, only Description changes. Contains is
                                ' case-sensitive.
                                If ((oAssembly4.Name.Contains("Grille Bars") Or oAssembly4.Name.Contains("PDL Bars")) And Not u) Then
                                    oAssembly4.Name = assemblyDesc
                                End If
                            Next
                        Next
                    Next
                End If
            End If
        Next

    End Sub
#End Region

#Region "3.51"
    ''' <summary>
    ''' When the quote's shipping method is one of two listed IDs, adds the packaging route and
    ''' three related instructions to every top-level window assembly.
    ''' </summary>
    Private Sub AddExpressShippingRouting(ByVal Common As VSACommon)
        Dim isExpress As Boolean = False
        Dim windowObj As WeltaRia.AWindow
        Dim aRoutes As System.Collections.ArrayList
        Dim oAssembly As TormeVex.MultilevelBom

        ' Without a quote on the first window's library object there is no shipping method to
        ' test, so nothing is added.
        If Common.Windows(0).LibraryObject.Quote Is Nothing Then
            Exit Sub
        End If
        ' ToUpper makes the comparison independent of the letter case ToString produces; the
        ' listed values are written in upper case to match.
        Select Case Common.Windows(0).LibraryObject.Quote.ShippingMethodID.ToString.ToUpper
            Case "50097B38-3444-4D9D-ADF6-815B4B0282E1", _
                "BCF6435B-BCAB-427B-82E5-F8C5038B1938"
                isExpress = True
        End Select

        If isExpress = True Then
            For Each windowObj In Common.Windows
                For Each oAssembly In windowObj.MultiLevelBOM
                    aRoutes = oAssembly.Routing
                    ' The existence check keeps a repeated run from adding the route or its
                    ' instructions twice to the same assembly.
                    If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Components Packaging") = False Then
                        ' The route goes into the list returned by the assembly's Routing
                        ' property; only top-level window assemblies are handled, not their
                        ' children or the shared BOM.
                        CSSharedFunctions.BOM_AddRouteCodes(aRoutes, "Bradedor Components Packaging", 79, 0, 0.0)
                        ' These three instructions are added only together with the route.
                        Me.AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Components Packaging", 1)
                        Me.AddNewAssembyInstruction(oAssembly, "Releasing View", "2070W - Packaging")
                        Me.AddNewAssembyInstruction(oAssembly, "2070W - Packaging", "Express")
                    End If
                Next
            Next
        End If

    End Sub
#End Region
#Region "3.41"
    ''' <summary>
    ''' Applies the "Unfinished" rule to four sources of assemblies: the shared BOM, each window's
    ''' BOM, the additional lines of each window set's parent group, and the order's additional
    ''' lines.
    ''' </summary>
    Private Sub AddUnfinshedPartInstruction(ByVal Common As VSACommon)
        Dim oAssembly As TormeVex.MultilevelBom
        For Each oAssembly In Common.MultiLevelBOM
            Me.AddUnfinshedPartInstruction2(oAssembly)
        Next

        Dim oWin As WeltaRia.AWindow
        Dim oAssm As TormeVex.MultilevelBom
        For Each oWin In Common.Windows
            For Each oAssm In oWin.MultiLevelBOM
                Me.AddUnfinshedPartInstruction2(oAssm)
            Next
        Next
        Dim x As Integer
        Dim ws As WeltaRia.Windowset
        Dim oA2 As TormeVex.MultilevelBom

        ' A parent window group reached from several window sets has its additional lines visited
        ' once per set.
        For Each ws In Common.WindowSets
            For x = 0 To ws.ParentWindowGroup.AdditionalLines.Count - 1
                For Each oA2 In ws.ParentWindowGroup.AdditionalLines(x).MultiLevelBOM
                    Me.AddUnfinshedPartInstruction2(oA2)
                Next
            Next
        Next
        For x = 0 To Common.AdditionalLines.Count - 1
            For Each oAsembly As TormeVex.MultilevelBom In Common.AdditionalLines(x).MultiLevelBOM
                AddUnfinshedPartInstruction2(oAsembly)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Recursively sets an "Unfinished" instruction on the wood parts of this assembly and of all
    ''' its descendants.
    ''' </summary>
    Private Sub AddUnfinshedPartInstruction2(ByVal oAssembly As TormeVex.MultilevelBom)

        Dim part As TormeVex.MultilevelBomPart
        Dim color As String
        Dim jambFinish As String
        Dim unfinished As String
        Dim oAsm As TormeVex.MultilevelBom

        For Each part In oAssembly.Parts
            ' Only parts whose "Part Class" instruction reads "Wood Part" are marked; other parts
            ' get no "Unfinished" instruction.
            If GetInstructionValues(part.Instructions("Part Class")) = "Wood Part" Then
                unfinished = "True"
                color = GetInstructionValues(part.Instructions("Color"))
                jambFinish = GetInstructionValues(part.Instructions("Jamb Finish"))

                ' Defaults to unfinished; a real color is tested first, then a jamb finish.
                ' Example: Color "N/A" with Jamb Finish "Stained" gives "False", Color "" with
                ' Jamb Finish "Unfinished" gives "True", and Color "White" gives "False" whatever
                ' the jamb. "N/A" counts as no finish for Color but not for Jamb Finish.
                If ((color.Length > 0) And Not (color = "Unfinished") And Not (color = "N/A")) Then
                    unfinished = "False"
                ElseIf (jambFinish.Length > 0) And Not (jambFinish = "Unfinished") Then
                    unfinished = "False"
                End If
                Me.AddNewPartInstruction(part, "Unfinished", unfinished)
            End If
        Next

        ' Enumerating the assembly yields its child assemblies, so the recursion reaches every
        ' depth of the tree.
        For Each oAsm In oAssembly
            Me.AddUnfinshedPartInstruction2(oAsm)
        Next
    End Sub
#End Region

    ''' <summary>
    ''' For Frame and Sash assemblies one level below each window's top-level BOM entries, adds "EDI
    ''' "-prefixed copies of selected instructions to matching parts and to the assembly itself. For
    ''' horizontal and vertical parts, the EDI cut lengths are replaced by the rough opening width
    ''' or height. The original "Cut Length" keeps its value while "EDI Cut Length" carries the
    ''' opening size.
    ''' </summary>
    Private Sub CreateEDIPartInstructions(ByVal common As VSACommon)
        For Each win As WeltaRia.AWindow In common.Windows
            For y As Integer = 0 To win.MultiLevelBOM.Count - 1
                ' Iterates the children of win.MultiLevelBOM(y); the top-level assembly itself is
                ' used only as a fallback source for rough opening values.
                For Each Asm As TormeVex.MultilevelBom In win.MultiLevelBOM(y)
                    Dim asmName As String = Asm.Name
                    ' The match is a case-sensitive substring test: "Sash Assembly" and "Main
                    ' Frame" match, "sash" does not.
                    If asmName.Contains("Frame") Or asmName.Contains("Sash") Then
                            For Each part As TormeVex.MultilevelBomPart In Asm.Parts
                                ' Parts are filtered again by description, so parts of a matching
                                ' assembly whose description lacks "Frame" or "Sash" get no EDI
                                ' copies.
                                If part.Description.Contains("Frame") Or part.Description.Contains("Sash") Then
                                    ' Copies are gathered in this separate list and added after
                                    ' the loop, so part.Instructions is not changed while it is
                                    ' being enumerated.
                                    Dim newInstructions As New TormeVex.MultilevelBomInstructionList
                                    For Each instruction As TormeVex.MultilevelBomInstruction In part.Instructions
                                        Select Case instruction.Name
                                            Case "Cut Length", _
                                                 "Cut Length (Fractional Inches)", _
                                                 "Profile", _
                                                 "Color", _
                                                 "Quantity", _
                                                 "Part Type", _
                                                 "Saw Process Code", _
                                                 "Welder Process Code", _
                                                 "Saw/Welder Code", _
                                                 "Saw/Welder Piece Code", _
                                                 "Saw/Welder Piece Code Ext.", _
                                                 "Saw/Welder Color Code", _
                                                 "Hinging"
                                                ' Each copy starts with the source value; only "Cut
                                                ' Length" and its fractional form may be replaced
                                                ' below, and only for parts whose "Part Orientation"
                                                ' is "Horizontal" or "Vertical".
                                                Dim newInstruction As New TormeVex.MultilevelBomInstruction(instruction.Name, instruction.Value)
                                                'include ROs here
                                                If Me.GetInstructionValues(part.Instructions("Part Orientation")) = "Horizontal" Then
                                                    ' The value comes from the child assembly's own
                                                    ' rough opening width first. Failing that, for the
                                                    ' two named series only, it comes from the top-level
                                                    ' window assembly; otherwise the cut length is kept.
                                                    ' Example: a horizontal part with Cut Length 35.5 in
                                                    ' an assembly whose Rough Opening Width is 36 yields
                                                    ' "EDI Cut Length" 36.
                                                    If instruction.Name = "Cut Length" Then
                                                        If Not Asm.Instructions("Rough Opening Width") Is Nothing Then
                                                            newInstruction.Value = Asm.Instructions("Rough Opening Width").Value
                                                        ElseIf win.SeriesName = "Latitude Series" Or win.SeriesName = "Windquest Series" Then
                                                            'There are two assumptions: 1) Windquest and Latitude are the only series that have ROs; 2) RO for these series will not be modified by the user
                                                            Dim oldValue As String = Me.GetInstructionValues(win.MultiLevelBOM(y).Instructions("Rough Opening Width"))
                                                            newInstruction.Value = oldValue
                                                        End If
                                                    ElseIf instruction.Name = "Cut Length (Fractional Inches)" Then
                                                        If Not Asm.Instructions("Rough Opening Width (Fractional Inches)") Is Nothing Then
                                                            newInstruction.Value = Asm.Instructions("Rough Opening Width (Fractional Inches)").Value
                                                        ElseIf win.SeriesName = "Latitude Series" Or win.SeriesName = "Windquest Series" Then
                                                            'There are two assumptions: 1) Windquest and Latitude are the only series that have ROs; 2) RO for these series will not be modified by the user
                                                            Dim oldValue As String = Me.GetInstructionValues(win.MultiLevelBOM(y).Instructions("Rough Opening Width (Fractional Inches)"))
                                                            newInstruction.Value = oldValue
                                                        End If
                                                    End If
                                                ElseIf Me.GetInstructionValues(part.Instructions("Part Orientation")) = "Vertical" Then
                                                    ' Vertical parts follow the same order, using the
                                                    ' rough opening height instructions.
                                                    If instruction.Name = "Cut Length" Then
                                                        If Not Asm.Instructions("Rough Opening Height") Is Nothing Then
                                                            newInstruction.Value = Asm.Instructions("Rough Opening Height").Value
                                                        ElseIf win.SeriesName = "Latitude Series" Or win.SeriesName = "Windquest Series" Then
                                                            'There are two assumptions: 1) Windquest and Latitude are the only series that have ROs; 2) RO for these series will not be modified by the user
                                                            Dim oldValue As String = Me.GetInstructionValues(win.MultiLevelBOM(y).Instructions("Rough Opening Height"))
                                                            newInstruction.Value = oldValue
                                                        End If
                                                    ElseIf instruction.Name = "Cut Length (Fractional Inches)" Then
                                                        If Not Asm.Instructions("Rough Opening Height (Fractional Inches)") Is Nothing Then
                                                            newInstruction.Value = Asm.Instructions("Rough Opening Height (Fractional Inches)").Value
                                                        ElseIf win.SeriesName = "Latitude Series" Or win.SeriesName = "Windquest Series" Then
                                                            'There are two assumptions: 1) Windquest and Latitude are the only series that have ROs; 2) RO for these series will not be modified by the user
                                                            Dim oldValue As String = Me.GetInstructionValues(win.MultiLevelBOM(y).Instructions("Rough Opening Height (Fractional Inches)"))
                                                            newInstruction.Value = oldValue
                                                        End If
                                                    End If
                                                End If
                                                newInstructions.Add(newInstruction)
                                        End Select
                                    Next

                                    ' Names are prefixed only after copying, so the originals keep
                                    ' their names and the EDI copies sit beside them.
                                    For Each instruction As TormeVex.MultilevelBomInstruction In newInstructions
                                        instruction.Name = "EDI " & instruction.Name
                                        part.Instructions.Add(instruction)
                                    Next
                                End If
                            Next
                            ' The assembly-level list differs from the part list: it has "Welder
                            ' Color Code" and the welder OSM sizes but no cut length, profile or
                            ' color, and its values are copied unchanged.
                            Dim newAsmInstructions As New TormeVex.MultilevelBomInstructionList
                            For Each instruction As TormeVex.MultilevelBomInstruction In Asm.Instructions
                                Select Case instruction.Name
                                    Case "Saw Process Code", _
                                         "Welder Process Code", _
                                         "Saw/Welder Code", _
                                         "Saw/Welder Piece Code", _
                                         "Saw/Welder Piece Code Ext.", _
                                         "Welder Color Code", _
                                         "Welder OSM Width", _
                                         "Welder OSM Height", _
                                         "Welder OSM Width (Fractional Inches)", _
                                         "Welder OSM Height (Fractional Inches)"
                                        Dim newInstruction As New TormeVex.MultilevelBomInstruction(instruction.Name, instruction.Value)
                                        newAsmInstructions.Add(newInstruction)
                                End Select
                            Next

                            For Each instruction As TormeVex.MultilevelBomInstruction In newAsmInstructions
                                instruction.Name = "EDI " & instruction.Name
                                Asm.Instructions.Add(instruction)
                            Next
                    End If
                Next
            Next
        Next
    End Sub

End Class
