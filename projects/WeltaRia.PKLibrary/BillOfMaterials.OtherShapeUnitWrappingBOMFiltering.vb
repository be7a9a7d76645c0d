' Filters multilevel bills of materials for two kinds of orders by tagging assemblies and parts
' with one shared "RemoveAssembly" instruction and by trimming child and part lists. The
' other-shape path filters the main common first, then every additional line reached through each
' window set's parent group and the common's own additional lines. For those additional lines,
' only four lookup codes are processed: children are cut back to one or two, deeper levels are
' emptied, and parts are reduced to a single placeholder. The manufactured-product path tags the
' common's assemblies and trims one routing, then works window by window. For each window it
' collects glass, removable-bar and some screen subassemblies and attaches them to the window's
' unit after the unit filter runs.
Imports WeltaRia
Imports TormeVex
Imports TormeVex.Math
Imports TormeVex.Scheduling
Imports System.Data.OleDb
Imports WeltaRia.PKLibrary_UNIT

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Other"

    Private Sub OtherShapeUnitWrappingBOMFiltering(ByVal Common As VSACommon)

        ' Passing the same object as both arguments makes the callee take its main-common branch.
        OtherShapeUnitWrappingBOMFiltering_FilterAssemblies(Common, Common)

        Dim oWindowSet As Windowset
        Dim i As Integer
        For Each oWindowSet In Common.WindowSets
            ' A parent group reached through several window sets has its additional lines filtered
            ' once per window set.
            For i = 0 To oWindowSet.ParentWindowGroup.AdditionalLines.Count - 1
                OtherShapeUnitWrappingBOMFiltering_FilterAssemblies(oWindowSet.ParentWindowGroup.AdditionalLines(i), Common)
            Next
        Next
        For i = 0 To Common.AdditionalLines.Count - 1
            OtherShapeUnitWrappingBOMFiltering_FilterAssemblies(Common.AdditionalLines(i), Common)
        Next
    End Sub
    ''' <summary>
    ''' Whether Common is the same instance as MainCommon selects the branch; a reference test, not
    ''' a value comparison.
    ''' </summary>
    Private Sub OtherShapeUnitWrappingBOMFiltering_FilterAssemblies(ByVal Common As VSACommon, ByVal MainCommon As VSACommon)

        ' One instruction object is created here and the same instance is added everywhere below.
        Dim oInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        If Common Is MainCommon Then
            Dim oBOMAssembly As MultilevelBom
            For Each oBOMAssembly In Common.MultiLevelBOM
                If oBOMAssembly.Name <> "Common Instructions" Then
                    oBOMAssembly.Instructions.Add(oInstruction)
                    Me.AddAssembyInstructionToAllSubassemblies(oBOMAssembly, oInstruction)
                End If
            Next
            ' This branch reads MultiLevelBOM(0) without a count check, so the main common is
            ' expected to hold at least one assembly.
            AFilterWrappingBOMAssemblies(Common, Common.MultiLevelBOM(0))
        Else

            Dim oBOMAssembly As MultilevelBom
            For Each oBOMAssembly In Common.MultiLevelBOM
                ' The lookup code depends only on Common, so each assembly of an additional line
                ' is either processed or skipped on the same terms.
                Dim sAdditionalProductCodeForLookup As String = AdditionalLinesBOM_GetProductCodeForLookup(Common)

                ' The empty Case lets the four codes fall through to the trimming; any other code
                ' jumps to the label and skips the assembly.
                Select Case sAdditionalProductCodeForLookup
                    Case "Jambs", "Exterior Casing/Accessories", "Vinyl Accessories", "Field Mull Wood/Metal"
                    Case Else
                        GoTo Continue_FilterAssemblies_For1
                End Select

                Dim i As Integer
                ' Removing from the end keeps lower indices valid. With four children, the named
                ' casing assembly loses children 3 and 2 and keeps 0 and 1; any other assembly
                ' keeps only child 0.
                For i = oBOMAssembly.Count - 1 To 0 Step -1
                    Select Case oBOMAssembly.Name
                        Case "Loose Exterior Casing/Accessories"
                            If i = 1 Then Exit For
                        Case Else
                            If i = 0 Then Exit For
                    End Select
                    oBOMAssembly.RemoveAt(i)
                Next

                Dim subBOMAssemblies As MultilevelBom
                ' Field mull assemblies are emptied two levels down, keeping their direct
                ' children; the others have every remaining child emptied.
                For Each subBOMAssemblies In oBOMAssembly

                    Dim mulBOMAssemblies As MultilevelBom

                    If oBOMAssembly.Name.StartsWith("Field Mull Wood/Metal") Then
                        For Each mulBOMAssemblies In subBOMAssemblies
                            For i = mulBOMAssemblies.Count - 1 To 0 Step -1
                                mulBOMAssemblies.RemoveAt(i)
                            Next
                        Next
                    Else

                        For i = subBOMAssemblies.Count - 1 To 0 Step -1
                            subBOMAssemblies.RemoveAt(i)
                        Next
                    End If

                Next

                ' With three parts, parts 2 and 1 are removed and the part filter then runs on the
                ' one left. With no parts the loop never runs, so the part filter is not called.
                For i = oBOMAssembly.Parts.Count - 1 To 0 Step -1
                    If i = 0 Then
                        OtherShapeUnitWrappingBOMFiltering_FilterParts(Common, oBOMAssembly)
                        Exit For
                    End If

                    oBOMAssembly.Parts.RemoveAt(i)
                Next

                ' The same one-part trimming is applied to each remaining child and grandchild.
                ' The grandchild loop only finds entries under field mull assemblies, since the
                ' others were emptied above.
                For Each subBOMAssemblies In oBOMAssembly
                    For i = subBOMAssemblies.Parts.Count - 1 To 0 Step -1
                        If i = 0 Then
                            OtherShapeUnitWrappingBOMFiltering_FilterParts(Common, subBOMAssemblies)
                            Exit For
                        End If

                        subBOMAssemblies.Parts.RemoveAt(i)
                    Next

                    For Each mulBOMAssemblies As MultilevelBom In subBOMAssemblies
                        For i = mulBOMAssemblies.Parts.Count - 1 To 0 Step -1
                            If i = 0 Then
                                OtherShapeUnitWrappingBOMFiltering_FilterParts(Common, mulBOMAssemblies)
                                Exit For
                            End If

                            mulBOMAssemblies.Parts.RemoveAt(i)
                        Next
                    Next

                Next

' Jump target that skips an assembly whose lookup code is not one of the four.
Continue_FilterAssemblies_For1:
            Next

            ' Guarded because every assembly may have been skipped or the list may be empty.
            If Common.MultiLevelBOM.Count > 0 Then
                AFilterWrappingBOMAssemblies(Common, Common.MultiLevelBOM(0))
            End If
        End If


    End Sub
    ''' <summary>
    ''' Turns each part of the assembly into a generic placeholder with quantity 1.
    ''' </summary>
    Private Sub OtherShapeUnitWrappingBOMFiltering_FilterParts(ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom)

        Dim oBOMPart As MultilevelBomPart
        For Each oBOMPart In oAssembly.Parts
            Dim i As Integer
            oBOMPart.SpecialOrder = False
            ' The ID is built before instructions are pruned. If the Part Type values come back as
            ' "Head Jamb", the ID becomes "HeadJamb-OtherShapePlaceHolder".
            oBOMPart.ID = Replace(Me.GetInstructionValues(oBOMPart.Instructions("Part Type")), " ", "") & "-OtherShapePlaceHolder"
            oBOMPart.Value = 1
            ' Walks backwards so RemoveAt does not shift unvisited entries. Any one of the three
            ' tests is enough to drop an instruction.
            For i = oBOMPart.Instructions.Count - 1 To 0 Step -1
                Dim sName As String = oBOMPart.Instructions(i).Name
                Dim sValue As String = oBOMPart.Instructions(i).Value

                If sName.StartsWith("EDI ") Then
                    oBOMPart.Instructions.RemoveAt(i)
                ElseIf sName.EndsWith("(Fractional Inches)") Then
                    oBOMPart.Instructions.RemoveAt(i)
                ElseIf IsNumeric(sValue) Then
                    oBOMPart.Instructions.RemoveAt(i)
                End If
            Next
        Next

    End Sub

#End Region

#Region "Macpac"

    Private Sub MacpacManufacturedProductBOMFiltering(ByVal oMainCommon As VSACommon, ByVal Common As VSACommon)

        Dim oInstruction As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        If Common.MultiLevelBOM.Count > 0 Then
            ' Reads the main common's first window, so the main common must have at least one
            ' window.
            Dim bMainCommonIsVistaLuxe As Boolean = CSSharedFunctions.CC_IsVistaLuxeAL(oMainCommon.Windows(0))

            ' The special case applies only when the main-common check is true and this common has
            ' no windows of its own.
            Dim bIsVistaLuxeFix As Boolean = bMainCommonIsVistaLuxe And Common.Windows.Count = 0
            Dim oBOMAssembly As MultilevelBom
            For Each oBOMAssembly In Common.MultiLevelBOM
                If (oBOMAssembly.Name <> "Common Instructions") And Not bIsVistaLuxeFix Then

                    oBOMAssembly.Instructions.Add(oInstruction)
                    Me.AddAssembyInstructionToAllSubassemblies(oBOMAssembly, oInstruction)
                Else
                    ' In the special case, the instruction goes on the subassemblies and on the
                    ' assembly's own parts, but not on the assembly itself; this includes "Common
                    ' Instructions".
                    If bIsVistaLuxeFix Then
                        Me.AddAssembyInstructionToAllSubassemblies(oBOMAssembly, oInstruction)
                        Dim oBOMPart As MultilevelBomPart
                        For Each oBOMPart In oBOMAssembly.Parts
                            oBOMPart.Instructions.Add(oInstruction)
                        Next
                    ElseIf oBOMAssembly.Name = "Common Instructions" Then

                        ' The flag value is the string form of True.
                        AddNewAssembyInstruction(oBOMAssembly, "BOM_Manufactured In Macpac", True.ToString())

                        Dim oAssemblies As New ArrayList()
                        Dim r As TormeVex.Scheduling.Workstation
                        ' Only the "Bradedor Planning" workstation stays in the routing.
                        For Each r In oBOMAssembly.Routing
                            Select Case r.Name
                                Case "Bradedor Planning"
                                    oAssemblies.Add(r)
                            End Select
                        Next
                        ' Routing is replaced by a new list holding only the workstations matched
                        ' above; others are dropped.
                        oBOMAssembly.Routing = oAssemblies

                    End If
                End If
            Next

            AFilterWrappingBOMAssemblies(Common, Common.MultiLevelBOM(0))
        End If
        Dim oWindow As AWindow
        ' oAdditionalBOM and oTemp are fresh for each window, so collected subassemblies never
        ' cross windows.
        For Each oWindow In Common.Windows
            Dim oUnit As MultilevelBom
            Dim oAdditionalBOM As New TormeVex.MultilevelBomList
            Dim oTemp As MultilevelBom = Nothing

            For Each oUnit In oWindow.MultiLevelBOM
                If oUnit.Name <> "Unit" Then
                    oUnit.Instructions.Add(oInstruction)
                ElseIf oUnit.Name = "Unit" Then

                    Dim oPart As MultilevelBomPart
                    For Each oPart In oUnit.Parts
                        oPart.Instructions.Add(oInstruction)
                    Next

                    ' The unit's parts are tagged before AFilterBOMParts runs on it.
                    AFilterBOMParts(oUnit)
                    ' If a window has more than one "Unit" assembly, the last one seen receives
                    ' the collected copies.
                    oTemp = oUnit
                End If

                ' Depends only on the window, but is recomputed for each top-level assembly.
                Dim bInSwing As Boolean = False
                Select Case CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
                    Case "Inswing Casement", "Inswing French Casement", "Tilt-Turn"
                        bInSwing = True
                    Case "Double Hung"
                        Dim s As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                        If s = "Old World Classic" Or s = "Magnum" Then
                            bInSwing = True
                        End If
                End Select

                Dim oBOMAssembly As MultilevelBom
                Dim oSubBOMAssembly As MultilevelBom
                ' Looks two levels below every top-level assembly, including non-unit ones, and
                ' copies matches with their subassemblies into oAdditionalBOM.
                For Each oBOMAssembly In oUnit
                    For Each oSubBOMAssembly In oBOMAssembly
                        If oSubBOMAssembly.Name.Contains("Glass") Or oSubBOMAssembly.Name.Contains("Interior Wood Removable Bars") Then
                            CopyBOMAssembliesWithAllSubAssembliesToMulilevelBOMList(New MultilevelBom, oSubBOMAssembly, True, oAdditionalBOM)
                        ElseIf oSubBOMAssembly.Name = "Screen" And bInSwing Then
                            CopyBOMAssembliesWithAllSubAssembliesToMulilevelBOMList(New MultilevelBom, oSubBOMAssembly, True, oAdditionalBOM)
                        End If
                    Next
                Next

                ' Direct children that match these names are left untagged; every other child and
                ' its descendants get the instruction.
                For Each oSubBOMAssembly In oUnit
                    If oSubBOMAssembly.Name.Contains("Interior Wood Removable Bars") Or oSubBOMAssembly.Name.Contains("Glass") Then
                        'do not add to bom
                    ElseIf oSubBOMAssembly.Name.Contains("Screen") And bInSwing Then
                        'do not add to bom
                    Else
                        oSubBOMAssembly.Instructions.Add(oInstruction)
                        AddAssembyInstructionToAllSubassemblies(oSubBOMAssembly, oInstruction)
                    End If
                Next
            Next
            ' The unit filter runs after tagging and before the copies are attached.
            AFilterUnitBOMAssemblies(oWindow)
            ' When the window has no "Unit" assembly, the collected copies are dropped.
            If Not oTemp Is Nothing Then
                For Each oAddBOM As MultilevelBom In oAdditionalBOM
                    oTemp.Add(oAddBOM)
                Next
            End If
        Next

    End Sub

#End Region

End Class
