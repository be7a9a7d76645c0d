Option Strict Off
Option Explicit On

Imports WeltaRia
Imports WeltaRia.CommonLibrary
Imports ZALDETIA.User
Imports TormeVex
Imports TormeVex.Utility
Imports WeltaRia.WindowClassLibrary
Imports System.Math
Imports TormeVex.BOM_Check
Imports TormeVex.Scheduling

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' oRouteCodeList must already exist. It collects across the whole tree through recursion.
    ''' </summary>
    Private Sub GetAllRouteCodesInBOM(ByVal oAssembly As MultilevelBom, ByRef oRouteCodeList As ArrayList)
        Dim oRoute As Scheduling.Workstation
        Dim oAllReadyExists As Boolean
        Dim oRouteCodeExist As Scheduling.Workstation
        Dim oMLB As MultilevelBom
        For Each oRoute In oAssembly.Routing
            oAllReadyExists = False
            For Each oRouteCodeExist In oRouteCodeList
                If oRouteCodeExist.Name = oRoute.Name Then oAllReadyExists = True
            Next
            If Not oAllReadyExists Then
                ' The purchasing/supply check is on the assembly, not the route. Every route of a
                ' qualifying assembly is added once, matched by name, and others add nothing.
                If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Purchasing") Or CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Supply") Then
                    oRouteCodeList.Add(oRoute)
                End If
            End If
        Next
        For Each oMLB In oAssembly
            GetAllRouteCodesInBOM(oMLB, oRouteCodeList)
        Next
    End Sub

    ''' <summary>
    ''' Only window BOMs are stamped. Common.MultiLevelBOM is not touched.
    ''' </summary>
    Private Sub SetAssemblyReferenceID(ByVal Common As VSACommon)
        'Adds a Mark ID for each assembly.  Just makes it easier in 3d settup for imaging
        Dim oAWindow As AWindow
        Dim MLB As MultilevelBom
        For Each oAWindow In Common.Windows
            For Each MLB In oAWindow.MultiLevelBOM
                SetAssemblyReferenceID2(oAWindow, MLB)
            Next
        Next
    End Sub
    Sub SetAssemblyReferenceID2(ByVal oWindow As AWindow, ByVal MLB As MultilevelBom)
        Dim sNewID As String
        Dim oMLB As MultilevelBom
        If (oWindow IsNot Nothing) And (MLB IsNot Nothing) Then
            sNewID = oWindow.ID.ToString
            ' An empty window ID stops the stamping for this assembly and all of its children.
            If sNewID IsNot Nothing AndAlso sNewID.Length > 0 Then
                MLB.ReferenceID = sNewID
                AddNewAssembyInstruction(MLB, "Assembly Reference ID", sNewID)
                If MLB.Count > 0 Then
                    For Each oMLB In MLB
                        SetAssemblyReferenceID2(oWindow, oMLB)
                    Next
                End If
            End If
        End If
    End Sub

    Private Sub RemoveFinalAssemblyRoutingsFromAluminumExtrusionAssemblies(ByVal Common As VSACommon)
        'removes routings from assemblies that will be used to order material
        'ex from "Aluminum Extrusion", "Fiberglass" and "Sub Frame" Part Class Assemblies. 
        Dim oMLB As MultilevelBom
        Dim oW As AWindow
        Dim oSubMLB As MultilevelBom
        ' Both the shared BOM and every window's BOM are processed.
        For Each oMLB In Common.MultiLevelBOM
            RemoveFinalAssemblyRoutingsFromAluminumExtrusionAssemblies2(Common, oMLB)
        Next
        For Each oW In Common.Windows
            For Each oSubMLB In oW.MultiLevelBOM
                RemoveFinalAssemblyRoutingsFromAluminumExtrusionAssemblies2(Common, oSubMLB)
            Next
        Next
    End Sub
    Private Sub RemoveFinalAssemblyRoutingsFromAluminumExtrusionAssemblies2(ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom)
        'Removes routingcodes from assemblies if there are extrusions in the assembly and its assemblies.
        'Does not remove the routingcodes if it is a single extrusion, fiberglas of subframe part class by itselt.
        'The subframe code should move to it's one assembly because the Common Code does not like to have PartType "Subframe" with same part type names and not consolodate them.
        Dim bAluminumExists As Boolean = False
        Dim bVinylExists As Boolean = False
        Dim bExtrusionNotExists As Boolean = False
        'a mullon cover or stacker should not have vinyl or sanding added to it
        Dim bFrontCheck As Boolean = False
        '2nd layer of above
        Dim omullcheck As Boolean = False
        Dim oDirectAssembly As MultilevelBom
        Dim oRoutingCodes As ArrayList
        Dim oMainAssembly As MultilevelBom = CSSharedFunctions.BOM_GetParentAssembly_MainAssembly(Common, oAssembly)
        Dim sReleasingView As String = GetInstructionValues(oMainAssembly.Instructions.Item("Releasing View"))
        Dim oPart As MultilevelBomPart
        Dim oTemplate As DataTable
        oDirectAssembly = CSSharedFunctions.BOM_GetParentAssembly(Common, oAssembly)
        oRoutingCodes = oAssembly.Routing
        Dim bkitting As Boolean
        If oAssembly.Name.Contains("Margin") Then
            bkitting = True
        End If

        'make sure there is an aluminum Extrusion part calss in the parts 
        For Each oPart In oAssembly.Parts
            If GetInstructionValues(oPart.Instructions.Item("Part Class")) = "Aluminum Extrusion" Then
                bAluminumExists = True
            ElseIf GetInstructionValues(oPart.Instructions.Item("Part Class")) = "Fiberglass" Then
                ' Fiberglass counts only when its Profile matches at least one extrusion template
                ' row.
                oTemplate = CSSharedFunctions.BOM_GetExtrusionTemplateWithMillPartNumber(LibraryObject, GetInstructionValues(oPart.Instructions.Item("Profile")))
                If oTemplate IsNot Nothing Then
                    If oTemplate.Rows.Count > 0 Then
                        bAluminumExists = True
                    End If
                End If
            ElseIf GetInstructionValues(oPart.Instructions.Item("Part Type")) = "Sub Frame" Then
                bAluminumExists = True
            End If
        Next

        ' bVinylExists and bExtrusionNotExists are taken from every child of the direct parent, so
        ' this assembly's siblings are included.
        If oMainAssembly.Name.StartsWith("Field Mull Wood/Metal") Or oMainAssembly.Name.Contains("Mull Cover") Then
            If oDirectAssembly.Name.Contains("Mull") Then
                bExtrusionNotExists = False
                bVinylExists = False
                For Each oMLB As MultilevelBom In oDirectAssembly
                    For Each oPart In oMLB.Parts
                        If GetInstructionValues(oPart.Instructions.Item("Part Class")) = "Aluminum Extrusion" Then
                            bVinylExists = True
                        Else
                            bExtrusionNotExists = True
                        End If
                    Next

                Next
                If bVinylExists And bExtrusionNotExists Then
                    bFrontCheck = True
                Else
                    bFrontCheck = False
                End If
                ' Comparison binds tighter than And, so this reads bVinylExists And
                ' (bExtrusionNotExists = False): true only when every part in the sibling
                ' assemblies is Aluminum Extrusion. With 140, any extrusion part sets one of the
                ' two flags.
                If bVinylExists And bExtrusionNotExists = False Then
                    omullcheck = True
                Else
                    omullcheck = False
                End If
            End If
        End If
        'regardless routings should be deleted
        If bAluminumExists Then
            Dim oSanding As New List(Of String)
            Dim oBundling As New List(Of String)
            'Get Workstations Name form database 
            Dim oTable As DataTable = CSSharedFunctions.BOM_GetWorkstationDepartmentLocations(LibraryObject, False, 0)
            'put all the routecodes in a list that will be deleted or added
            Dim oDataRow As DataRow
            ' Sequence 90 workstations go straight onto the delete list. Sequence 80 and Radius
            ' Metal Bending only mark the assembly as a bundling candidate. With no table, both
            ' lists start empty.
            If oTable IsNot Nothing Then
                For Each oDataRow In oTable.Rows
                    'Aluminium Extrusion
                    If oDataRow.Item("SequenceNumber") = 90 Then oSanding.Add(CStr(oDataRow.Item("Name")))
                    'Aluminium Extrusion and Composite materials
                    If oDataRow.Item("SequenceNumber") = 80 Or oDataRow.Item("Name") = "Bradedor Radius Metal Bending" Then oBundling.Add(CStr(oDataRow.Item("Name")))
                Next
            End If
            'Check for Geometric Cutting and keeps check if it will be needed to be added to be deleted list
            Dim oStringStatus As String = ""
            Dim bGeoStatus As Boolean = False
            Dim bBundlingExists As Boolean = False
            Dim bAddBundling As Boolean = False
            Dim oCount As Integer
            ' oStringStatus ends as the name of the last route found in oBundling. Only its length
            ' is used later.
            For Each oRoutingCode As Workstation In oRoutingCodes
                If oRoutingCode.Name = "Bradedor Bundling" Then bBundlingExists = True
                'If has accessories add bundling
                If oRoutingCode.Name = "Bradedor Accessories" Then bAddBundling = True
                'for stiles put Direct and Radius sub assembly
                If oRoutingCode.Name = "Bradedor Double Hung Cutting" Then oSanding.Add("Bradedor Radius and Direct Set Sub Assembly")
                'swing door astragals get deleted, the VistaLuxe door assembly stays
                If oRoutingCode.Name = "Bradedor Warehouse" Then
                    oSanding.Add("Bradedor Swing Door Astragals")
                    oSanding.Remove("Bradedor VistaLuxe Door Assembly")
                    oSanding.Remove("XXXXssembly")
                End If
                If oRoutingCode.Name = "Bradedor Radius Metal Bending" Then oSanding.Add("Bradedor Radius and Direct Set Sub Assembly")
                'Check the Geometric exist and set wariable
                If oRoutingCode.Name = "Bradedor Geometric Cutting" Then
                    bGeoStatus = True
                Else
                    'If Geometric Cutting is not in routings then check if the current routing in the bundling routings
                    If oBundling.Contains(oRoutingCode.Name) Then
                        oStringStatus = oRoutingCode.Name
                    End If
                End If
            Next
            '*** This makes sure that if the assembly has extrusions it will add the geometric cutting to them they need to have it 
            '*** But no mixed assemblies should have geometric cutting with the other parts
            If bGeoStatus Then
                If oStringStatus.Length > 0 Then
                    oSanding.Add("Bradedor Geometric Cutting")
                Else
                    oStringStatus = "Bradedor Geometric Cutting"
                End If
            End If
            'with accessories the bundling routing gets removed too, except on mullion covers
            If Not bFrontCheck And Not omullcheck And bAddBundling Then oSanding.Add("Bradedor Bundling")
            ' Deletion runs only if some route is in oBundling or is Geometric Cutting. Otherwise
            ' nothing is removed, even when bAluminumExists is set.
            If oStringStatus.Length > 0 Then
                For Each oRoutingCode As Workstation In oRoutingCodes
                    If oSanding.Contains(oRoutingCode.Name) Then
                        DeleteRoutingFromAssembly(oAssembly, oRoutingCode.Name)
                        ' oCount starts at 0 for each assembly, so the deleted-route instructions
                        ' are numbered 1, 2, 3 and so on.
                        oCount = oCount + 1
                        AddNewAssembyInstruction(oAssembly, "BOM_Deleted Routed Code from Final Assembly" & oCount.ToString, oRoutingCode.Name)
                        ' A route's lead time instruction is removed together with the route.
                        If Not oAssembly.Instructions.Item("Leadtime " & oRoutingCode.Name) Is Nothing Then
                            DeleteInstructionFromAssembly(oAssembly, oAssembly.Instructions.Item("Leadtime " & oRoutingCode.Name))
                        End If
                    End If
                Next
            End If
        End If
        '*** start the recursion loop
        For Each oMLB As MultilevelBom In oAssembly
            ' Recursion runs whether or not this assembly had extrusions.
            RemoveFinalAssemblyRoutingsFromAluminumExtrusionAssemblies2(Common, oMLB)
        Next
    End Sub

    Private Sub AddReceivingSortGroupInstruction(ByVal Common As VSACommon)
        Dim oMLB As MultilevelBom
        Dim oW As AWindow
        Dim oSubMLB As MultilevelBom
        For Each oMLB In Common.MultiLevelBOM
            AddReceivingSortGroupInstruction2(Common, oMLB)
        Next
        For Each oW In Common.Windows
            For Each oSubMLB In oW.MultiLevelBOM
                AddReceivingSortGroupInstruction2(Common, oSubMLB)
            Next
        Next
    End Sub
    Private Sub AddReceivingSortGroupInstruction2(ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom)
        ' adds the routingcode to the parts so that the delivery scripts can find the location.
        Dim oPart As MultilevelBomPart
        Dim sEDILocation As String
        Dim sDescription As String
        Dim sDescrDetail As String
        Dim oPLN1 As MultilevelBomPartList
        Dim lSequenceNumCurrent As Single
        Dim sRouteCode As String
        Dim iSequenceNum As Integer
        Dim oRouteCode As Scheduling.Workstation
        Dim sRouteCodeText As String
        For Each oPart In oAssembly.Parts
            ' Only special-order parts get receiving instructions.
            If oPart.SpecialOrder Then
                'Glass Location
                If oPart.ID.StartsWith("Glass") Then
                    sEDILocation = GetInstructionValues(oPart.Instructions.Item("EDI Glazing Location"))
                    If sEDILocation <> "" Then
                        'Glass Location
                        AddNewPartInstruction(oPart, "Receiving Warehouse Code", sEDILocation)
                        sDescription = ""
                        oPLN1 = New MultilevelBomPartList
                        oPLN1.Add(oPart)
                        oPLN1 = LookupIMValue_PartList(Common, oPLN1, "Category")
                        If oPart.Instructions.Item("Category") IsNot Nothing Then
                            sDescription = oPart.Instructions.Item("Category").Value
                        Else
                            sDescription = "Glass"
                        End If
                        '*** edit for inn swing add glass type
                        If oAssembly.Name = "Glass" Then
                            sDescrDetail = GetInstructionValues(oAssembly.Instructions.Item("Glass OSM"))
                            If sDescrDetail.Length > 0 Then sDescription = sDescription & ", " & sDescrDetail
                        End If
                        'Glass Location
                        AddNewPartInstruction(oPart, "Receiving Warehouse Description", sDescription)
                        ' A glass part with an EDI location skips the route-based location below.
                        ' Without a location it falls through to the color check.
                        Continue For
                    End If
                End If
                ' Mill colored parts are only given a location when they are the only part in the
                ' assembly.
                If GetInstructionValues(oPart.Instructions.Item("Color")) <> "Mill" OrElse oAssembly.Parts.Count = 1 Then
                    'CC Location
                    lSequenceNumCurrent = 0
                    sRouteCode = ""
                    For Each oRouteCode In oAssembly.Routing
                        sRouteCodeText = oRouteCode.Name
                        iSequenceNum = GetScheduleSequenceNumberForRouteCodeID(oRouteCode.ID)
                        'Look for routes that are > 10 (Meaning not Maint Warehouse Runner or Warehouse Operations).  Lower SeqNum = Earlier in production
                        If (iSequenceNum > 10 Or oRouteCode.Name = "Cutting") AndAlso oRouteCode.Name <> "Bradedor MTO Kitting" Then
                            ' And binds tighter than OrElse, so the first qualifying route is
                            ' always taken and is replaced only by a strictly lower sequence
                            ' number, meaning earliest in production wins. For example, sequences
                            ' 40, 20, 30 give 20. If the first one taken has sequence 0, it is
                            ' never replaced.
                            If sRouteCode = "" OrElse iSequenceNum < lSequenceNumCurrent And lSequenceNumCurrent > 0 Then
                                lSequenceNumCurrent = iSequenceNum
                                sRouteCode = sRouteCodeText
                            End If
                        End If
                    Next
                    If sRouteCode <> "" Then
                        'CC Location
                        AddNewPartInstruction(oPart, "Receiving Warehouse Code", sRouteCode)
                        'Low Description
                        sDescription = GetInstructionValues(oPart.Instructions.Item("Profile")) & ", " & GetInstructionValues(oPart.Instructions.Item("Color"))
                        '*** edit. Glass should show only glass type. Same applies to GL ******
                        If oAssembly.Name = "Glass" Or sDescription = ", " Then
                            sDescription = ""
                        End If
                        'Look up IM "Category"
                        oPLN1 = New MultilevelBomPartList
                        oPLN1.Add(oPart)
                        oPLN1 = LookupIMValue_PartList(Common, oPLN1, "Category")
                        ' Category is read back from the part after the lookup. An empty value is
                        ' treated like a missing one.
                        If Not oPart.Instructions.Item("Category") Is Nothing AndAlso oPart.Instructions.Item("Category").Value <> "" Then
                            'Category
                            If sDescription = "" Then
                                sDescription = oPart.Instructions.Item("Category").Value
                            Else
                                sDescription &= ", " & oPart.Instructions.Item("Category").Value
                            End If
                        End If
                        ' The description builds up as Profile, Color, Category, then the glass or
                        ' screen type, each joined by ", ".
                        If oAssembly.Name = "Glass" Then
                            sDescrDetail = GetInstructionValues(oAssembly.Instructions.Item("Glass OSM"))
                            'Glass Type
                            If sDescrDetail.Length > 0 Then sDescription &= ", " & sDescrDetail
                        ElseIf oAssembly.Name.Contains("Screen") Then 'Open screen
                            sDescrDetail = GetInstructionValues(oAssembly.Instructions.Item("Screen OSM"))
                            'Screen Type
                            If sDescrDetail.Length > 0 Then sDescription &= ", " & sDescrDetail
                        End If
                        'CC Description
                        AddNewPartInstruction(oPart, "Receiving Warehouse Description", sDescription)
                    End If
                End If
            End If
        Next
        For Each oSubMLB As MultilevelBom In oAssembly
            AddReceivingSortGroupInstruction2(Common, oSubMLB)
        Next
    End Sub

    Private Sub SplitPDLBarPartsForBinningAndCarting(ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom)
        '*** needed for count boards.
        Dim lMaxBarCount As Integer = 25
        Dim oNewParts As New MultilevelBomPartList
        Dim oNewPart As MultilevelBomPart
        Dim lBarCount As Single
        Dim bChangeValue As Boolean
        Dim lValue_New As Integer
        Dim oPart As MultilevelBomPart
        For Each oPart In oAssembly.Parts
            '*** needed for count boards. to correcttly count the number of bars in a pdl order.
            If oPart.Description.Contains("PDL Bar") Then
                '*** get the values
                lBarCount = GetInstructionValues_Numeric(oPart.Instructions.Item("Quantity"))
                ' The threshold matches lMaxBarCount, so quantities of 25 or less are never split.
                If lBarCount > 25 Then
                    ' Number of needed partsby dividing value of parts according to Max Quantity of Parts per Box.  Always round up.
                    lValue_New = Round(lBarCount / lMaxBarCount, 1, RoundingDirections.Up)
                    ' if value for all parts are the same, new Part Value will be of max quantity of bars.
                    bChangeValue = oPart.Value = lBarCount
                    While lValue_New <> 1
                        ' copy part to add to the order
                        oNewPart = CopyBOMParts(New MultilevelBomPart, oPart)
                        ' decrease quantity by max number of bars.
                        oNewPart.Instructions.Item("Quantity").Value = lMaxBarCount
                        'Part Value
                        If bChangeValue Then
                            oNewPart.Value = lMaxBarCount
                        Else
                            oNewPart.Value = CalculatePartValue(oNewPart)
                        End If
                        ' add to the parts list
                        oNewParts.Add(oNewPart)

                        ' adjust original part's values so the parts will not be duplicates.
                        oPart.Value -= oNewPart.Value
                        '*** adjust the quantity to be the same
                        oPart.Instructions.Item("Quantity").Value = CDbl(oPart.Instructions.Item("Quantity").Value) - lMaxBarCount
                        'keep running while loop until the number of new parts is 1.
                        lValue_New -= 1
                    End While
                End If
            End If
        Next
        ' copy oNewParts collection into the assembly
        For Each oPart In oNewParts
            oAssembly.Parts.Add(oPart)
        Next
        Dim oSubAssembly As MultilevelBom
        Dim iExterior, iInterior As Integer
        For Each oSubAssembly In oAssembly
            ' Children are split before their bars are counted, so the counts below include the
            ' new copies.
            SplitPDLBarPartsForBinningAndCarting(Common, oSubAssembly)
            iInterior = 0
            iExterior = 0
            ' Sub-assemblies marked RemoveAssembly get no counts.
            If oSubAssembly.Name.Contains("PDL") And oSubAssembly.Instructions.Item("RemoveAssembly") Is Nothing Then
                For Each oPart In oSubAssembly.Parts
                    If GetInstructionValues(oPart.Instructions.Item("Bar Location")) = "Interior" Then
                        iInterior = iInterior + GetInstructionValues_Numeric(oPart.Instructions.Item("Quantity"))
                    ElseIf GetInstructionValues(oPart.Instructions.Item("Bar Location")) = "Exterior" And Not GetInstructionValues(oPart.Instructions.Item("Color")) = "Mill" Then
                        iExterior = iExterior + GetInstructionValues_Numeric(oPart.Instructions.Item("Quantity"))
                    End If
                Next
                'interior and exterior bar part count
                If iInterior > 0 Then
                    AddNewAssembyInstruction(oSubAssembly, "PDL Bar Count Interior", iInterior)
                    AddNewAssembyInstruction(oSubAssembly, "PDL Bar Count", iInterior)
                End If
                ' When both sides have bars, PDL Bar Count is written twice, with the exterior
                ' value written last.
                If iExterior > 0 Then
                    AddNewAssembyInstruction(oSubAssembly, "PDL Bar Count Exterior", iExterior)
                    'Low Part Bar Count
                    AddNewAssembyInstruction(oSubAssembly, "PDL Bar Count", iExterior)
                End If
                ' Removes an opposite-side count left from an earlier run, so only the side that
                ' has bars keeps its instruction.
                If iInterior > 0 And iExterior = 0 Then
                    'Low Part Bar Count External
                    If Not oSubAssembly.Instructions.Item("PDL Bar Count Exterior") Is Nothing Then
                        DeleteInstructionFromAssembly(oSubAssembly, oSubAssembly.Instructions.Item("PDL Bar Count Exterior"))
                    End If
                End If
                If iExterior > 0 And iInterior = 0 Then
                    If Not oSubAssembly.Instructions.Item("PDL Bar Count Interior") Is Nothing Then
                        'Low Part Bar Count Internal
                        DeleteInstructionFromAssembly(oSubAssembly, oSubAssembly.Instructions.Item("PDL Bar Count Interior"))
                    End If
                End If
                ' This checks the parent's own instructions, not the sub-assembly's. A parent
                ' named PDL with no parts of its own gets the missing side copied from the side it
                ' has.
                If oAssembly.Parts.Count = 0 And oAssembly.Name.Contains("PDL") Then
                    'high Part Bar Count
                    If Not oAssembly.Instructions.Item("PDL Bar Count Interior") Is Nothing And oAssembly.Instructions.Item("PDL Bar Count Exterior") Is Nothing Then
                        AddNewAssembyInstruction(oAssembly, "PDL Bar Count Exterior", oAssembly.Instructions.Item("PDL Bar Count Interior").Value)
                    ElseIf Not oAssembly.Instructions.Item("PDL Bar Count Exterior") Is Nothing And oAssembly.Instructions.Item("PDL Bar Count Interior") Is Nothing Then
                        AddNewAssembyInstruction(oAssembly, "PDL Bar Count Interior", oAssembly.Instructions.Item("PDL Bar Count Exterior").Value)
                    End If
                End If
            End If
        Next
    End Sub


End Class
