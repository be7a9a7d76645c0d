' Adds planning routes, leadtime instructions and order-level instructions to the multilevel bills
' of materials of an order. Several methods walk the same sources: the order's own top-level
' assemblies, each window's assemblies, the additional lines under each window set's parent group,
' and the order's own additional lines. For each top-level assembly they call a per-assembly
' helper, passing the line the assembly belongs to and the main order. The routing and
' client-grouping helpers act only on assemblies named "Common Instructions". Product-type checks
' always read the main order's first window, so an additional line is routed according to the main
' order's product.
Imports TormeVex
Imports ZALDETIA.DataLayer
Imports WeltaRia.UserObjectLibrary
Imports WeltaRia
Imports WeltaRia.NewToolbarLibrary
Imports WeltaRia.WindowClassLibrary

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region " Variables "

#End Region

#Region " Methods "

#Region "                   Custom Script Methods                   "

#End Region

#Region "                   Custom Overridden System Methods        "

#End Region

#Region "                   Standard System Methods                 "

    ''' <summary>
    ''' Sends every top-level "Common Instructions" assembly in the order to one planning schedule.
    ''' Only top-level assemblies are passed on, so a "Common Instructions" assembly nested inside
    ''' another assembly is never routed.
    ''' </summary>
    Private Sub RouteCommonInstructionsAssemblyToPlanningSchedule( _
        ByVal common As WeltaRia.VSACommon)

        Dim oAssemblyCommon As CommonLibrary.MultilevelBom

        Dim aWindow As WeltaRia.AWindow
        Dim oAssembly As CommonLibrary.MultilevelBom
        Dim oWindowSet As WeltaRia.Windowset
        Dim i As Integer
        Dim j As Integer
        Dim oPart As CommonLibrary.MultilevelBom
        Dim oassembly2 As CommonLibrary.MultilevelBom

        ' For the order's own assemblies and window assemblies, the order is passed as both the
        ' owning line and the main order.
        For Each oAssemblyCommon In common.MultiLevelBOM
            RouteCommonInstructionsAssemblyToPlanningSchedule2(oAssemblyCommon, common, common)
        Next

        For Each aWindow In common.Windows
            If Not aWindow.MultiLevelBOM Is Nothing Then
                For Each oAssembly In aWindow.MultiLevelBOM
                    RouteCommonInstructionsAssemblyToPlanningSchedule2(oAssembly, common, common)
                Next
            End If
        Next

        ' For an additional line, the line itself is passed as the owning line, so its
        ' ManufacturingBranchName drives the Bradedor exception below, while the main order still
        ' supplies the window checks.
        For Each oWindowSet In common.WindowSets
            For i = 0 To oWindowSet.ParentWindowGroup.AdditionalLines.Count - 1
                For Each oPart In oWindowSet.ParentWindowGroup.AdditionalLines(i).MultiLevelBOM
                    RouteCommonInstructionsAssemblyToPlanningSchedule2(oPart, oWindowSet.ParentWindowGroup.AdditionalLines(i), common)
                Next
            Next
        Next

        For j = 0 To common.AdditionalLines.Count - 1
            For Each oassembly2 In common.AdditionalLines(j).MultiLevelBOM
                RouteCommonInstructionsAssemblyToPlanningSchedule2(oassembly2, common.AdditionalLines(j), common)
            Next
        Next

    End Sub


    ''' <summary>
    ''' Picks a branch for one assembly and appends that branch's planning route code and a zero
    ''' "Leadtime … Planning" instruction. Assemblies with any other name are left untouched, and
    ''' nothing is recursed into.
    ''' </summary>
    Private Sub RouteCommonInstructionsAssemblyToPlanningSchedule2( _
        ByVal oAssembly As TormeVex.MultilevelBom, ByRef Common As WeltaRia.AVSACommon, ByRef MainCommon As WeltaRia.AVSACommon)
        If oAssembly.Name = "Common Instructions" Then
            ' The plant defaults to Bradedor. The checks below run in order, so a later match
            ' overrides an earlier one, and Vivante always wins.
            Dim strBEBranchCode As String = "Bradedor"
            Dim Win As WeltaRia.AWindow
            Dim strManufacturingLocation As String
            Dim strcurrentManufacturingValue As String
            ' Reading MainCommon.Windows(0) requires the main order to have at least one window,
            ' even when routing an additional line.
            Win = MainCommon.Windows(0)
            strManufacturingLocation = CSSharedFunctions.GetQuestionCurrentBackEndValue(Win, "Internal Use", "Manufacturing Location", True, "")
            ' This is read from the line being routed, so an additional line whose branch is
            ' already Bradedor stays in Bradedor even when the main order is vinyl.
            strcurrentManufacturingValue = Common.ManufacturingBranchName
            ' Example: if the location answer is "Manawa" and the line's branch is "Bradedor", the
            ' vinyl check below does not change the result, so the line still goes to Manawa. The
            ' Bradedor exception only blocks the move that the vinyl check makes.
            If strManufacturingLocation = "Manawa" Then
                strBEBranchCode = "Manawa"
            End If
            ' Vinyl windows and stand-alone vinyl extrusion parts move to Manawa unless they are
            ' corner sections or the current manufacturing branch is Bradedor.
            If CSSharedFunctions.CC_IsVinyl(MainCommon.Windows(0)) Or (CSSharedFunctions.CC_IsStandAloneComponentPartsVinylExtrusion(MainCommon.Windows(0))) Then
                If Not CSSharedFunctions.CC_IsCornerSection(MainCommon.Windows(0)) Then
                    If strcurrentManufacturingValue <> "Bradedor" Then
                        strBEBranchCode = "Manawa"
                    End If
                End If
            End If
            If CSSharedFunctions.CC_IsVivante(MainCommon.Windows(0)) Then
                strBEBranchCode = "Fort Collins"
            End If
            'only add if the Common Instructions is being manufactured
            Dim route As System.Collections.ArrayList
            ' Because the two tests are joined with Or, the route is skipped only when the
            ' manufacturing override is "Not Manufactured" and the shipping override is also "Not
            ' Shipped". If the manufacturing override is "Not Manufactured" but the shipping
            ' override is anything else, the route is still added.
            If Not (GetInstructionValues(oAssembly.Instructions("Manufacturing Branch Override")) = "Not Manufactured") Or Not (GetInstructionValues(oAssembly.Instructions("Shipping Branch Override")) = "Not Shipped") Then
                route = oAssembly.Routing
                ' strBEBranchCode can only hold one of these three values, so exactly one case
                ' runs whenever the route is added.
                Select Case strBEBranchCode
                    Case "Bradedor"
                        CSSharedFunctions.BOM_AddRouteCodes(route, "Bradedor Planning", 219, 0, 0)
                        AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Planning", 0)
                    Case "Manawa"
                        CSSharedFunctions.BOM_AddRouteCodes(route, "Manawa Planning", 220, 0, 0)
                        AddNewAssembyInstruction(oAssembly, "Leadtime Manawa Planning", 0)
                    Case "Fort Collins"
                        CSSharedFunctions.BOM_AddRouteCodes(route, "Fort Collins Planning", 221, 0, 0)
                        AddNewAssembyInstruction(oAssembly, "Leadtime Fort Collins Planning", 0)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds order-level instructions: client groupings and the support person on "Common
    ''' Instructions" assemblies, export code and description on the first top-level assembly, and
    ''' all window capacity information merged onto that same first assembly.
    ''' </summary>
    Private Sub AddAssemblyInstructionsToAllCommonInstrucitonAssembliesInTheBOM( _
        ByVal common As WeltaRia.VSACommon)

        Dim oAssemblyCommon As CommonLibrary.MultilevelBom
        Dim oInstructionExportCode As CommonLibrary.MultilevelBomInstruction
        Dim oInstructionExportDescription As CommonLibrary.MultilevelBomInstruction
        Dim sCode As String
        Dim sDescription As String
        Dim sResults() As String
        Dim aWindow As WeltaRia.AWindow
        Dim oAssembly As CommonLibrary.MultilevelBom
        Dim sValue As String
        Dim oInstruction As TormeVex.MultilevelBomInstruction
        Dim oWindowSet As WeltaRia.Windowset
        Dim i As Integer
        Dim j As Integer
        Dim oPart As CommonLibrary.MultilevelBom
        Dim oassembly2 As CommonLibrary.MultilevelBom

        For Each oAssemblyCommon In common.MultiLevelBOM
            AddAssociatedClientGroupingsAssemblyInstruction(oAssemblyCommon, common, common)
            Dim ExportCode As String
            ' The export string is recalculated for every top-level assembly, but it is only
            ' stored when the loop reaches MultiLevelBOM(0).
            ExportCode = CSSharedFunctions.CustomString("ReturnExportCode", common, common.Windows(0))
            sCode = ""
            sDescription = ""
            ' Example: "ABC|Door kit" gives the code "ABC" and the description "Door kit". A
            ' string with no "|" gives UBound 0, so both values stay empty. The two UBound tests
            ' are equivalent, so the code and the description are always set together.
            sResults = Split(ExportCode, "|")
            If UBound(sResults) > 0 Then
                sCode = sResults(0)
            End If
            If UBound(sResults) >= 1 Then
                sDescription = sResults(1)
            End If
            ' Both instructions go on MultiLevelBOM(0) once, when the loop is on that assembly,
            ' and they are added even when empty.
            If oAssemblyCommon Is common.MultiLevelBOM(0) Then
                oInstructionExportCode = New TormeVex.MultilevelBomInstruction("Export Code", sCode)
                common.MultiLevelBOM(0).Instructions.Add(oInstructionExportCode)
                oInstructionExportDescription = New TormeVex.MultilevelBomInstruction("Export Description", sDescription)
                common.MultiLevelBOM(0).Instructions.Add(oInstructionExportDescription)
            End If
        Next

        For Each aWindow In common.Windows
            If Not aWindow.MultiLevelBOM Is Nothing Then
                For Each oAssembly In aWindow.MultiLevelBOM
                    AddAssociatedClientGroupingsAssemblyInstruction(oAssembly, common, common)
                    ' Capacity values from every window assembly collect on the order's first
                    ' assembly, separated by ":". Example: if that assembly already has "A" and
                    ' two windows give "B" and "C", the result is "A:B:C". If that assembly has no
                    ' such instruction yet, the first value creates it.
                    sValue = GetInstructionValues(oAssembly.Instructions("Capacity Information"))
                    If sValue <> "" Then
                        If common.MultiLevelBOM.Count > 0 Then
                            If Not common.MultiLevelBOM(0) Is Nothing Then
                                oInstruction = common.MultiLevelBOM(0).Instructions("Capacity Information")
                                If oInstruction Is Nothing Then
                                    AddNewAssembyInstruction(common.MultiLevelBOM(0), "Capacity Information", sValue)
                                Else
                                    oInstruction.Value = oInstruction.Value & ":" & sValue
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Next

        For Each oWindowSet In common.WindowSets
            For i = 0 To oWindowSet.ParentWindowGroup.AdditionalLines.Count - 1
                For Each oPart In oWindowSet.ParentWindowGroup.AdditionalLines(i).MultiLevelBOM
                Next
            Next
        Next

        For j = 0 To common.AdditionalLines.Count - 1
            For Each oassembly2 In common.AdditionalLines(j).MultiLevelBOM
            Next
        Next

    End Sub

    ''' <summary>
    ''' Acts only on an assembly named "Common Instructions". It may add two instructions: the
    ''' integration IDs of the client groupings on the first window of Common, and the current
    ''' user's name.
    ''' </summary>
    Private Sub AddAssociatedClientGroupingsAssemblyInstruction( _
        ByVal oAssembly As TormeVex.MultilevelBom, ByRef Common As WeltaRia.AVSACommon, ByRef MainCommon As WeltaRia.AVSACommon)
        Dim strAssociatedClientGroupings As String
        Dim aIGC As TormeVex.ClientGrouping
        Dim strAssociatedName As String
        If oAssembly.Name = "Common Instructions" Then
            If Not Common.Windows(0) Is Nothing Then
                If Not Common.Windows(0).clientInfo Is Nothing Then
                    If Not Common.Windows(0).clientInfo.Groupings Is Nothing Then
                        strAssociatedClientGroupings = ""
                        ' Each ID is followed by ";", and a missing ID is written as "BLANK ID;".
                        ' Example: IDs 12, none and 7 give "12;BLANK ID;7;". An empty groupings
                        ' collection still adds the instruction, with an empty value.
                        For Each aIGC In Common.Windows(0).clientInfo.Groupings
                            If Not aIGC.IntegrationID Is Nothing Then
                                strAssociatedClientGroupings = strAssociatedClientGroupings & aIGC.IntegrationID.ToString & ";"
                            Else
                                strAssociatedClientGroupings = strAssociatedClientGroupings & "BLANK ID;"
                            End If
                        Next
                        AddNewAssembyInstruction(oAssembly, "Associated Client Groupings", strAssociatedClientGroupings)
                    End If
                End If
            End If
            ' This check is separate from the window checks above, so the support person is added
            ' even when the window has no client information.
            If Not UserObject Is Nothing Then
                strAssociatedName = UserObject.UserName.ToString
                AddNewAssembyInstruction(oAssembly, "Customer Support Person", strAssociatedName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' For each line that contains a make-to-order wood part, adds the Bradedor Wood Parts Master
    ''' route and a leadtime instruction of 3. Lines are checked in this order: the main order, the
    ''' additional lines under each window set, then the order's own additional lines. Each line is
    ''' checked and marked on its own.
    ''' </summary>
    Private Sub AddBradedorWoodPartsMasterToCommonInstructions( _
    ByVal Common As WeltaRia.VSACommon)

        Dim aAssembly As TormeVex.MultilevelBom
        If CheckIfMTOWoodPartInWorkOrder(Common) Then
            If Not Common.MultiLevelBOM Is Nothing Then
                If Common.MultiLevelBOM.Count > 0 Then
                    ' The route goes on the line's first top-level assembly, whatever its name,
                    ' not necessarily the "Common Instructions" assembly.
                    aAssembly = Common.MultiLevelBOM(0)
                    CSSharedFunctions.BOM_AddRouteCodes(aAssembly.Routing, "Bradedor Wood Parts Master", 221, 0, 0)
                    AddNewAssembyInstruction(aAssembly, "Leadtime Bradedor Wood Parts Master", 3)
                End If
            End If
        End If

        Dim aWindowSet As WeltaRia.Windowset
        Dim i As Integer
        Dim assembly1 As TormeVex.MultilevelBom
        Dim j As Integer
        Dim assembly2 As TormeVex.MultilevelBom

        ' A window set's additional line is marked only if it contains the part itself. The main
        ' order having one does not carry over.
        For Each aWindowSet In Common.WindowSets
            For i = 0 To aWindowSet.ParentWindowGroup.AdditionalLines.Count - 1
                If CheckIfMTOWoodPartInWorkOrder(aWindowSet.ParentWindowGroup.AdditionalLines(i)) Then
                    If Not aWindowSet.ParentWindowGroup.AdditionalLines(i).MultiLevelBOM Is Nothing Then
                        If aWindowSet.ParentWindowGroup.AdditionalLines(i).MultiLevelBOM.Count > 0 Then
                            assembly1 = aWindowSet.ParentWindowGroup.AdditionalLines(i).MultiLevelBOM(0)
                            CSSharedFunctions.BOM_AddRouteCodes(assembly1.Routing, "Bradedor Wood Parts Master", 221, 0, 0)
                            AddNewAssembyInstruction(assembly1, "Leadtime Bradedor Wood Parts Master", 3)
                        End If
                    End If
                End If
            Next
        Next

        For j = 0 To Common.AdditionalLines.Count - 1
            If CheckIfMTOWoodPartInWorkOrder(Common.AdditionalLines(j)) Then
                If Not Common.AdditionalLines(j).MultiLevelBOM Is Nothing Then
                    If Common.AdditionalLines(j).MultiLevelBOM.Count > 0 Then
                        assembly2 = Common.AdditionalLines(j).MultiLevelBOM(0)
                        CSSharedFunctions.BOM_AddRouteCodes(assembly2.Routing, "Bradedor Wood Parts Master", 221, 0, 0)
                        AddNewAssembyInstruction(assembly2, "Leadtime Bradedor Wood Parts Master", 3)
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Searches the line's top-level assemblies first, then each window's assemblies, and stops at
    ''' the first make-to-order wood part found. The line's own additional lines and window sets are
    ''' not searched.
    ''' </summary>
    Private Function CheckIfMTOWoodPartInWorkOrder( _
    ByVal common As WeltaRia.VSACommon) _
    As Boolean

        Dim bHasMTOWoodPart As Boolean = False
        ' common.MultiLevelBOM is enumerated without a Nothing check, so it must be set before
        ' this is called.
        For Each oAssembly As TormeVex.MultilevelBom In common.MultiLevelBOM
            bHasMTOWoodPart = CheckIfMTOWoodPartInWorkOrder2(oAssembly, bHasMTOWoodPart)
            If bHasMTOWoodPart Then
                Exit For
            End If
        Next

        ' The window search runs only when the top-level search found nothing.
        If bHasMTOWoodPart = False Then
            If common.Windows.Count > 0 Then
                For Each aWindow As WeltaRia.AWindow In common.Windows
                    If Not aWindow.MultiLevelBOM Is Nothing Then
                        For Each oAssembly As TormeVex.MultilevelBom In aWindow.MultiLevelBOM
                            bHasMTOWoodPart = CheckIfMTOWoodPartInWorkOrder2(oAssembly, bHasMTOWoodPart)
                            If bHasMTOWoodPart Then
                                Exit For
                            End If
                        Next
                    End If
                    ' This second exit is needed because the inner Exit For leaves only the
                    ' assembly loop, not the window loop.
                    If bHasMTOWoodPart Then
                        Exit For
                    End If
                Next
            End If
        End If

        Return bHasMTOWoodPart

    End Function

    ''' <summary>
    ''' Depth-first search: checks this assembly's own parts, then recurses into each child assembly
    ''' it enumerates. It returns True at the first part whose ID is exactly "MakeToOrderWoodPart",
    ''' at any depth. The result comes only from that search.
    ''' </summary>
    Private Function CheckIfMTOWoodPartInWorkOrder2( _
    ByVal oAssembly As TormeVex.MultilevelBom, ByVal bHasMTOWoodPart As Boolean) _
    As Boolean

        For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
            If oPart.ID = "MakeToOrderWoodPart" Then
                Return True
            End If
        Next

        ' The assembly is enumerated directly, and each item is treated as a child MultilevelBom.
        ' The recursion ends at assemblies that have no children.
        For Each omtobom As TormeVex.MultilevelBom In oAssembly
            If CheckIfMTOWoodPartInWorkOrder2(omtobom, bHasMTOWoodPart) Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' The parameter has no declared type, so it is Object and each member access on it is late
    ''' bound. This only compiles with Option Strict Off, and a missing member fails at run time
    ''' instead of at compile time.
    ''' </summary>
    Private Sub SetWarehouseLocationsToPerpetualInternalParts(ByVal common)

        Dim oAssemblyCommon As CommonLibrary.MultilevelBom
        Dim aWindow As WeltaRia.AWindow
        Dim oAssembly As CommonLibrary.MultilevelBom
        Dim oWindowSet As WeltaRia.Windowset
        Dim i As Integer
        Dim j As Integer
        Dim oPart As CommonLibrary.MultilevelBom
        Dim oassembly2 As CommonLibrary.MultilevelBom

        ' The traversal matches the routing method: the order's own assemblies and window
        ' assemblies pass the order twice, and each additional line passes itself followed by the
        ' main order.
        For Each oAssemblyCommon In common.MultiLevelBOM
            SetWarehouseLocationsToPerpetualInternalParts2(oAssemblyCommon, common, common)
        Next

        For Each aWindow In common.Windows
            If Not aWindow.MultiLevelBOM Is Nothing Then
                For Each oAssembly In aWindow.MultiLevelBOM
                    SetWarehouseLocationsToPerpetualInternalParts2(oAssembly, common, common)
                Next
            End If
        Next

        For Each oWindowSet In common.WindowSets
            For i = 0 To oWindowSet.ParentWindowGroup.AdditionalLines.Count - 1
                For Each oPart In oWindowSet.ParentWindowGroup.AdditionalLines(i).MultiLevelBOM
                    SetWarehouseLocationsToPerpetualInternalParts2(oPart, oWindowSet.ParentWindowGroup.AdditionalLines(i), common)
                Next
            Next
        Next

        For j = 0 To common.AdditionalLines.Count - 1
            For Each oassembly2 In common.AdditionalLines(j).MultiLevelBOM
                SetWarehouseLocationsToPerpetualInternalParts2(oassembly2, common.AdditionalLines(j), common)
            Next
        Next

    End Sub

#End Region

#End Region

End Class
