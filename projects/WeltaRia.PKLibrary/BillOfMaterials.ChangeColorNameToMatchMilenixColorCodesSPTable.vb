' Adjusts a window order's multilevel bill of materials in three independent passes. One pass
' walks the tree recursively and rewrites the Color instruction of aluminum extrusion parts to the
' name returned by a color-code lookup, keeping the old value in a separate instruction. Another
' pass, for Performance Divided Lites windows, gives each exterior bar part its own child assembly
' built by CopyExteriorPDLBarPartsToChildAssemblies. Those two routines share the RemoveAssembly
' instruction name, which marks parts already handled and is skipped when copying. The last pass
' picks euro hinge or casement radius head windows and passes each top-level BOM to a second
' routine.
Imports WeltaRia.AWindow
Imports TormeVex
Imports WeltaRia
Imports TormeVex.ALL
Imports TormeVex.ALL.ClassObjects

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials
    ''' <summary>
    ''' Recurses through the whole BOM tree. Only non-Mill aluminum extrusion parts with a Color
    ''' instruction are renamed, and only when Color_QA or Milenix Color Code is blank.
    ''' </summary>
    Private Sub ChangeColorNameToMatchMilenixColorCodesSPTable(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom)
        ''' <summary>
        ''' This method changes the color name in the bom to match what is in the Milenix Color Code SP Table
        ''' </summary>
        For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
            Dim sColor As String = GetInstructionValues(oPart.Instructions("Color"))
            ' sColor keeps the original text so it can be stored under Color_Q&A once the lookup
            ' succeeds, while sTempColor is trimmed and then replaced.
            Dim sTempColor As String = sColor
            If GetInstructionValues(oPart.Instructions("Part Class")) = "Aluminum Extrusion" And Not oPart.Instructions("Color") Is Nothing And sColor <> "Mill" Then
                ' Renaming only proceeds when Color_QA or Milenix Color Code is blank; if both
                ' hold values the part keeps its color.
                If GetInstructionValues(oPart.Instructions("Color_QA")) = "" Or GetInstructionValues(oPart.Instructions("Milenix Color Code")) = "" Then
                    Dim sFinish As String = GetInstructionValues(oPart.Instructions("Finish Type"))
                    ' The finish is removed together with its leading space so the lookup key is
                    ' the bare color, e.g. Color "Bronze - Dark Anodized" with Finish Type
                    ' "Anodized" becomes "Bronze - Dark".
                    If sFinish <> "" AndAlso sTempColor.Contains(" " & sFinish) Then
                        sTempColor = sTempColor.Replace(" " & sFinish, "")
                    End If
                    Dim i As Integer = 0
                    ' Only the segment before the first " - " is kept, so "Bronze - Dark" becomes
                    ' "Bronze"; text without the separator stays as it is, and an empty first
                    ' segment leaves sTempColor unchanged.
                    For Each splitString As String In Split(sTempColor, " - ")
                        i += 1
                        If i = 1 And splitString.Length > 0 Then
                            sTempColor = splitString
                        End If
                    Next
                    ' The trimmed color is the key for the MilenixColorCode attribute lookup; an
                    ' empty result or "#N/A" means no code was found and the part is skipped.
                    Dim sMilenixCode As String = CommonConstants.PK_LookupAttribute(oWindow, "276", "MilenixColorCode", sTempColor, "-")
                    If sMilenixCode.Length > 0 And sMilenixCode <> "#N/A" Then
                        Dim dtColors As DataTable = CSSharedFunctions.BOM_GetMilenixColorCodeInfo_ColorByCode(oWindow.LibraryObject, sMilenixCode)
                        If Not dtColors Is Nothing Then
                            If dtColors.Rows.Count > 0 Then
                                ' Every row and column is scanned and each non-null Color cell
                                ' overwrites sTempColor, so with several rows the last one holding
                                ' a Color wins; if none does, the trimmed name from above is
                                ' written instead.
                                For index As Integer = 0 To dtColors.Rows.Count - 1
                                    Dim dRow As DataRow = dtColors.Rows(index)
                                    Dim displayText As String = ""
                                    For Each dCol As DataColumn In dtColors.Columns
                                        If Not IsDBNull(dRow(dCol)) Then
                                            Select Case dCol.ColumnName
                                                Case "Color"
                                                    sTempColor = dRow(dCol).ToString
                                            End Select
                                        End If
                                    Next
                                Next

                                ' The untouched original color is saved under Color_Q&A before
                                ' Color is replaced with the looked-up name.
                                AddNewPartInstruction(oPart, "Color_Q&A", sColor)
                                AddNewPartInstruction(oPart, "Color", sTempColor)

                                dtColors.Dispose()
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Enumerating the assembly itself yields its child assemblies, so the recursion reaches
        ' every level, each after the current assembly's own parts are done.
        For Each oChAssembly As TormeVex.MultilevelBom In oAssembly
            ChangeColorNameToMatchMilenixColorCodesSPTable(oWindow, oChAssembly)
        Next
    End Sub
    ''' <summary>
    ''' Possible Damage or changes to parts
    ''' </summary>
    ''' <param name="Common"></param>
    ''' <remarks></remarks>
    Private Sub RestructurePDLAssembliesForBinningAndCarting(ByVal Common As VSACommon)
        For Each oWindow As WeltaRia.AWindow In Common.Windows
            ' Windows with any other grille display name are left unchanged.
            Select Case oWindow.Grilleapp.DisplayName
                Case "Performance Divided Lites"
                    ' A single instruction object is created per matching window and the same
                    ' instance is added to every processed bar part; later only its name is
                    ' tested, as the marker that a part already has its own assembly.
                    Dim oInstruction As New TormeVex.MultilevelBomInstruction("RemoveAssembly", "#$%&%") 'Instruction used to add to bar parts, to remove from BOM
                    For Each oBOM As TormeVex.MultilevelBom In oWindow.MultiLevelBOM
                        For Each oAssembly As TormeVex.MultilevelBom In oBOM
                            ' Only two levels below each top-level BOM are searched: a Panel or
                            ' Sash assembly, then a child of it whose name contains both Exterior
                            ' and Bars.
                            If oAssembly.Name.Contains("Panel") Or oAssembly.Name.Contains("Sash") Then 'Found the panel or sash assembly now add another assembly for the bars to move all bar parts too
                                For Each oBarAssembly As TormeVex.MultilevelBom In oAssembly
                                    If oBarAssembly.Name.Contains("Exterior") And oBarAssembly.Name.Contains("Bars") Then
                                        For Each oBarPart As TormeVex.MultilevelBomPart In oBarAssembly.Parts
                                            If oBarPart.Instructions(oInstruction.Name) Is Nothing Then
                                                Dim oNewAssembly As New TormeVex.MultilevelBom
                                                ' The copy is made before this part is marked: parts
                                                ' are visited in order, so earlier ones already
                                                ' carry RemoveAssembly and the copy function's first
                                                ' unmarked part is this one.
                                                oNewAssembly = CopyExteriorPDLBarPartsToChildAssemblies(oNewAssembly, oBarAssembly, True)
                                                oBarAssembly.Add(oNewAssembly) 'Adds new assembly to the tree
                                                oBarPart.Instructions.Add(oInstruction) 'This will be used to find parts that need to be moved
                                                'Will need to add quantities for bar counts
                                                If oNewAssembly.Instructions("PDL Bar Count") IsNot Nothing Then
                                                    ' The child assembly holds a single part, so the bar
                                                    ' count becomes that part's quantity, e.g. Quantity
                                                    ' "4" sets PDL Bar Count to "4"; a missing or
                                                    ' non-numeric Quantity adds nothing and leaves "0".
                                                    If IsNumeric(oNewAssembly.Instructions("PDL Bar Count").Value) Then
                                                        Dim iTotal As Single = 0
                                                        For Each oPart As TormeVex.MultilevelBomPart In oNewAssembly.Parts
                                                            If oPart.Instructions("Quantity") IsNot Nothing Then
                                                                If IsNumeric(oPart.Instructions("Quantity").Value) Then
                                                                    iTotal += CSng(oPart.Instructions("Quantity").Value)
                                                                End If
                                                            End If
                                                        Next
                                                        oNewAssembly.Instructions("PDL Bar Count").Value = CStr(iTotal)
                                                    End If
                                                End If
                                            End If
                                        Next
                                        ' Called once per bar assembly, after all of its parts
                                        ' have been copied and marked.
                                        FilterMultiLevelBOMPartList(oBarAssembly.Parts)
                                    End If
                                Next
                            End If
                        Next
                    Next
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Builds a fresh assembly from oCopyAssembly's header fields, instructions and at most one
    ''' part; the oNewAssembly argument is replaced straight away, so only the return value matters.
    ''' </summary>
    Private Function CopyExteriorPDLBarPartsToChildAssemblies(ByVal oNewAssembly As TormeVex.MultilevelBom, ByVal oCopyAssembly As TormeVex.MultilevelBom, ByVal bCopyRoutings As Boolean) As TormeVex.MultilevelBom
        'This function will move bar parts from the current assembly to a newly created assembly
        oNewAssembly = New TormeVex.MultilevelBom
        oNewAssembly.Name = oCopyAssembly.Name
        oNewAssembly.Value = oCopyAssembly.Value
        oNewAssembly.PartNumber = oCopyAssembly.PartNumber
        oNewAssembly.BomAssemblyType = oCopyAssembly.BomAssemblyType
        oNewAssembly.Description = oCopyAssembly.Description
        oNewAssembly.Capacity = oCopyAssembly.Capacity
        oNewAssembly.DrawingReferenceID = oCopyAssembly.DrawingReferenceID
        oNewAssembly.Exist = oCopyAssembly.Exist
        oNewAssembly.Group = oCopyAssembly.Group
        oNewAssembly.LotNumber = oCopyAssembly.LotNumber
        oNewAssembly.LotNumber2 = oCopyAssembly.LotNumber2
        oNewAssembly.Machine = oCopyAssembly.Machine
        oNewAssembly.NewLot = oCopyAssembly.NewLot
        oNewAssembly.ReferenceID = oCopyAssembly.ReferenceID
        oNewAssembly.LotNumber2 = oCopyAssembly.LotNumber2
        oNewAssembly.Rush = oCopyAssembly.Rush
        oNewAssembly.ScriptHistory = oCopyAssembly.ScriptHistory
        oNewAssembly.SpecialOrder = oCopyAssembly.SpecialOrder
        oNewAssembly.WarehouseLocation = oCopyAssembly.WarehouseLocation
        oNewAssembly.Rush = oCopyAssembly.Rush
        oNewAssembly.RouteCode = oCopyAssembly.RouteCode

        ' Instructions are rebuilt as new objects with the same name and value, leaving out Export
        ' Code, Export Description and the RemoveAssembly marker, so the new assembly carries no
        ' marker.
        For Each oCopyInstr As TormeVex.MultilevelBomInstruction In oCopyAssembly.Instructions
            If oCopyInstr.Name <> "Export Code" And oCopyInstr.Name <> "Export Description" And oCopyInstr.Name <> "RemoveAssembly" Then
                Dim oNewInstr As TormeVex.MultilevelBomInstruction
                Dim sName As String = ""
                Dim sValue As String = ""
                sName = oCopyInstr.Name
                sValue = oCopyInstr.Value
                oNewInstr = New TormeVex.MultilevelBomInstruction(sName, sValue)
                oNewAssembly.Instructions.Add(oNewInstr)
            End If
        Next
        'This should only return one part that needs to be moved
        For Each oCopyPart As TormeVex.MultilevelBomPart In oCopyAssembly.Parts
            ' Exit For stops at the first unmarked part, so the result has one part, or none when
            ' every part already carries RemoveAssembly.
            If oCopyPart.Instructions("RemoveAssembly") Is Nothing Then 'If part does not have this instruction then we need to copy this part
                Dim oNewPart As New TormeVex.MultilevelBomPart
                oNewPart = CopyBOMParts(oNewPart, oCopyPart)
                oNewAssembly.Parts.Add(oNewPart)
                Exit For
            End If
        Next
        ' The source's Workstation items themselves are added to the new routing; no new
        ' workstations are created.
        If bCopyRoutings Then
            'Copy Routings to new assembly
            For Each oWorkstation As TormeVex.Scheduling.Workstation In oCopyAssembly.Routing
                oNewAssembly.Routing.Add(oWorkstation)
            Next
        End If
        Return oNewAssembly
    End Function
    ''' <summary>
    ''' Sends each window that has euro hinge hardware, or that passes both the CC_IsCasement and
    ''' CC_IsRadiusHead checks, to TriEuroHingePurchasingRoutingsAndInstructions2 once per top-level
    ''' BOM.
    ''' </summary>
    Private Sub TriEuroHingePurchasingRoutingsAndInstructions(ByVal Common As WeltaRia.VSACommon)
        Dim bIsEuro As Boolean
        Dim bIsCasementHead As Boolean
        For Each oWindow As WeltaRia.AWindow In Common.Windows
            Dim oValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True, "")
            ' bIsEuro holds the CC_IsCasement result and bIsCasementHead the CC_IsRadiusHead
            ' result; both are reassigned for each window, so nothing carries over between
            ' windows.
            bIsEuro = CSSharedFunctions.CC_IsCasement(oWindow)
            bIsCasementHead = CSSharedFunctions.CC_IsRadiusHead(oWindow)
            ' A hardware answer containing "Euro" qualifies on its own; otherwise both checks must
            ' be true.
            If oValue.Contains("Euro") Or (bIsEuro And bIsCasementHead) Then 'We have a euro hinge lets do some work
                For Each oBOM As TormeVex.MultilevelBom In oWindow.MultiLevelBOM
                    TriEuroHingePurchasingRoutingsAndInstructions2(oWindow, oBOM)
                Next
            End If
        Next
    End Sub
End Class
