' Attaches routings, report instructions and parts lists to multilevel bills of materials once
' sub-assemblies exist, and moves master routing steps to paint-shop work centers. The main entry
' first walks the shared top-level BOM, pairing each order with the first window, then walks every
' window's own BOM, passing each order to a series of per-product helpers. The work-center pass
' gathers top-level orders from window BOMs, window-set additional lines and shared additional
' lines. For each order it rewrites matching routing steps when a recursive search finds a wood
' part on a paint-shop route. Common is late-bound in two entry points and typed as VSACommon in
' the third.
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.LanguageExtensions
Imports ZALDETIA.BusinessEntities
Imports ZALDETIA.BusinessEntities.AccountingExtensions


Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Top-level orders belong to no window, so the first window is passed wherever a helper needs
    ''' window context.
    ''' </summary>
    Public Sub AddRoutingsAndInstructions_AfterSubAssembliesCreated(ByVal Common As Object)
        'Changes on 04-28-2014 CR-864
        'Adding 1160W Part List for Wood Part
        For Each oOrder As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
            BradedorAccessories_AddRoutingAndReportInstructions(Common, oOrder)
            BradedorManualMetalCutting_AddRoutingAndReportInstructions(Common, Common.Windows(0), oOrder)

            ' Only orders whose name exactly matches one of these three strings get a parts list
            ' here; all others just pass through to the helpers before and after.
            If oOrder.Name = "Exterior Casing/Accessories" Then
                Dim productionLine_Wrapping As String
                productionLine_Wrapping = GetProductionLine_Wrapping_Wood(Common, oOrder)
                ' The miter-saw list is skipped only when the wrapping production line is one of
                ' the two radius assemblies; any other returned value still gets the list.
                If Not (productionLine_Wrapping = ("Radius and Direct Set Assembly") Or productionLine_Wrapping = ("Radius Door Assembly")) Then
                    Add_1160W_MiterSawCutPartsList(Common, oOrder)
                End If
            ElseIf oOrder.Name = "Mull Components" Then
                ' Each direct child of the mull order gets its own vinyl fabrication list, paired
                ' with the first window rather than a particular one.
                For Each Mull As CommonLibrary.MultilevelBom In oOrder
                    Add_1196W_VinylFabricationPartsList(Common.Windows(0), Mull)
                Next
            ElseIf oOrder.Name = "Skid Board" Then
                Add_1346M_SkidBoardPartsList(Common, oOrder)
            End If

            VistaLuxe_2Point0_AddRoutingsAndReportInstructions(Common, Common.windows(0), oOrder)
        Next

        ' Second pass: the same routing helpers run per window with the owning window, plus the
        ' label, releasing view and cutting lists that apply to window BOMs.
        For Each oWindow As ParadigmPlus.AWindow In Common.Windows
            For Each oOrder As CommonLibrary.MultilevelBom In oWindow.MultiLevelBOM
                BradedorAccessories_AddRoutingAndReportInstructions(Common, oOrder)
                BradedorManualMetalCutting_AddRoutingAndReportInstructions(Common, oWindow, oOrder)
                BradedorPanelStamping_AddReportInstructions(Common, oWindow, oOrder)
                If oWindow.SeriesName = "Forgent Series" Then
                    ' The series test reads this window, but the helper is given the first window
                    ' as its window argument.
                    ForgentVinyl_Wood_AddRoutingAndReportInstructions(Common, Common.Windows(0), oOrder)
                End If
                Add_1119W_PDLCartLabel(oWindow, oOrder)
                Add_PDLReleasingView(oWindow, oOrder)
                Add_1196W_VinylFabricationPartsList(oWindow, oOrder)
                Add_1209W_DoubleHungMetalCutting(oWindow, oOrder)
                Add_1316W_CasementMetalCutting(oWindow, oOrder)
                VistaLuxe_2Point0_AddRoutingsAndReportInstructions(Common, oWindow, oOrder)
                BradedorBeadCutting_AddRoutingsAndReportInstructions(Common, oWindow, oOrder)
            Next
        Next
        ' The count check means an empty window list skips the series test. Otherwise the first
        ' window's series decides whether every top-level order also gets the wood routing.
        If Common.windows.Count > 0 Then
            If Common.windows(0).SeriesName = "Forgent Series" Then
                For Each oOrder As CommonLibrary.MultilevelBom In Common.MultilevelBom
                    ForgentVinyl_Wood_AddRoutingAndReportInstructions(Common, Common.Windows(0), oOrder)
                Next

            End If

        End If


    End Sub
    ''' <summary>
    ''' Only top-level orders from each source are handed on. The helper changes that order's own
    ''' routing and searches its sub-assemblies only to decide whether to.
    ''' </summary>
    Public Sub ChangeMasterScheduleWorkCenterForPaintShopCapacity(ByVal Common As VSACommon)
        Dim i As Integer
        For Each oWindow As ParadigmPlus.AWindow In Common.Windows
            For Each oOrder As CommonLibrary.MultilevelBom In oWindow.MultiLevelBOM
                ChangeMasterScheduleWorkCenterForPaintShopCapacity2(Common, oOrder)
            Next
        Next
        ' Window sets contribute through their parent group's additional lines, which are walked
        ' by index.
        For Each oWindowSet As Windowset In Common.WindowSets
            'Changes on 08-12-2014 CR-1030
            'Removed STR Item
            For i = 0 To oWindowSet.ParentWindowGroup.AdditionalLines.Count - 1
                For Each oOrder As CommonLibrary.MultilevelBom In oWindowSet.ParentWindowGroup.AdditionalLines(i).MultiLevelBOM
                    ChangeMasterScheduleWorkCenterForPaintShopCapacity2(Common, oOrder)
                Next
            Next

        Next
        For i = 0 To Common.AdditionalLines.Count - 1
            For Each oOrder As CommonLibrary.MultilevelBom In Common.AdditionalLines(i).MultiLevelBOM
                ChangeMasterScheduleWorkCenterForPaintShopCapacity2(Common, oOrder)
            Next
        Next

    End Sub
    ''' <summary>
    ''' Each routing step falls into one of two cases. A listed master step gets the " Paint Shop"
    ''' suffix and a new ID when a paint-shop wood part exists anywhere in the tree. A step already
    ''' ending in the suffix has its matching leadtime instruction renamed to follow it.
    ''' </summary>
    Private Sub ChangeMasterScheduleWorkCenterForPaintShopCapacity2(ByVal Common As VSACommon, ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim oRoutingStep As Scheduling.Workstation
        For Each oRoutingStep In oAssembly.Routing
            Dim routingStepName As String = oRoutingStep.Name
            Select Case routingStepName
                Case "Bradedor Casement Loose Sash Master", "Bradedor Casement Master", "Bradedor Casement Ultra Single Box Master", _
                    "Bradedor Double Hung Loose Sash Master", "Bradedor Double Hung Master", "Bradedor French Casement Master", _
                    "Bradedor Push Out Casement Master", "Bradedor Radius and Direct Set Master", "Bradedor Radius Door Master", _
                    "Bradedor Sliding Patio Master", "Bradedor Sliding Window Master", "Bradedor Swing Door Master", "Bradedor Door Transom Master"
                    'Changes on 04-22-2014 CR-862
                    'Verify that Any Sub-Assembly Route to Wood Paint Shop
                    ' If Component has Wood Panels 800D
                    Dim IsRoutedToBradedorPaintShop As Boolean = False

                    ' The flag starts False for each matching step and is passed ByRef, so the
                    ' recursive search can stop once it is set. A fresh search therefore runs for
                    ' every matching step.
                    If Me.CheckIfAnySubAssemblyRoutedToBradedorPaintShop(oAssembly, IsRoutedToBradedorPaintShop) Then 'if True, Any Sub Assembly Routed To Paint Shop
                        Dim oInstruction As CommonLibrary.MultilevelBomInstruction
                        ' The instruction key is built from the step's current name, so this
                        ' lookup must run before the step name gets its suffix below. For example,
                        ' step "Bradedor Casement Master" finds "Leadtime Bradedor Casement
                        ' Master", which becomes "Leadtime Bradedor Casement Master Paint Shop".
                        If Not oAssembly.Instructions("Leadtime " & oRoutingStep.Name) Is Nothing Then
                            oInstruction = oAssembly.Instructions("Leadtime " & oRoutingStep.Name)
                            oInstruction.Name = oInstruction.Name & " Paint Shop"
                        End If
                        ' Switches on the name captured before any renaming, giving each listed
                        ' master its own ID. The IDs run consecutively in the same order as the
                        ' outer case list.
                        Select Case routingStepName
                            Case "Bradedor Casement Loose Sash Master"
                                oRoutingStep.ID = 1000163
                            Case "Bradedor Casement Master"
                                oRoutingStep.ID = 1000164
                            Case "Bradedor Casement Ultra Single Box Master"
                                oRoutingStep.ID = 1000165
                            Case "Bradedor Double Hung Loose Sash Master"
                                oRoutingStep.ID = 1000166
                            Case "Bradedor Double Hung Master"
                                oRoutingStep.ID = 1000167
                            Case "Bradedor French Casement Master"
                                oRoutingStep.ID = 1000168
                            Case "Bradedor Push Out Casement Master"
                                oRoutingStep.ID = 1000169
                            Case "Bradedor Radius and Direct Set Master"
                                oRoutingStep.ID = 1000170
                            Case "Bradedor Radius Door Master"
                                oRoutingStep.ID = 1000171
                            Case "Bradedor Sliding Patio Master"
                                oRoutingStep.ID = 1000172
                            Case "Bradedor Sliding Window Master"
                                oRoutingStep.ID = 1000173
                            Case "Bradedor Swing Door Master"
                                oRoutingStep.ID = 1000174
                            Case "Bradedor Door Transom Master"
                                oRoutingStep.ID = 1000175
                        End Select

                        ' With the suffix appended, a later pass sees this step under Case Else
                        ' instead of the master list, so the ID is not reassigned.
                        oRoutingStep.Name = oRoutingStep.Name & " Paint Shop"
                    End If
                Case Else
                    If oRoutingStep.Name.EndsWith("Paint Shop") Then
                        ' Strips the suffix to find the leadtime instruction under its old name.
                        ' Once that instruction has been renamed the lookup yields Nothing, so
                        ' repeating the pass leaves names unchanged.
                        If Not oAssembly.Instructions("Leadtime " & Replace(oRoutingStep.Name, " Paint Shop", "")) Is Nothing Then
                            Dim oInstruction As CommonLibrary.MultilevelBomInstruction
                            oInstruction = oAssembly.Instructions("Leadtime " & Replace(oRoutingStep.Name, " Paint Shop", ""))
                            oInstruction.Name = oInstruction.Name & " Paint Shop"
                        End If
                    End If
            End Select
        Next
    End Sub
    'Changes on 04-22-2014 CR-862
    ' Verify that any Sub-Assembly Route to Wood Paint Shop
    ' If Component Has Wood Panels 800D
    Private Function CheckIfAnySubAssemblyRoutedToBradedorPaintShop(ByVal oAssembly As CommonLibrary.MultilevelBom, ByRef bIsRoutedToBradedorPaintShop As Boolean) As Boolean

        'Check the Wood Panel
        'Check Wood Panel Assembly BOM Contains 800D
        If bIsRoutedToBradedorPaintShop Then Return True
        ' An assembly qualifies when it carries the paint-shop route code and its first part's
        ' "Part Class" instruction reads "Wood Part". Only Parts(0) is examined, so a wood part
        ' later in the list does not count.
        If BOM_CheckRouteCodeExist(oAssembly, "Bradedor Paint Shop") Then
            Dim oPart As CommonLibrary.MultilevelBomPart = oAssembly.Parts(0)
            If Not oPart Is Nothing Then
                Dim strPartClass As String = GetInstructionValues(oPart.Instructions("Part Class"))
                Select Case strPartClass
                    Case "Wood Part"
                        bIsRoutedToBradedorPaintShop = True
                        Return bIsRoutedToBradedorPaintShop
                End Select
            End If
        End If
        ' Recurses depth-first into each child. The return value is ignored because the result
        ' flows back through the ByRef flag. Once the flag is set, every remaining call returns at
        ' its first check.
        For Each oAss As CommonLibrary.MultilevelBom In oAssembly
            Call CheckIfAnySubAssemblyRoutedToBradedorPaintShop(oAss, bIsRoutedToBradedorPaintShop)

        Next
        ' This is False only when no assembly in this subtree qualified and the flag was not
        ' already set on entry.
        Return bIsRoutedToBradedorPaintShop
    End Function
    ''' <summary>
    ''' Same two-pass shape as the main entry, in reverse order: window BOMs with their own window
    ''' first, then top-level orders with the first window.
    ''' </summary>
    Public Sub AddBradedorRadiusUnitRoutingsAndInstructions(ByVal Common As Object)
        For Each oWindow As ParadigmPlus.AWindow In Common.Windows
            For Each oOrder As CommonLibrary.MultilevelBom In oWindow.MultiLevelBOM
                BradedorRadius_AddRoutingAndReportInstructions(Common, oWindow, oOrder)
            Next
        Next
        For Each oOrder As CommonLibrary.MultilevelBom In Common.MultiLevelBOM
            BradedorRadius_AddRoutingAndReportInstructions(Common, Common.windows(0), oOrder)
        Next
    End Sub

End Class
