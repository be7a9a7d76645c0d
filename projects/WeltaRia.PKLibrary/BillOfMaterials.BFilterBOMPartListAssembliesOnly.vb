' Marks multilevel BOM assemblies with a "RemoveAssembly" instruction, then drops flagged
' assemblies from assembly trees and from flat part lists. FlagBOMAssembliesForRemoval works out
' unit and component part types through GetWindowUnitType and walks each window's BOM. It adds
' container, loose and work-order instructions, flags wrapper, glass and empty assemblies, adds
' routings, and finally passes the first top-level BOM to AFilterWrappingBOMAssemblies.
' AFilterBOMParts and BFilterBOMPartListAssembliesOnly act only on assemblies that already carry
' the instruction, so flagging has to run before either filter.
Imports TormeVex

Partial Public Class BillOfMaterials

    Inherits PKLibrary.GeneratedScript_BillOfMaterials
    ''' <summary>
    ''' Removes from oList each entry that has a RemoveAssembly instruction. It walks a clone so the
    ''' loop indexes stay fixed while the real list shrinks, and RemoveCount shifts each index left
    ''' by the number of entries already removed. For example, with flagged entries at clone indexes
    ''' 1 and 3, RemoveAt(1) runs first and then RemoveAt(2), which is the old index 3. A Nothing or
    ''' empty clone leaves oList unchanged.
    ''' </summary>
    Public Sub BFilterBOMPartListAssembliesOnly(ByRef oList As CommonLibrary.MultilevelBomPartList, ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim RemoveCount As Integer = 0
        Dim ob As CommonLibrary.MultilevelBomPartList = CloneMultiLevelBOMPartList(oList)
        RemoveCount = 0
        If IsNothing(ob) = False AndAlso ob.Count > 0 Then
            For I = 0 To ob.Count - 1 Step 1
                Dim bFound As Boolean = False
                ' Only the presence of the instruction counts; its value is not compared.
                If Not ob(I).Instructions("RemoveAssembly") Is Nothing Then bFound = True
                If bFound Then
                    oList.RemoveAt(I - RemoveCount)
                    RemoveCount = RemoveCount + 1
                End If
            Next
        End If
    End Sub
    Private Sub AFilterBOMParts(ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim X As Integer = 0
        If oAssembly.Count > 0 Then
            X = oAssembly.Count - 1
            For I = X To 0 Step -1
                Dim sName As String = oAssembly.Item(I).Name
                AFilterBOMAssemblies(oAssembly.Item(I))
                If oAssembly.Item(I).Count < 1 Then
                    If Not oAssembly.Item(I).Instructions("RemoveAssembly") Is Nothing Then
                        oAssembly.Remove(oAssembly.Item(I))
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Flags assemblies for removal and adds container, loose, work-order and routing instructions.
    ''' sUnitType and sCptType keep the values read for the last window that has BOM entries, and
    ''' the checks after the first loop use those values, except the FenTech glass check. At least one window is required because
    ''' Windows(0) is read directly.
    ''' </summary>
    Private Sub FlagBOMAssembliesForRemoval(ByVal Common As AVSACommon)
        Dim S As String
        Dim oSMG As MullHelpers.SubMullGroup
        ' This is the sub-mull group of the first window, used only in the wrapper branch to
        ' decide whether top-level BOMs are flagged too.
        oSMG = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        Dim bAddInstruction As Boolean = False
        Dim sCptType As String = ""
        Dim sUnitType As String = ""
        Dim bAddWrapperSubAssemblyInstruction As Boolean = False
        ' One shared instruction object is added to every assembly flagged below. The shown
        ' filters test only that a RemoveAssembly instruction exists and never read this value.
        Dim oRemoveAssemblyInstruction As CommonLibrary.MultilevelBomInstruction = New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        Dim sSeriesName As String = Common.Windows(0).SeriesName
        Dim WID As Integer
        For WID = 0 To Common.Windows.Count - 1
            Dim MBOM As Integer
            ' Both flags only switch on. bAddInstruction is set when any window with BOM entries
            ' has a unit type other than Complete Unit, Parts Only or empty.
            For MBOM = 0 To Common.Windows(WID).MultiLevelBOM.Count - 1
                sUnitType = GetWindowUnitType(Common.Windows(WID), sCptType)
                If sUnitType <> "Complete Unit" And sUnitType <> "Parts Only" And sUnitType <> "" Then
                    bAddInstruction = True
                End If
                If sCptType = "Exterior Casing/Accessories" Or _
                    sCptType = "Interior Casing/Accessories" Or _
                    sCptType = "Extension Jambs" Or _
                    sUnitType = "Mull Kit" Then
                    bAddWrapperSubAssemblyInstruction = True
                End If
            Next
        Next
        ' The instruction, work-order and routing steps run only when the first loop found such a
        ' unit type.
        If bAddInstruction Then
            Dim oParentBomList As New CommonLibrary.MultilevelBomList()
            For WID = 0 To Common.Windows.Count - 1
                Dim oUnitAssembly As CommonLibrary.MultilevelBom = Nothing
                Dim oNewAssemblyList As New CommonLibrary.MultilevelBomList()
                For Each oBom As CommonLibrary.MultilevelBom In Common.Windows(WID).MultiLevelBOM
                    ' FlagBOMAssembliesForRemoval2 may fill oNewAssemblyList. The assemblies it
                    ' collects are then added under the window's "Unit" BOM, if the window has
                    ' one.
                    FlagBOMAssembliesForRemoval2(Common.Windows(WID), oBom, oNewAssemblyList)
                    If oBom.Name = "Unit" Then
                        oUnitAssembly = oBom
                    End If
                Next
                If Not oUnitAssembly Is Nothing Then
                    For Each oSubBom As CommonLibrary.MultilevelBom In oNewAssemblyList
                        oUnitAssembly.Add(oSubBom)
                    Next
                    For Each oBom As CommonLibrary.MultilevelBom In oUnitAssembly
                        ' The container type is the category code, except that Screens becomes
                        ' Manufactured Screens, or Purchased Screens if any part of the assembly
                        ' is a special order. For example, a Screens order whose subassembly has
                        ' one special-order part gives Purchased Screens.
                        S = Common.CategoryCode
                        If S = "Screens" Then
                            S = "Manufactured Screens"
                            For Each oPart As CommonLibrary.MultilevelBomPart In oBom.Parts
                                If oPart.SpecialOrder Then
                                    S = "Purchased Screens"
                                End If
                            Next
                        End If
                        ' Both instructions go onto the first top-level BOM, and the loose value
                        ' is derived from the first window.
                        AddNewAssembyInstruction(Common.MultiLevelBOM.Item(0), "Container Type", S)
                        Dim sLooseValue As String = GetLooseInstructionValueForComponentPartKits(Common, Common.Windows(0))
                        AddNewAssembyInstruction(Common.MultiLevelBOM.Item(0), "Loose", sLooseValue)
                    Next
                    ' A Unit BOM that still has no subassemblies after the additions is flagged
                    ' itself.
                    If oUnitAssembly.Count = 0 Then
                        oUnitAssembly.Instructions.Add(oRemoveAssemblyInstruction)
                    End If
                End If
            Next
            ' Container and loose instructions are added again for top-level BOMs that have no
            ' Container Type instruction yet.
            For Each ob As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
                Dim oPBom As New CommonLibrary.MultilevelBomList()
                FlagBOMAssembliesForRemoval2(Common.Windows(0), ob, oPBom)
                For Each ob2 As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
                    If ob.Instructions("Container Type") Is Nothing Then
                        S = Common.CategoryCode
                        If S = "Screens" Then
                            S = "Manufactured Screens"
                            For Each oPart As CommonLibrary.MultilevelBomPart In ob.Parts
                                If oPart.SpecialOrder Then
                                    S = "Purchased Screens"
                                End If
                            Next
                        End If
                        AddNewAssembyInstruction(Common.MultiLevelBOM.Item(0), "Container Type", S)
                        Dim sLooseValue As String = GetLooseInstructionValueForComponentPartKits(Common, Common.Windows(0))
                        AddNewAssembyInstruction(Common.MultiLevelBOM.Item(0), "Loose", sLooseValue)
                    End If
                Next
            Next
            ' Work-order and routing steps need the first top-level BOM to be the parent
            ' instructions assembly.
            If Common.MultiLevelBOM.Count > 0 AndAlso Common.MultiLevelBOM(0).Name = "Parent Window Assembly Instructions" Then
                Dim oPWAI As CommonLibrary.MultilevelBom = Common.MultiLevelBOM(0)
                If oPWAI.Instructions("Work Order Type") Is Nothing = False Then
                    ' Work Order Type defaults to the unit type. For a Component Part Kit,
                    ' Extension Jambs maps to Jambs and either casing type is used as written. For
                    ' example, Component Part Kit with Interior Casing/Accessories gives Interior
                    ' Casing/Accessories.
                    Dim sWOT As String = sUnitType
                    Select Case sUnitType
                        Case "Component Part Kit"
                            Select Case sCptType
                                Case "Extension Jambs"
                                    sWOT = "Jambs"
                                Case "Exterior Casing/Accessories", "Interior Casing/Accessories"
                                    sWOT = sCptType
                            End Select
                    End Select
                    oPWAI.Instructions("Work Order Type").Value = sWOT
                End If
                ' Casing, extension-jamb and mull-kit orders flag every window BOM together with
                ' all of its subassemblies.
                If bAddWrapperSubAssemblyInstruction Then
                    For WID = 0 To Common.Windows.Count - 1
                        For Each oBom As CommonLibrary.MultilevelBom In Common.Windows(WID).MultiLevelBOM
                            oBom.Instructions.Add(oRemoveAssemblyInstruction)
                            AddAssembyInstructionToAllSubassemblies(oBom, oRemoveAssemblyInstruction)
                        Next
                    Next
                    ' If the first window is not the first member of its sub-mull group, the
                    ' window BOMs, their direct children and every top-level BOM with all of its
                    ' subassemblies are flagged as well.
                    If oSMG.WIDs(0) IsNot Common.Windows(0) Then
                        For WID = 0 To Common.Windows.Count - 1
                            For Each oBom As CommonLibrary.MultilevelBom In Common.Windows(WID).MultiLevelBOM
                                oBom.Instructions.Add(oRemoveAssemblyInstruction)
                                For Each ob As CommonLibrary.MultilevelBom In oBom
                                    ob.Instructions.Add(oRemoveAssemblyInstruction)
                                Next
                            Next
                        Next
                        For Each oBom As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
                            oBom.Instructions.Add(oRemoveAssemblyInstruction)
                            AddAssembyInstructionToAllSubassemblies(oBom, oRemoveAssemblyInstruction)
                        Next
                    End If
                End If
                ' Routings are added only for unit types outside this list, such as Component Part
                ' Kit or Mull Kit.
                If sUnitType <> "Frame Only" And _
                    sUnitType <> "Sash Only" And _
                    sUnitType <> "Screen Only" And _
                    sUnitType <> "Astragal Only" And _
                    sUnitType <> "Stationary Astragal Only" And _
                    sUnitType <> "Grille Only" And _
                    sUnitType <> "Glass Only" And _
                    sUnitType <> "PDL Kit" And _
                    sUnitType <> "Complete Unit" And _
                    sUnitType <> "Jambliner Only" And _
                    sUnitType <> "Head / Sill Track Only" Then


                    ' Non-vinyl first windows get a packaging schedule and routings. Vinyl ones
                    ' get route codes on each top-level BOM except the parent instructions and
                    ' special-order paint assemblies.
                    If CSSharedFunctions.CC_IsVinyl(Common.Windows(0)) = False Then

                        'AUC Packaging Workstation
                        AddComponentPartPackagingScheduleAndRoutings(Common, Common)

                    Else

                        For Each ab As MultilevelBom In Common.MultiLevelBom

                            If ab.Name <> "Parent Window Assembly Instructions" And _
                                ab.Name <> "Special Order Paint/Stain" Then
                                Dim oRList As ArrayList = ab.Routing
                                ' The route code set depends on the first window's series. The
                                ' sub-assembly route code is added only in the wrapper case, and
                                ' only for series outside the two listed.
                                If sSeriesName <> "Teutonic Series" And sSeriesName <> "Forgent Series" Then
                                    CSSharedFunctions.BOM_AddRouteCodes(oRList, "Manawa Loose", 62, 0, 0)
                                    If bAddWrapperSubAssemblyInstruction Then
                                        CSSharedFunctions.BOM_AddRouteCodes(oRList, "Manawa Loose Sub Assemblies", 68, 0, 0)
                                    End If
                                Else
                                    CSSharedFunctions.BOM_AddRouteCodes(oRList, "Manawa Loose 2", 182, 0, 0)
                                End If
                                ' The four-slot array (indexes 0 to 3) is reused for each
                                ' workstation, and only slot 3, the workstation description,
                                ' changes between calls.
                                Dim iParameters(3) As Object
                                iParameters(0) = Common
                                iParameters(1) = Common.Windows(0)
                                iParameters(2) = ab
                                For Each oW As CommonLibrary.Scheduling.Workstation In oRList
                                    iParameters(3) = oW.Description
                                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddLeadTimeRoutingInstructionsToAssemblies", iParameters)
                                Next
                            End If


                        Next
                    End If
                End If
            End If
        End If


        ' This and the following checks run whether or not instructions were added above. Each one
        ' looks only at windows that have a Unit BOM.
        For Each oWindow As AWindow In Common.Windows
            'Case Tkt #9380 - BEGIN
            If CSSharedFunctions.CC_IsFenTechUnit(oWindow) And CSSharedFunctions.CC_IsSingleHung(oWindow) Then
                'Case Tkt #9380 - END
                Dim oUnitMultilevebom As MultilevelBom = oWindow.MultiLevelBom.Item("Unit")
                If Not oUnitMultilevebom Is Nothing Then
                    For Each oSubBom As MultilevelBom In oUnitMultilevebom
                        ' In single-hung units of this kind, Glass subassemblies described as
                        ' Glass:Keeper are flagged.
                        If oSubBom.Name = "Glass" AndAlso Not oSubBom.Instructions("Assembly Description") Is Nothing AndAlso oSubBom.Instructions("Assembly Description").Value = "Glass:Keeper" Then
                            oSubBom.Instructions.Add(oRemoveAssemblyInstruction)
                        End If
                    Next
                End If
            End If
        Next

        For Each oWindow As AWindow In Common.Windows
            ''Case Tkt #9380 - BEGIN
            If CSSharedFunctions.CC_IsFenTechUnit(oWindow) Then
                ''Case Tkt #9380 - END
                Dim oUnitMultilevebom As MultilevelBom = oWindow.MultiLevelBom.Item("Unit")
                If Not oUnitMultilevebom Is Nothing Then

                    For Each oSubBom As MultilevelBom In oUnitMultilevebom

                        ' Loose Component Parts subassemblies are flagged only when their
                        ' description matches their name.
                        If oSubBom.Name = "Loose Component Parts" _
                           AndAlso Not oSubBom.Instructions("Assembly Description") Is Nothing _
                           AndAlso oSubBom.Instructions("Assembly Description").Value = "Loose Component Parts" Then
                            oSubBom.Instructions.Add(oRemoveAssemblyInstruction)
                        End If
                    Next
                End If
            End If
        Next
        For Each oWindow As AWindow In Common.Windows
            ''Case Tkt #9380 - BEGIN
            If CSSharedFunctions.CC_IsFenTechUnit(oWindow) Then
                ''Case Tkt #9380 - END
                If GetWindowUnitType(oWindow, "") = "Frame Only" And CSSharedFunctions.CC_IsFenTechForgentCardinalGlass(oWindow) Then
                    Dim oUnitMultilevebom As MultilevelBom = oWindow.MultiLevelBom.Item("Unit")
                    If Not oUnitMultilevebom Is Nothing Then
                        For Each oSubBom As MultilevelBom In oUnitMultilevebom
                            If oSubBom.Name = "Glass" AndAlso Not oSubBom.Instructions("Assembly Description") Is Nothing Then
                                oSubBom.Instructions.Add(oRemoveAssemblyInstruction)
                            End If
                        Next
                    End If
                End If
            End If
        Next
        'Case Tkt #5289 - BEGIN
        For Each oSubBom As MultilevelBom In Common.MultiLevelBOM

            ' Accessory Pack and Automation Kit BOMs with no parts are flagged.
            If oSubBom.Name = "Accessory Pack" Then
                If oSubBom.Parts.Count = 0 Then
                    oSubBom.Instructions.Add(oRemoveAssemblyInstruction)
                End If
            ElseIf oSubBom.Name = "Automation Kit" Then
                If oSubBom.Parts.Count = 0 Then
                    oSubBom.Instructions.Add(oRemoveAssemblyInstruction)
                End If
            End If
        Next
        'Case Tkt #5289 - END

        If Common.MultiLevelBOM.Count > 0 Then 'TkT #7057 Added this condition
            ' The wrapping filter runs last, so it sees every flag set above. The count check
            ' keeps Item(0) from being read on an empty list.
            AFilterWrappingBOMAssemblies(Common, Common.MultiLevelBOM.Item(0))
        End If
    End Sub

    ''' <summary>
    ''' Returns the unit type of one window and sets sCptType to its component part type, as
    ''' FlagBOMAssembliesForRemoval reads them.
    ''' </summary>
    Private Function GetWindowUnitType(ByVal oWindow As AWindow, ByRef sCptType As String) As String
        ' When this check holds and Replacement Item is answered, that answer replaces the unit
        ' type.
        Dim bIsFentech As Boolean = CSSharedFunctions.CC_IsFieldService(oWindow)
        Dim sUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        sCptType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True, "")
        ' The component part type falls back to the replacement question when the first answer is
        ' empty.
        If (sCptType = "") Then
            sCptType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type", True, "")
        End If
        Dim ReplacementUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True, "")
        If bIsFentech And ReplacementUnitType <> "" Then
            sUnitType = ReplacementUnitType
        End If
        ' Jambs Only and PDL Kit override any unit type. For example, Unit Type Complete Unit with
        ' component part type PDL Kit returns PDL Kit.
        Select Case sCptType
            Case "Jambs Only", "PDL Kit"
                sUnitType = sCptType
        End Select
        Return sUnitType
    End Function

End Class
