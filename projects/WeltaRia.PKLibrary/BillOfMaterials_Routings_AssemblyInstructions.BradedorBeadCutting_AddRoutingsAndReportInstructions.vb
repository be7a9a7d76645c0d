' Walks a multilevel bill of materials for one window and marks assemblies and parts with route
' codes, leadtime instructions and report instructions (cut lists, parts lists, labels, barcodes),
' choosing them from the window's answers, its production line and each part's type, class and
' colour. Each routine handles the given assembly and then recurses into its children, changing
' the tree in place, so later routines see what earlier ones added.
' VistaLuxe_2Point0_AddRoutingsAndReportInstructions runs the VistaLuxe steps in a fixed sequence,
' each over the whole tree. Route codes are mostly added only when BOM_CheckRouteCodeExist reports
' them absent, so one assembly gets one route code and one leadtime per route however many parts
' qualify.
#Region " Imports "

Imports System
Imports System.Collections
Imports System.Math
Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports WeltaRia
Imports TormeVex
Imports TormeVex.BomImportExport
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.DataAccessLibrary
Imports WeltaRia.PKLibrary.BOMLib
Imports WeltaRia.VSAPKLibrary
#End Region

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region " Assembly Instructions / Desktop Reports / WorkFiles "

    ''' <summary>
    ''' Adds bead cutting routing to glazing bead assemblies. Radius head and vinyl windows get
    ''' nothing, and because those checks sit above the recursion, the whole tree is skipped for
    ''' them.
    ''' </summary>
    Public Sub BradedorBeadCutting_AddRoutingsAndReportInstructions(ByVal Common As VSACommon, oWindow As AWindow, oAssembly As MultilevelBom)
        'Assembly Instructions
        If CSSharedFunctions.CC_IsRadiusHead(oWindow) Then
            'No Leadtime Needed because all are to go thru PEL
        Else
            ' The vinyl check comes after the radius head check, so a window that is both takes
            ' the first branch; the result is the same empty action.
            If CSSharedFunctions.CC_IsVinyl(oWindow) Then
                'No Leadtime Needed because all are to go thru PEL
            Else
                ' Reset for each assembly visited, so one qualifying assembly does not mark its
                ' children.
                Dim bHasBeadCutting As Boolean = False

                ' An empty "Glazing Bead" assembly is never routed, since there would be no parts
                ' to put on the cut list.
                If oAssembly.Name = "Glazing Bead" AndAlso oAssembly.Parts.Count > 0 Then
                    ' Stand-alone component part orders are judged by the "Part Category" answer
                    ' on the first window in Common. Other orders are judged by the unit's
                    ' component part type or its replacement type.
                    If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(Common.Windows(0)) Then
                        If GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Part Category") = "Glazing Bead" Then
                            bHasBeadCutting = True
                        End If
                    Else
                        Dim strComponentPartType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type")
                        Dim strReplacementComponentPartType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type")
                        ' Either answer being "Glazing Bead" is enough. For example, a replacement
                        ' type of "Glazing Bead" qualifies even when the component part type is
                        ' something else.
                        If strComponentPartType = "Glazing Bead" Or strReplacementComponentPartType = "Glazing Bead" Then
                            bHasBeadCutting = True
                        End If
                    End If

                    ' No route-exists check guards this block, so the route code and leadtime are
                    ' added on each call that reaches here for this assembly.
                    If bHasBeadCutting Then
                        'Add Route Codes
                        Dim arlRouting As ArrayList = oAssembly.Routing
                        ' Appends to the list held by the assembly's Routing property, with the
                        ' route code number and two zeros passed as given.
                        BOM_AddRouteCodes(arlRouting, "Bradedor Bead Cutting", 1000161, 0, 0)
                        ' Leadtime instruction of 1 that pairs with the route code just added.
                        AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Bead Cutting", 1)
                        'set assembly destination to bead cutting
                        If Not oAssembly.Instructions.Item("Destination") Is Nothing Then
                            ' Only overwrites an existing Destination instruction and never
                            ' creates one.
                            oAssembly.Instructions.Item("Destination").Value = "Bead Cutting"
                        End If

                        Dim oPart As MultilevelBomPart
                        ' Only parts whose "Part Class" is "Wood Part" go on the glazing bead cut
                        ' list. The value stored is the part's "Profile" instruction.
                        For Each oPart In oAssembly.Parts
                            If GetInstructionValues(oPart.Instructions.Item("Part Class")) = "Wood Part" Then
                                AddNewPartInstruction(oPart, "1355W - Glazing Bead Cut List", GetInstructionValues(oPart.Instructions.Item("Profile")))
                            End If
                        Next
                    End If
                End If

                'call for children
                Dim mbAssembly As MultilevelBom
                ' Enumerating a MultilevelBom yields its child assemblies. Each child is processed
                ' the same way, whether or not this assembly qualified.
                For Each mbAssembly In oAssembly
                    BradedorBeadCutting_AddRoutingsAndReportInstructions(Common, oWindow, mbAssembly)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each call below walks the full tree from oAssembly on its own, so the tree is visited once
    ''' per call. Routes and instructions added by an earlier call are already present when later
    ''' calls check for them.
    ''' </summary>
    Private Sub VistaLuxe_2Point0_AddRoutingsAndReportInstructions(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Add_1329W_VistaLuxeCuttingPartsList(Common, oWindow, oAssembly)
        Add_1336W_VistaLuxeCuttingLabel(Common, oWindow, oAssembly)
        Add_1393W_VistaLuxeSashMetalCuttingPartsList(Common, oWindow, oAssembly)
        Add_1333W_VistaLuxeWindowSashAssembly(Common, oWindow, oAssembly)
        Add_1334W_VistaLuxeWindowFrameAssembly(Common, oWindow, oAssembly)
        Add_1335W_VistaLuxeAccessoryPartsList(Common, oWindow, oAssembly)
    End Sub

    ''' <summary>
    ''' Adds the sash metal cutting lists and routing for chop-saw parts in VistaLuxe sashes.
    ''' </summary>
    Private Sub Add_1393W_VistaLuxeSashMetalCuttingPartsList(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        'Assembly Instructions
        Dim strProductionLine As String = ""

        'First check if assembly is a common level assembly
        If BOM_CheckIfCommonLevelAssembly(Common, oAssembly) Then
            ' Leaving here also skips the recursion at the end. Children of a common level
            ' assembly are never visited by this routine.
            Exit Sub
        Else
            'Because this is Unit Based
            strProductionLine = GetProductionLine_Units_Wood(oWindow, "Unit")
        End If

        ' Only the two VistaLuxe window lines are handled; the door line is not in this test.
        If strProductionLine = "VistaLuxe Window Assembly" Or _
        strProductionLine = "Bradedor VistaLuxe Oversized" Then
            ' The saw station test needs the direct parent sub-assembly to be named exactly
            ' "Sash".
            Dim mbParentAssembly As MultilevelBom = BOM_GetParentAssembly_MainSubAssembly(Common, oAssembly)
            Dim mbMAinAssembly As MultilevelBom = BOM_GetParentAssembly_MainAssembly(Common, oAssembly)

            'Parts Instructions
            Dim oPart As MultilevelBomPart
            ' Parts are skipped when they are not normally on reports, or when they already carry
            ' the 1393W instruction. That second check keeps a second pass from adding duplicates.
            For Each oPart In oAssembly.Parts
                If CheckIfPartIsNormallyOnReports(oPart) = False Then
                    Continue For
                End If
                If Not oPart.Instructions.Item("1393W - VistaLuxe Sash Metal Cutting Parts List") Is Nothing Then
                    Continue For
                End If
                'Add Saw Station
                If mbParentAssembly.Name = "Sash" Then
                    Dim strSawStation As String = ""
                    Dim strVI As String = oWindow.VisualIndicator
                    Dim strPartType As String = GetInstructionValues(oPart.Instructions.Item("Part Type"))
                    Dim strPartClass As String = GetInstructionValues(oPart.Instructions.Item("Part Class"))

                    ' Only aluminium extrusions whose type contains "Cover" get a station. For
                    ' example, a "Sash Cover" extrusion gets "Chop Saw", while a "Sash Extrusion"
                    ' gets none and is left alone.
                    If strPartClass = "Aluminum Extrusion" And strPartType.Contains("Cover") Then
                        strSawStation = "Chop Saw"
                    End If

                    If Not strSawStation = "" Then
                        ' Each qualifying part goes on both the parts list and the cart list with
                        ' the same station value.
                        AddNewPartInstruction(oPart, "1393W - VistaLuxe Sash Metal Cutting Parts List", strSawStation)
                        AddNewPartInstruction(oPart, "1394W - VistaLuxe Sash Metal Cutting Cart List", strSawStation)
                        'Add Routing
                        If BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Sash Metal Cutting") = False Then
                            ' Added once per assembly, on the first qualifying part, thanks to the
                            ' existence check above.
                            BOM_AddRouteCodes(oAssembly.Routing, "Bradedor VistaLuxe Sash Metal Cutting", 1000184, 0, 0)
                            AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor VistaLuxe Sash Metal Cutting", 1)
                        End If
                    End If
                End If
            Next
        End If

        ' The walk carries on into the children whether or not this assembly was on a VistaLuxe
        ' line.
        Dim oChildAssembly As MultilevelBom
        For Each oChildAssembly In oAssembly
            Add_1393W_VistaLuxeSashMetalCuttingPartsList(Common, oWindow, oChildAssembly)
        Next
    End Sub

    ''' <summary>
    ''' Builds the VistaLuxe cutting and wood cutting lists, saw lists, summary flags, sash clamp
    ''' barcodes and cutting routes for each part.
    ''' </summary>
    Private Sub Add_1329W_VistaLuxeCuttingPartsList(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        'Assembly Instructions
        Dim strProductionLine As String = ""

        'First check if assembly is a common level assembly
        If BOM_CheckIfCommonLevelAssembly(Common, oAssembly) Then
            'Determine if Family Red or Window Assembly Red
            strProductionLine = GetProductionLine_Wrapping_Wood(Common, oAssembly)
        Else
            'Because this is Unit Based
            strProductionLine = GetProductionLine_Units_Wood(oWindow, "Unit")
        End If

        ' Common level assemblies take their line from GetProductionLine_Wrapping_Wood rather than
        ' from the unit. Such an assembly can therefore qualify or fail here differently from the
        ' unit itself.
        If strProductionLine = "VistaLuxe Window Assembly" Or strProductionLine = "Bradedor VistaLuxe Oversized" Or strProductionLine = "VistaLuxe Door Assembly" Then
            'This is VistaLuxe's turn to go thru the distribution network
            Dim mbParentAssembly As MultilevelBom = BOM_GetParentAssembly_MainSubAssembly(Common, oAssembly)
            ' The main assembly supplies the saw barcode and welder name used further down.
            Dim mbMainAssembly As MultilevelBom = BOM_GetParentAssembly_MainAssembly(Common, oAssembly)

            ' Always the unit-based line, even for common level assemblies. It is used only to
            ' recognise door units among sashes that are neither casement nor awning.
            Dim strBackEndProductionLine As String = GetProductionLine_Units_Wood(oWindow, "Unit")
            'Parts Instructions
            Dim oPart As MultilevelBomPart
            For Each oPart In oAssembly.Parts
                If CheckIfPartIsNormallyOnReports(oPart) = False Then
                    Continue For
                End If
                'Add Saw Station
                Dim strLine As String = ""
                Dim strUW As String = oWindow.VisualIndicator
                Dim strPartType As String = GetInstructionValues(oPart.Instructions.Item("Part Type"))
                Dim strPartClass As String = GetInstructionValues(oPart.Instructions.Item("Part Class"))
                Dim strColor As String = GetInstructionValues(oPart.Instructions.Item("Color"))
                ' Parts fall into three groups. Metal and frame profiles go to the cutting list by
                ' parent assembly. Interior wood trim goes to the wood cutting list by colour.
                ' Anything else counts only inside a "Core Hardware" assembly.
                Select Case strPartType
                    Case "Exterior Nosing", "Sash Extrusion", "Sub Frame", "Rail", "Stile", "Sash Cover", "Door Panel Extrusion", "Astragal Base", "Astragal Cap", "Panel Door Drip", "Exterior Jamb Stop Cover", "Astragal Margin Cover", "Astragal Cover", "Exterior Stop Base"
                        ' strLine stays empty when the parent is a Frame but the part type is not
                        ' one of the listed frame types. Such a part is then dropped at the
                        ' empty-line check.
                        If mbParentAssembly.Name = "Frame" Then
                            Select Case strPartType
                                Case "Exterior Nosing", "Exterior Jamb Stop Cover", "Sub Frame", "Astragal Base", "Astragal Cap", "Exterior Stop Base"
                                    strLine = "10 Frame"
                            End Select
                        ElseIf mbParentAssembly.Name.Contains("Sash") Then
                            ' Casement and awning sashes get "20 Sash" unless the vintage or frame
                            ' style marks them as an older style. Other sashes get it only on the
                            ' door line.
                            If CSSharedFunctions.CC_IsCasement(oWindow) Or CSSharedFunctions.CC_IsAwning(oWindow) Then
                                Dim strFrameStyle As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Style")
                                Dim strVintage As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage")
                                Dim bIsGroveSash As Boolean = True
                                'Is this a old Clamshell Output Sash.  If YES, Then HardChromate, Stainless, Forged, Painted Location.
                                If strVintage = "Pre-#614" Or strVintage = "Pre-#315" Or strVintage = "#315" Or strVintage = "Pre-#618" Or strFrameStyle = "Accent" Then
                                    bIsGroveSash = False
                                End If
                                If bIsGroveSash Then
                                    strLine = "20 Sash"
                                End If
                            ElseIf strBackEndProductionLine = "VistaLuxe Door Assembly" Then
                                strLine = "20 Sash"
                            End If
                            'Sash Clamp Barcode
                            If Not mbMainAssembly.Instructions.Item("VistaLuxe Saw Barcode") Is Nothing Then
                                Dim strModdedSawCode As String = mbMainAssembly.Instructions.Item("VistaLuxe Saw Barcode").Value
                                Dim strSash As String = "0"
                                If CSSharedFunctions.CC_IsCasement(oWindow) Then
                                    strSash = "1"
                                ElseIf CSSharedFunctions.CC_IsAwning(oWindow) Then
                                    strSash = "2"
                                End If
                                ' Appends the sash type digit to the main assembly's saw barcode.
                                ' For a barcode of "V12", a casement gives "V121", an awning
                                ' "V122" and any other window "V120".
                                strModdedSawCode = strModdedSawCode & strSash
                                AddNewAssemblyInstruction(mbParentAssembly, "VistaLuxe Sash Clamp Barcode", strModdedSawCode)
                            End If
                        ElseIf mbParentAssembly.Name.Contains("Panel") Then
                            Select Case strPartType
                                ' Panel assemblies take only the door panel and astragal types;
                                ' other types in this group stay without a line.
                                Case "Door Panel Extrusion", "Astragal Base", "Astragal Cap", "Panel Door Drip", "Astragal Margin Cover", "Astragal Cover"
                                    strLine = "20 Sash"
                            End Select
                        End If
                        ' Parts without a line skip the routing, the saw lists and the summary
                        ' below.
                        If strLine = "" Then Continue For

                        ' Not binds to the comparison before Or. Every type is added except "Sub
                        ' Frame" on a non-door line; on the door line a Sub Frame is added too.
                        If Not strPartType = "Sub Frame" Or strProductionLine = "VistaLuxe Door Assembly" Then
                            'this is not a door, then do not push the subframe thru
                            AddNewPartInstruction(oPart, "1329W - VistaLuxe Cutting Parts List", strLine)
                            AddNewAssemblyInstruction(oAssembly, "1329W - VistaLuxe Cutting Parts List", strUW)
                        End If

                        'Add 1376 and 1377 Instructions
                        If mbParentAssembly.Name = "Frame" And strPartType = "Exterior Nosing" And Not strProductionLine = "VistaLuxe Door Assembly" Then
                            Dim strWelderName As String = GetInstructionValues(mbMainAssembly.Instructions.Item("Welder Name"))
                            If Not strWelderName = "Single Point" Then
                                'Add Saw Parts List Instruction
                                AddNewPartInstruction(oPart, "1376W - VistaLuxe Saw Parts List", strLine)
                                AddNewAssemblyInstruction(oAssembly, "1376W - VistaLuxe Saw Parts List", strUW)

                                'Add Saw Move Label
                                AddNewPartInstruction(oPart, "1377W - VistaLuxe Saw Move Label", strLine)
                                AddNewAssemblyInstruction(oAssembly, "1377W - VistaLuxe Saw Move Label", strUW)
                            End If
                        End If

                        'Add Routing Codes
                        If mbParentAssembly.Name = "Frame" Or strProductionLine = "VistaLuxe Door Assembly" Then
                            If BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Cutting") = False Then
                                BOM_AddRouteCodes(oAssembly.Routing, "Bradedor VistaLuxe Cutting", 1000157, 0, 0)
                                If strProductionLine = "VistaLuxe Door Assembly" Then
                                    AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor VistaLuxe Cutting", 1)
                                Else
                                    AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor VistaLuxe Cutting", 2)
                                End If
                            End If
                        Else
                            If BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Cutting Main Plant") = False Then
                                BOM_AddRouteCodes(oAssembly.Routing, "Bradedor VistaLuxe Cutting Main Plant", 1000183, 0, 0)
                                AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor VistaLuxe Cutting Main Plant", 1)
                            End If
                        End If

                        'Add to Summary List
                        Select Case strPartType
                            ' The summary flag is set only when no 1376W instruction exists.
                            ' Exterior nosing that went on the saw parts list above stays off the
                            ' summary.
                            Case "Exterior Nosing", "Sash Extrusion", "Sash Cover", "Door Panel Extrusion", "Astragal Base", "Astragal Cap", "Panel Door Drip", "Exterior Jamb Stop Cover"
                                If oPart.Instructions.Item("1376W - VistaLuxe Saw Parts List") Is Nothing Then
                                    AddNewPartInstruction(oPart, "1329W Summary", "Yes")
                                End If
                        End Select
                    Case "Interior Stop", "Operator Cover", "Glazing Bead", "Extension Jamb", "Transom Adapter", "Interior Mull Casing", "Astragal Extension", "Frame Filler Block", "Interior Stop Holder"
                        ' Interior trim is never handled on the door line. Otherwise only primed
                        ' latex or unfinished colours qualify, plus "Interior Stop Holder" in any
                        ' colour.
                        If strProductionLine = "VistaLuxe Door Assembly" Then Continue For
                        If strColor = "Primed Latex" Or strColor = "Unfinished" Or strPartType = "Interior Stop Holder" Then
                            'Add Routing Code
                            If BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Cutting Main Plant") = False Then
                                BOM_AddRouteCodes(oAssembly.Routing, "Bradedor VistaLuxe Cutting Main Plant", 1000183, 0, 0)
                                AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor VistaLuxe Cutting Main Plant", 1)
                            End If
                            ' The numeric prefix orders the wood cutting list by part type. For
                            ' example, "Glazing Bead" becomes "30 Glazing Bead" and "Transom
                            ' Adapter" becomes "45 Transom Adapter".
                            Select Case strPartType
                                Case "Interior Stop"
                                    strLine = "10 " & strPartType
                                Case "Operator Cover"
                                    strLine = "20 " & strPartType
                                Case "Glazing Bead"
                                    strLine = "30 " & strPartType
                                Case "Extension Jamb"
                                    strLine = "40 " & strPartType
                                Case "Transom Adapter"
                                    strLine = "45 " & strPartType
                                Case "Interior Mull Casing"
                                    strLine = "50 " & strPartType
                                Case "Astragal Extension"
                                    strLine = "60 " & strPartType
                                Case "Frame Filler Block"
                                    strLine = "70 " & strPartType
                                Case "Interior Stop Holder"
                                    strLine = "80 " & strPartType
                                Case Else
                                    strLine = "90 " & strPartType
                            End Select
                            AddNewPartInstruction(oPart, "1371W - VistaLuxe Wood Cutting Parts List", strLine)
                            ' The assembly-level entry holds the unit location description rather
                            ' than the visual indicator used on the 1329W list.
                            AddNewAssemblyInstruction(oAssembly, "1371W - VistaLuxe Wood Cutting Parts List", BOM_GetUnitLocationDescription(Common, oWindow, oAssembly, "Location ID"))

                            ' Once any qualifying trim part other than interior mull casing is
                            ' sent to main plant cutting, the assembly's window assembly route is
                            ' removed.
                            If BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Window Assembly") = True Then
                                If Not strPartType = "Interior Mull Casing" Then 'check if no label is put down will not go back to Window Assembly
                                    'Delete Route Code for Bradedor VistaLuxe Window Assembly
                                    DeleteRoutingFromAssembly(oAssembly, "Bradedor VistaLuxe Window Assembly")
                                End If
                            End If
                        End If
                    Case Else
                        ' Outside the listed types, only parts in an assembly named "Core
                        ' Hardware" are listed, always on "10 Frame" with the frame cutting route
                        ' and a leadtime of 2.
                        If oAssembly.Name = "Core Hardware" Then
                            'Core Hardware Lines
                            strLine = "10 Frame"
                            AddNewPartInstruction(oPart, "1329W - VistaLuxe Cutting Parts List", strLine)
                            AddNewAssemblyInstruction(oAssembly, "1329W - VistaLuxe Cutting Parts List", strUW)
                            'Add Routing Codes
                            If BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Cutting") = False Then
                                BOM_AddRouteCodes(oAssembly.Routing, "Bradedor VistaLuxe Cutting", 1000157, 0, 0)
                                AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor VistaLuxe Cutting", 2)
                            End If
                        End If
                End Select
            Next
        End If

        ' Unlike the 1393W routine, recursion also runs for common level assemblies, since nothing
        ' above exits early.
        Dim oChildAssembly As MultilevelBom
        For Each oChildAssembly In oAssembly
            Add_1329W_VistaLuxeCuttingPartsList(Common, oWindow, oChildAssembly)
        Next
    End Sub

#End Region

End Class
