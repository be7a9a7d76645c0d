Imports WeltaRia
Imports TormeVex
Imports TormeVex.Scheduling

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "Part Instructions for 1333W - VistaLuxe Window Sash Assembly"
    ''' <summary>
    ''' Gives sash level parts of VistaLuxe window units a 1333W instruction for hardware, glass,
    ''' sash metal or sash pieces, and marks their assembly with the unit's visual indicator. It
    ''' walks the whole tree recursively.
    ''' </summary>
    Private Sub Add_1333W_VistaLuxeWindowSashAssembly( _
       ByVal Common As VSACommon, _
       ByVal oWindow As AWindow, _
       ByVal oAssembly As MultilevelBom)

        Dim lsProductionLine As String = ""

        'first check if common level assembly. if common level assembly then exit sub
        If CSSharedFunctions.BOM_CheckIfCommonLevelAssembly(Common, oAssembly) Then
            ' Exit Sub also skips the recursion at the end, so assemblies below a common level
            ' assembly are never visited by this routine.
            Exit Sub
        Else
            'check if this is a VistaLuxe unit
            lsProductionLine = GetProductionLine_Units_Wood(oWindow, "Unit")
        End If
        If lsProductionLine = "VistaLuxe Window Assembly" Or lsProductionLine = "Bradedor VistaLuxe Oversized" Then

            Dim oAssemblyMainSub As MultilevelBom = CSSharedFunctions.BOM_GetParentAssembly_MainSubAssembly(Common, oAssembly)
            Dim oAssemblyMain As MultilevelBom = CSSharedFunctions.BOM_GetParentAssembly_MainAssembly(Common, oAssembly)

            Dim lsProductionLine_Instruction As String
            Dim lsVisualIndicator As String
            Dim lsPartType As String
            Dim lsPartClass As String

            'this part will be placed under sash level. process all parts in this assembly first
            For Each oPart As MultilevelBomPart In oAssembly.Parts

                If CheckIfPartIsNormallyOnReports(oPart) = False Then Continue For

                'if part already part of cutting picklist, na
                If oPart.Instructions("1329W - VistaLuxe Cutting Parts List") IsNot Nothing Then Continue For
                If oPart.Instructions("1371W - VistaLuxe Wood Cutting Parts List") IsNot Nothing Then Continue For
                If oPart.Instructions("1393W - VistaLuxe Sash Metal Cutting Parts List") IsNot Nothing Then Continue For

                ' This runs only after the cutting list checks have passed. It requires the main
                ' sub assembly to be named exactly "Sash", and on any other name the loop ends
                ' without adding anything.
                If oAssemblyMainSub.Name <> "Sash" Then Exit For 'only use this if sash level assembly

                'initialize assembly instruction, part instruction
                lsProductionLine_Instruction = ""
                lsVisualIndicator = oWindow.VisualIndicator

                lsPartType = GetInstructionValues(oPart.Instructions("Part Type"))
                lsPartClass = GetInstructionValues(oPart.Instructions("Part Class"))

                'when adding new vistaluxe window sash assembly part instruction, include only the following parts
                If lsPartClass = "Hardware" Then 'if hardware part class
                    lsProductionLine_Instruction = "40 Hardware" 'Hardware part class go here

                ElseIf oAssembly.Name = "Glass" Then 'if part is glass part
                    ' For example, a width of 23 1/2 and a height of 35 1/4 give "30 Glass - 23
                    ' 1/2 X 35 1/4".
                    lsProductionLine_Instruction = "30 Glass - " & _
                        GetInstructionValues(oAssembly.Instructions("Actual Glass Width (Fractional Inches)")) & " X " & _
                        GetInstructionValues(oAssembly.Instructions("Actual Glass Height (Fractional Inches)"))

                ElseIf lsPartType = "Sash Cover" Then
                    lsProductionLine_Instruction = "20 Sash Metal"

                ElseIf lsPartType = "Stile" Or lsPartType = "Rail" _
                    Or lsPartType = "Glazing Bead" Or lsPartType = "Glazing Bead Holder" Then 'if sash parts

                    'frame size should come from main assembly
                    Dim lsFrameSize As String = GetInstructionValues(oAssemblyMain.Instructions("Box Size"))
                    lsProductionLine_Instruction = "10 Sash - Frame Size " & lsFrameSize

                End If

                'add part instruction
                If lsProductionLine_Instruction <> "" Then

                    ' The assembly instruction is added once for each qualifying part, always with
                    ' the same name and visual indicator.
                    AddNewPartInstruction(oPart, _
                        "1333W - VistaLuxe Window Sash Assembly", _
                        lsProductionLine_Instruction)

                    'for assembly instruction
                    AddNewAssemblyInstruction(oAssembly, _
                            "1333W - VistaLuxe Window Sash Assembly", _
                            lsVisualIndicator)

                End If

            Next

        End If

        'get into the next level assembly depth if find anything
        For Each oAsm As MultilevelBom In oAssembly
            Add_1333W_VistaLuxeWindowSashAssembly(Common, oWindow, oAsm)
        Next

    End Sub
#End Region

#Region "Part Instructions for 1334W - VistaLuxe Window Frame Assembly"
    ''' <summary>
    ''' Gives frame level and common level parts of VistaLuxe window units a 1334W instruction, then
    ''' adds the core picklist instructions to qualifying glass and frame assemblies. For field
    ''' service units it only runs when the replacement item is empty, frame only or complete unit.
    ''' </summary>
    Private Sub Add_1334W_VistaLuxeWindowFrameAssembly( _
       ByVal Common As VSACommon, _
       ByVal oWindow As AWindow, _
       ByVal oAssembly As MultilevelBom)

        Dim lsProductionLine As String = ""

        Dim lsReplacementItem_UnitLevel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        'if this is field service... and replacement item is not empty... which means either just frame only or complete unit
        If CSSharedFunctions.CC_IsFieldService(oWindow) Then
            lsReplacementItem_UnitLevel = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True, "")
            'if replacement item is not empty, but also not frame only or complete unit, do not print parts list
            If (lsReplacementItem_UnitLevel IsNot Nothing AndAlso _
                lsReplacementItem_UnitLevel <> "") AndAlso _
                (lsReplacementItem_UnitLevel <> "Frame Only" And _
                lsReplacementItem_UnitLevel <> "Complete Unit") Then
                ' Leaving here skips the recursion as well, so none of the assemblies below this
                ' one receive frame or picklist instructions.
                Exit Sub
            End If
        End If

        Dim oAssemblyMainSub As MultilevelBom = CSSharedFunctions.BOM_GetParentAssembly_MainSubAssembly(Common, oAssembly)

        'first check if common level assembly. if common level assembly then get the line instruction exterior door assembly
        lsProductionLine = ""
        If CSSharedFunctions.BOM_CheckIfCommonLevelAssembly(Common, oAssembly) Then
            If Not oAssemblyMainSub Is Nothing Then
                ' If no main sub assembly is found, the production line stays "" and no
                ' instructions are added, but recursion still continues.
                lsProductionLine = GetProductionLine_Wrapping_Wood(Common, oAssemblyMainSub)
            End If
        Else
            'check if this is a VistaLuxe unit
            lsProductionLine = GetProductionLine_Units_Wood(oWindow, "Unit")
        End If
        If lsProductionLine = "VistaLuxe Window Assembly" Or lsProductionLine = "Bradedor VistaLuxe Oversized" Then

            Dim lsProductionLine_Instruction As String
            Dim lsVisualIndicator As String
            Dim lsPartType As String
            Dim lsPartClass As String
            Dim lsShipLoose As String
            Dim lsLooseCrankHandle As String
            Dim lsInstructionValue_Numeric As Single
            Dim lsBoxSize As String
            Dim lsExtensionSize As String

            'this part will be placed under frame level. process only those common frame level assembly or main sub level frame assembly
            For Each oPart As MultilevelBomPart In oAssembly.Parts

                If CheckIfPartIsNormallyOnReports(oPart) = False Then Continue For

                'if part already part of cutting picklist, na
                If oPart.Instructions("1329W - VistaLuxe Cutting Parts List") IsNot Nothing Then Continue For
                ' Only the 1329W and 1371W lists are excluded here, so a part on the 1393W sash
                ' metal list can still receive a frame instruction.
                If oPart.Instructions("1371W - VistaLuxe Wood Cutting Parts List") IsNot Nothing Then Continue For

                'if not common level assembly, not main sub assembly frame then exit (sash assembly)
                If (oAssemblyMainSub.Name <> "Frame") And _
                    (Not CSSharedFunctions.BOM_CheckIfCommonLevelAssembly(Common, oAssembly)) Then Exit For

                ' Sub Frame parts never get a frame assembly instruction.
                If GetInstructionValues(oPart.Instructions("Part Type")) = "Sub Frame" Then Continue For

                'initialize assembly instruction, part instruction
                lsProductionLine_Instruction = ""
                lsVisualIndicator = oWindow.VisualIndicator

                If CSSharedFunctions.BOM_CheckIfCommonLevelAssembly(Common, oAssembly) Then
                    ' Common level assemblies are grouped under "Wrapping" instead of the unit's
                    ' visual indicator.
                    lsVisualIndicator = "Wrapping"
                End If

                lsPartType = GetInstructionValues(oPart.Instructions("Part Type"))
                lsPartClass = GetInstructionValues(oPart.Instructions("Part Class"))
                lsShipLoose = GetInstructionValues(oPart.Instructions("Ship Loose"))

                'when adding new vistaluxe Core window frame assembly part instruction, include only the following parts
                If lsShipLoose = "Yes" Then
                    'remain blank not to bring them to picklist
                Else
                    If lsPartClass = "Hardware" Then 'if hardware part class
                        lsLooseCrankHandle = GetInstructionValues(oPart.Instructions("Loose Crank Handle"))
                        'sash blocks and loose crank handles are not listed as hardware
                        If Not (lsPartType = "Sash Block" Or lsLooseCrankHandle = "Yes") Then
                            lsProductionLine_Instruction = "40 Hardware"
                        End If

                    ElseIf lsPartType = "Interior Stop Holder" Then
                        lsProductionLine_Instruction = "70 Brackets"

                    ElseIf lsPartType = "Steel Stiffener" Then
                        lsProductionLine_Instruction = "60 Steel Stiffener"

                    ElseIf lsPartType = "Shipping Cover" Or lsPartType = "Drip Cap" Then
                        lsProductionLine_Instruction = "80 Shipping Cover/Drip Cap"

                        'if length of the ship cover/ drip cap is 72" or less
                        lsInstructionValue_Numeric = GetInstructionValues_Numeric(oPart.Instructions("Cut Length (Rounded)"))
                        ' A rounded length of 0 falls back to the unrounded Cut Length.
                        If lsInstructionValue_Numeric = 0 Then
                            'check if this is a systems item. if so, get a non rounded length
                            lsInstructionValue_Numeric = GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))
                        End If
                        ' A length that is still 0 also counts as 72 or less, so it drops the
                        ' part. A 72.5 inch drip cap keeps "80 Shipping Cover/Drip Cap", while one
                        ' of exactly 72 inches gets no instruction.
                        If lsInstructionValue_Numeric <= 72 Then lsProductionLine_Instruction = ""

                    ElseIf oAssembly.Name = "Glass" Then 'if part is glass part
                        lsProductionLine_Instruction = "50 Glass - " & _
                            GetInstructionValues(oAssembly.Instructions("Actual Glass Width (Fractional Inches)")) & " X " & _
                            GetInstructionValues(oAssembly.Instructions("Actual Glass Height (Fractional Inches)"))

                    ElseIf oAssemblyMainSub.Name = "Frame" Then
                        'if part class is weatherstrippings, do not include them in here as they should be made-from-scrap vinyl or foam
                        If lsPartClass = "Weatherstrip" Or lsPartClass = "Foam" Then
                            'skip this part ... as they should be listed on Wood Cutting Parts List

                        Else
                            'frame size should come from  main assembly
                            lsBoxSize = GetInstructionValues(CSSharedFunctions.BOM_GetParentAssembly_MainAssembly(Common, oAssembly).Instructions("Box Size"))
                            lsProductionLine_Instruction = "10 Frame - Frame Size " & lsBoxSize

                        End If

                    ElseIf oAssemblyMainSub.Name.StartsWith("Extension Jamb") Then
                        ' Jamb depth is read from the wrapping that holds the window, not from the
                        ' window itself.
                        lsExtensionSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
                        lsProductionLine_Instruction = "20 Extension Jambs - " + lsExtensionSize

                    ElseIf lsPartType = "Interior Mull Casing" Or _
                        lsPartType = "Extension Jamb Filler" Then
                        lsProductionLine_Instruction = "30 Interior Mull Casing"

                    End If

                End If

                'add part instruction
                If lsProductionLine_Instruction <> "" Then

                    AddNewPartInstruction(oPart, _
                        "1334W - VistaLuxe Window Frame Assembly", _
                        lsProductionLine_Instruction)

                    'for assembly instruction
                    AddNewAssemblyInstruction(oAssembly, _
                            "1334W - VistaLuxe Window Frame Assembly", _
                            lsVisualIndicator)

                End If

            Next


            Dim lbIs_GlassAssembly_ForCompleteUnit As Integer = 0
            Dim lbIs_CommonLevelAssembly_ForFrameOnlyLoading As Integer = 0

            'if glass assembly and replacement item is complete unit
            If oAssembly.Name = "Glass" AndAlso _
                lsReplacementItem_UnitLevel = "Complete Unit" Then
                lbIs_GlassAssembly_ForCompleteUnit = 1
            End If

            'if frame assembly, replacement item is frame only
            'and the assembly is already on window frame assembly
            If oAssembly.Name = "Frame" AndAlso _
                lsReplacementItem_UnitLevel = "Frame Only" AndAlso _
                oAssembly.Instructions("1334W - VistaLuxe Window Frame Assembly") IsNot Nothing Then
                lbIs_CommonLevelAssembly_ForFrameOnlyLoading = 1
            End If

            ' The flags are Integers holding 0 or 1, so Or works bitwise here and the test is true
            ' when either flag is set.
            If (lbIs_GlassAssembly_ForCompleteUnit Or lbIs_CommonLevelAssembly_ForFrameOnlyLoading) <> 0 Then

                ' Both picklist instructions carry the replacement item value, either "Complete
                ' Unit" or "Frame Only", as they are only reached with one of those two values.
                AddNewAssemblyInstruction(oAssembly, "1375W - VistaLuxe Core Picklist", lsReplacementItem_UnitLevel)
                AddNewAssemblyInstruction(oAssembly, "1380W - VistaLuxe Core Loading Picklist", lsReplacementItem_UnitLevel)

            End If

        End If

        'get into the next level assembly depth if find anything
        For Each oAsm As MultilevelBom In oAssembly
            Add_1334W_VistaLuxeWindowFrameAssembly(Common, oWindow, oAsm)
        Next

    End Sub
#End Region

#Region "Part Instructions for 1335W - VistaLuxe Accessory Parts List"
    Private Sub Add_1335W_VistaLuxeAccessoryPartsList( _
       ByVal Common As VSACommon, _
       ByVal oWindow As AWindow, _
       ByVal oAssembly As MultilevelBom)

        Dim lsProductionLine As String = ""

        'first check if common level assembly. if common level assembly then get the line instruction exterior door assembly
        If CSSharedFunctions.BOM_CheckIfCommonLevelAssembly(Common, oAssembly) Then
            Dim oAssemblyMainSub As MultilevelBom = CSSharedFunctions.BOM_GetParentAssembly_MainSubAssembly(Common, oAssembly)
            If Not oAssemblyMainSub Is Nothing Then
                lsProductionLine = GetProductionLine_Wrapping_Wood(Common, oAssemblyMainSub)
            End If
        Else
            'check if this is a VistaLuxe unit
            lsProductionLine = GetProductionLine_Units_Wood(oWindow, "Unit")
        End If
        ' Door assemblies are left out entirely, including every assembly below them, since the
        ' recursion at the end is skipped too.
        If lsProductionLine = "VistaLuxe Door Assembly" Then Exit Sub

        'if exterior door assembly, add parts with part class = aluminum extrusion, and part type starting with mullion splice or mull cover
        If lsProductionLine = "VistaLuxe Door Assembly" And oAssembly.Name.Contains("Exterior PDL") Then
            For Each oPart As MultilevelBomPart In oAssembly.Parts

                If CheckIfPartIsNormallyOnReports(oPart) = False Then Continue For

                Dim lsProductionLine_Instruction As String = ""
                Dim lsPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
                Dim lsPartClass As String = GetInstructionValues(oPart.Instructions("Part Class"))

                If lsPartType = "PDL Bar" Or _
                    lsPartType = "Interior PDL Bar" Then
                    lsProductionLine_Instruction = "10 " & oWindow.VisualIndicator & " - PDL"

                ElseIf (lsPartClass = "Aluminum Extrusion") And (lsPartType.StartsWith("Mullion Splice") Or _
                    lsPartType.StartsWith("Mull Cover")) Then
                    If GetInstructionValues(oAssembly.Instructions("Mull Type")) <> "FieldMull" Then
                        lsProductionLine_Instruction = "20 Mull Spline"
                    End If

                ElseIf oPart.Description.StartsWith("Accessory Groove Filler") Then
                    'if the loose exterior casing/ accessories is yes then do not bring nothing to production
                    If GetInstructionValues(oPart.Instructions("Loose Exterior Casing/Accessories")) <> "Yes" Then
                        lsProductionLine_Instruction = "30 Accessory Groove Filler"
                    End If

                End If

                If lsProductionLine_Instruction <> "" Then

                    AddNewPartInstruction(oPart, _
                        "1335W - VistaLuxe Accessory Parts List", _
                        lsProductionLine_Instruction)

                    'add route to get into ewi and instruction for purchasing lead time module
                    If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor VistaLuxe Accessories") = False Then
                        CSSharedFunctions.BOM_AddRouteCodes(oAssembly.Routing, "Bradedor VistaLuxe Accessories", 1000158, 0, 0.0)
                        AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor VistaLuxe Accessories", 1) 'add instruction for purchasing lead time module
                    End If

                End If

            Next

        End If

        'get into the next level assembly depth if find anything
        For Each oAsm As MultilevelBom In oAssembly
            Add_1335W_VistaLuxeAccessoryPartsList(Common, oWindow, oAsm)
        Next

    End Sub
#End Region

#Region "Part Instructions for 1336W - VistaLuxe Cutting Label"
    ''' <summary>
    ''' Gives parts that are already on the 1329W cutting list a 1336W "20 Sash" label when they sit
    ''' under a sash assembly, for VistaLuxe windows and doors.
    ''' </summary>
    Private Sub Add_1336W_VistaLuxeCuttingLabel( _
       ByVal Common As VSACommon, _
       ByVal oWindow As AWindow, _
       ByVal oAssembly As MultilevelBom)

        Dim lsProductionLine As String = ""

        'first check if common level assembly. if common level assembly then exit sub
        If CSSharedFunctions.BOM_CheckIfCommonLevelAssembly(Common, oAssembly) Then
            ' Like the sash routine, returning here means nothing below a common level assembly
            ' gets a cutting label.
            Exit Sub
        Else
            'check if this is a VistaLuxe unit
            lsProductionLine = GetProductionLine_Units_Wood(oWindow, "Unit")
        End If

        'if vistaluxe window, vistaluxe oversized window or vistaluxe door
        If lsProductionLine = "VistaLuxe Window Assembly" Or _
            lsProductionLine = "Bradedor VistaLuxe Oversized" Or _
            lsProductionLine = "VistaLuxe Door Assembly" Then

            Dim oAssemblyMainSub As MultilevelBom = CSSharedFunctions.BOM_GetParentAssembly_MainSubAssembly(Common, oAssembly)

            'this part will be placed under sash level. process all parts in this assembly first
            For Each oPart As MultilevelBomPart In oAssembly.Parts

                If CheckIfPartIsNormallyOnReports(oPart) = False Then Continue For

                'add instruction only for the parts already placed on the cutting picklist
                If oPart.Instructions("1329W - VistaLuxe Cutting Parts List") Is Nothing Then Continue For

                'initialize assembly instruction, part instruction
                Dim lsProductionLine_Instruction As String = ""
                ' Unlike the sash assembly routine, this is a substring match, so any main sub
                ' assembly whose name contains "Sash" qualifies.
                If oAssemblyMainSub.Name.Contains("Sash") Then
                    lsProductionLine_Instruction = "20 Sash"
                End If

                'add part instruction
                If lsProductionLine_Instruction <> "" Then AddNewPartInstruction(oPart, "1336W - VistaLuxe Cutting Label", lsProductionLine_Instruction)

            Next

        End If

        'get into the next level assembly depth if find anything
        For Each oAsm As MultilevelBom In oAssembly
            Add_1336W_VistaLuxeCuttingLabel(Common, oWindow, oAsm)
        Next

    End Sub
#End Region

    'checks whether the part is stocked in the first department past the vendor depth on the assembly routing
    Private Function CheckIfPartStockedInThisDepartment( _
                ByVal Common As VSACommon, _
                ByVal oWindow As AWindow, _
                ByVal oAssembly As MultilevelBom, _
                ByVal oPart As MultilevelBomPart) As Boolean

        CheckIfPartStockedInThisDepartment = False

        Dim lsDepartment As String = ""

        Dim oRouting As ArrayList = oAssembly.Routing
        Dim lsDepartmentSequenceArray As New List(Of Object)

        For Each oWorkstation As Workstation In oRouting
            'loop through workstation to get all of the Departments and set the list above.
            Dim lsArray(1) As Object
            Dim oWorkstationLocations As System.Data.DataTable = CSSharedFunctions.BOM_GetWorkstationDepartmentLocations(Me.LibraryObject, oWorkstation.ID, True)
            If Not oWorkstationLocations Is Nothing Then
                For Each oRow As System.Data.DataRow In oWorkstationLocations.Rows
                    'Make sure that we are only passing valid departments and depths in this level.
                    If Not oRow Is Nothing AndAlso Not oRow.Item("BranchCode") Is Nothing AndAlso Not IsDBNull(oRow.Item("BranchCode")) _
                    AndAlso Not oRow.Item("SequenceNumber") Is Nothing AndAlso IsNumeric(oRow.Item("SequenceNumber")) _
                    AndAlso CInt(oRow.Item("SequenceNumber")) <= 110 AndAlso CInt(oRow.Item("SequenceNumber")) <> 85 AndAlso CInt(oRow.Item("SequenceNumber")) <> 20 _
                    AndAlso oRow.Item("BranchCode").ToString <> "W-NONE" Then
                        'Setup a record little array so we have the depth
                        lsArray = New Object(1) {}
                        lsArray(0) = oRow.Item("SequenceNumber")
                        ' Each entry is a two-element array: the sequence depth at index 0 and the
                        ' branch code at index 1.
                        lsArray(1) = oRow.Item("BranchCode")
                        lsDepartmentSequenceArray.Add(lsArray)
                    End If
                Next
            End If
        Next

        'check to see which one has the lowest depth
        Dim laBackDepartment As Object = Nothing
        For Each laElement In lsDepartmentSequenceArray
            ' The sequence filter above already drops 20, so only depths strictly above 20
            ' compete. For example, with depths 10, 40 and 60, 10 is ignored and 40 is chosen.
            If laElement(0) > 20 Then
                'This is past the vendor depth so check it
                If laBackDepartment Is Nothing Then
                    laBackDepartment = laElement
                ElseIf laBackDepartment(0) > laElement(0) Then
                    laBackDepartment = laElement
                End If
            End If
        Next

        'Now check to see if this part is stocked in the back department
        If Not laBackDepartment Is Nothing AndAlso Not IsDBNull(laBackDepartment(1)) Then
            lsDepartment = laBackDepartment(1)
            'get the item locations to see if this part is being stocked in the specified department
            Dim oItemLocationsOFGlassPackag As System.Data.DataTable
            oItemLocationsOFGlassPackag = CSSharedFunctions.BOM_GetItemLocationsFromItemMasters(oWindow.LibraryObject, oPart.ID, False)
            If Not oItemLocationsOFGlassPackag Is Nothing Then
                If oItemLocationsOFGlassPackag.Rows.Count > 0 Then
                    Dim lsItemLocationBranchCode As String
                    Dim lsItemLocationName As String
                    For Each oRow As System.Data.DataRow In oItemLocationsOFGlassPackag.Rows
                        lsItemLocationBranchCode = ""
                        lsItemLocationName = ""
                        If Not oRow Is Nothing Then
                            If oItemLocationsOFGlassPackag.Columns("BranchCode") IsNot Nothing Then
                                If Not IsDBNull(oRow.Item("BranchCode")) Then lsItemLocationBranchCode = oRow.Item("BranchCode")
                            End If
                            If oItemLocationsOFGlassPackag.Columns("Name") IsNot Nothing Then
                                If Not IsDBNull(oRow.Item("Name")) Then lsItemLocationName = oRow.Item("Name")
                            End If

                            ' This is an exact string match on the branch code. The function
                            ' returns False when no routed department is found, when the item has
                            ' no locations, or when no location matches.
                            If lsDepartment = lsItemLocationBranchCode Then
                                'this part is stocked in this department so do not need to print it on picklist report
                                Return True
                            End If
                        End If
                    Next
                End If
            End If
        End If

    End Function

#Region "Modify Routing, Leadtime and Instructions"
    ''' <summary>
    ''' Adds Manawa route codes to mull post, mull casing, stop, mull cover, cladding and
    ''' reinforcement assemblies found directly under the given assembly and up to two levels below
    ''' it.
    ''' </summary>
    Private Sub ForgentVinyl_Wood_AddRoutingAndReportInstructions( _
        ByVal Common As VSACommon, _
        ByVal oWindow As AWindow, _
        ByVal oAssembly As MultilevelBom)

        'get into the next level assembly depth if find anything
        For Each oAsm As MultilevelBom In oAssembly

            'append route for 2704 wood frame mull post, aluminum mull post cover
            If oAsm.Name.Contains("Frame") Then

                'get into the next level assembly depth if find anything
                For Each oAsmFrame As MultilevelBom In oAsm
                    Dim oAssemblyFrameRoute As ArrayList = oAsmFrame.Routing

                    If oAsmFrame.Name.Contains("Mull Post") Then

                        CSSharedFunctions.BOM_AddRouteCodes(oAssemblyFrameRoute, "Manawa Cut Parts", 164, 0, 0.0)

                        ' Only the direct children of a mull post assembly are checked. Assemblies
                        ' nested deeper are not routed here.
                        For Each oAsmMullPost As MultilevelBom In oAsmFrame
                            Dim oAssemblyMullPostRoute As ArrayList = oAsmMullPost.Routing

                            If oAsmMullPost.Name.Contains("Mull Casing") Then
                                CSSharedFunctions.BOM_AddRouteCodes(oAssemblyMullPostRoute, "Manawa Accessories 2", 188, 0, 0.0)

                            ElseIf oAsmMullPost.Name.Contains("Stop") Then
                                CSSharedFunctions.BOM_AddRouteCodes(oAssemblyMullPostRoute, "Manawa Cut Parts", 164, 0, 0.0)

                            End If
                        Next

                    End If
                Next

            ElseIf oAsm.Name.Contains("Mull") Then
                Dim lsMullType As String = ""

                'if mull is field mull, skip the route
                For Each oPartMullCover As MultilevelBomPart In oAsm.Parts
                    ' This is a substring match on the part description, not on the part type
                    ' instruction.
                    If oPartMullCover.Description.Contains("Mull Cover") Then
                        Dim oAssemblyMullRoute As ArrayList = oAsm.Routing
                        ' lsMullType is only set once a Mull Cover part is found. Without one it
                        ' stays "", and the reinforcement check below then treats the mull as not
                        ' a field mull.
                        If oAsm.Instructions("Mull Type") IsNot Nothing Then lsMullType = oAsm.Instructions("Mull Type").Value
                        ' When the mull type is FieldMull, each Mull Cover part reaches this line,
                        ' so no route is added to a field mull assembly.
                        If lsMullType = "FieldMull" Then Continue For

                        CSSharedFunctions.BOM_AddRouteCodes(oAssemblyMullRoute, "Manawa Cut Parts", 164, 0, 0.0)
                        ' Stopping after the first Mull Cover part adds the Cut Parts route to
                        ' this assembly only once.
                        Exit For
                    End If
                Next

                'loop through mull assemblies
                For Each oAsmMulls As MultilevelBom In oAsm
                    For Each oPartMull As MultilevelBomPart In oAsmMulls.Parts
                        Dim oAssemblyMullsRoute As ArrayList = oAsmMulls.Routing

                        If oPartMull.Description.Contains("Mull Post Cladding") Or _
                            oPartMull.Description.Contains("Mull Cladding") Or _
                            oPartMull.Description.Contains("Mull Wood Cladding") Then
                            CSSharedFunctions.BOM_AddRouteCodes(oAssemblyMullsRoute, "Manawa Accessories 2", 188, 0, 0.0)
                            ' Once a cladding part routes the assembly, the remaining parts are
                            ' not scanned, so later casing stop or reinforcement parts add nothing
                            ' more.
                            Exit For

                        ElseIf oPartMull.Description.Contains("Casing Stop") Then
                            CSSharedFunctions.BOM_AddRouteCodes(oAssemblyMullsRoute, "Manawa Accessories 2", 188, 0, 0.0)

                        ElseIf oPartMull.Description.Contains("Aluminum Reinforcement") And _
                                lsMullType <> "FieldMull" Then
                            CSSharedFunctions.BOM_AddRouteCodes(oAssemblyMullsRoute, "Manawa Cut Parts", 164, 0, 0.0)

                        End If

                    Next

                Next

            End If
        Next

    End Sub
#End Region
End Class
