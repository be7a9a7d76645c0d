#Region " Imports "

Imports TormeVex.NameValue
Imports TormeVex.Scheduling

Imports TormeVex.SharedTypeDefinitions
Imports TormeVex.TaskGeneration
Imports TormeVex.TaskGeneration.SharedTypeDefinitions
Imports TormeVex.VersionRevision

Imports WeltaRia

#End Region


Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Walks the assembly tree and, for each special-order part, sets the purchasing lead time,
    ''' schedule calendar and route codes on the owning assembly. It also fills in vendor part
    ''' numbers from the item masters.
    ''' </summary>
    Private Sub AddSpecialOrderAssemblyInstructions(ByVal oAssembly As CommonLibrary.MultilevelBom)

        For Each oPart As CommonLibrary.MultilevelBomPart In oAssembly.Parts
            'Leadtime Purchasing

            Dim Leadtime_Manawa As Single = 1

            If oPart.SpecialOrder Then

                Dim AddLeadtimeLogic As Boolean = True

                ' A RemoveAssembly instruction skips only the lead time, calendar and routing
                ' work. The vendor part number lookup below still runs for the part.
                If oPart.Instructions("RemoveAssembly") IsNot Nothing Then
                    AddLeadtimeLogic = False
                End If

                If AddLeadtimeLogic Then

                    ' The ElseIf below repeats every condition except the BradedorSupply one. So
                    ' it only runs for part IDs containing "BradedorSupply" that pass the other
                    ' checks. Those parts get the Bradedor Supply route, not Bradedor Purchasing.
                    If oPart.ID.Contains("BradedorSupply") = False And _
                            GetInstructionValues(oPart.Instructions("Profile")) <> "B8814" And _
                            CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Manawa Purchasing") = False And _
                            oPart.ID.Contains("Fentech") = False Then
                        'Add Leadtime Bradedor Purchasing
                        Dim LeadtimeManawa As CommonLibrary.MultilevelBomInstruction = oAssembly.Instructions("Leadtime Bradedor Purchasing")
                        Dim daysManawa As Single = GetInstructionValues_Numeric(LeadtimeManawa)
                        Dim Leadtime_Purchased As CommonLibrary.MultilevelBomInstruction = oPart.Instructions("Purchased Leadtime")
                        Dim daysPurchased As Single = GetInstructionValues_Numeric(Leadtime_Purchased)

                        If LeadtimeManawa Is Nothing Then
                            ' Example: Purchased Leadtime of 5 gives "6". The extra day comes
                            ' from Leadtime_Manawa. If the part has no Purchased Leadtime
                            ' instruction, the value is whatever GetInstructionValues_Numeric
                            ' returns for Nothing, plus 1.
                            oAssembly.AddMultiLevelInstruction("Leadtime Bradedor Purchasing", CStr(daysPurchased + Leadtime_Manawa))

                            'Add Route Code Bradedor Purchasing
                            If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Purchasing") = False Then
                                CSSharedFunctions.BOM_AddRouteCodes(oAssembly.Routing, "Bradedor Purchasing", 107, 0, 0)
                            End If
                        Else
                            Dim LeadtimeTotal As Single = daysPurchased + Leadtime_Manawa
                            ' No comparison with the existing value is made here. This part's
                            ' purchased lead time plus one day is written.
                            AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Purchasing", CStr(LeadtimeTotal))
                        End If


                        'Schedule Calendar
                        Dim Calendar_Bradedor_Purchasing As CommonLibrary.MultilevelBomInstruction = oAssembly.Instructions("Schedule Calendar")

                        ' Whatever calendar the assembly had is overwritten with Bradedor
                        ' Purchasing.
                        If Calendar_Bradedor_Purchasing Is Nothing Then
                            AddNewAssembyInstruction(oAssembly, "Schedule Calendar", "Bradedor Purchasing")
                        Else
                            Calendar_Bradedor_Purchasing.Value = "Bradedor Purchasing"
                        End If

                        'Part Specific Instructions
                        Select Case oPart.ID
                            Case "Balances-Caldwell"
                                AddNewPartInstruction(oPart, "2159W - Caldwell", "CALDWELL")
                        End Select

                        'Route Code Updates - Remove Bradedor Extrusions and Bradedor Hardware
                        Dim RoutingScheduleWorkstation As New ArrayList
                        Try
                            For Each oRoutCode As TormeVex.Scheduling.Workstation In oAssembly.Routing
                                Select Case oRoutCode.Name
                                    ' Bradedor Extrusions and Bradedor Hardware are dropped from
                                    ' the routing of any assembly holding a qualifying
                                    ' special-order part.
                                    Case "Bradedor Extrusions"
                                        Continue For
                                    Case "Bradedor Hardware"
                                        Continue For
                                    ' Bradedor Screen is kept only when Milenix Supplied is
                                    ' exactly "True". The assembly's instruction comes first,
                                    ' and the part's instruction is used only when the
                                    ' assembly value is empty.
                                    Case "Bradedor Screen"
                                        'check Milenix supplied instruction.
                                        Dim MilenixSupplied As String
                                        MilenixSupplied = GetInstructionValues(oAssembly.Instructions("Milenix Supplied"))

                                        If MilenixSupplied = "" Then
                                            MilenixSupplied = GetInstructionValues(oPart.Instructions("Milenix Supplied"))
                                        End If

                                        If MilenixSupplied = "True" Then
                                            RoutingScheduleWorkstation.Add(oRoutCode)
                                        End If

                                    Case Else
                                        ' Every other route code is kept unless its name
                                        ' contains "Capacity". The match is case-sensitive.
                                        If oRoutCode.Name.Contains("Capacity") = False Then
                                            RoutingScheduleWorkstation.Add(oRoutCode)
                                        End If
                                End Select

                            Next
                        Catch ex As Exception
                        End Try
                        ' The routing is replaced by the filtered list, not edited in place.
                        ' If enumeration throws, the empty catch carries on, and Routing
                        ' becomes only the workstations collected before the failure.
                        oAssembly.Routing = RoutingScheduleWorkstation

                    ElseIf GetInstructionValues(oPart.Instructions("Profile")) <> "B8814" And _
                            CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Manawa Purchasing") = False And _
                            oPart.ID.Contains("Fentech") = False Then

                        If CSSharedFunctions.BOM_CheckRouteCodeExist(oAssembly, "Bradedor Supply") = False Then
                            'Add Route Code Bradedor Supply
                            CSSharedFunctions.BOM_AddRouteCodes(oAssembly.Routing, "Bradedor Supply", 114, 0, 0)

                            ' The calendar and Leadtime Bradedor Supply are set only when the
                            ' route code is first added. Later qualifying parts in the same
                            ' assembly leave them unchanged.
                            AddNewAssembyInstruction(oAssembly, "Schedule Calendar", "Bradedor Supply")

                            Dim LeadtimePurchased As CommonLibrary.MultilevelBomInstruction = oPart.Instructions("Purchased Leadtime")
                            Dim daysPurchased As Single = GetInstructionValues_Numeric(LeadtimePurchased)
                            AddNewAssembyInstruction(oAssembly, "Leadtime Bradedor Supply", CStr(daysPurchased + Leadtime_Manawa))
                        End If

                    End If
                End If

                If oPart.Instructions("Vendor Part Number") Is Nothing Then
                    Dim Vendor As String = ""
                    Dim VendorPartDataTable As DataTable = CSSharedFunctions.BOM_GetDefaultVedorPartLocationFromItemMasters(LibraryObject, oPart.ID)
                    If Not VendorPartDataTable Is Nothing Then
                        ' If several rows carry a non-null VendorPartNumber, the last one read
                        ' wins.
                        For Each dr As DataRow In VendorPartDataTable.Rows
                            If Not dr Is Nothing AndAlso _
                                    Not dr("VendorPartNumber") Is Nothing AndAlso _
                                    Not IsDBNull(dr("VendorPartNumber")) Then
                                Vendor = CStr(dr("VendorPartNumber"))
                            End If

                        Next
                    End If

                    ' When no vendor number is found, neither instruction is added. The part
                    ' stays without a Vendor Part Number, and the lookup repeats on the next
                    ' pass.
                    If Not Vendor = "" Then
                        AddNewPartInstruction(oPart, "Vendor Part Number", Vendor)

                        ' The EDI number is only filled in alongside a newly added Vendor Part
                        ' Number. An existing EDI value is never overwritten.
                        If oPart.Instructions("EDI Vendor Part Number") Is Nothing Then
                            AddNewPartInstruction(oPart, "EDI Vendor Part Number", Vendor)
                        End If
                    End If
                End If
            End If
        Next

        ' Children are visited after this assembly's parts. Each child applies the same rules
        ' to its own parts and routing.
        For Each oChildAssembly As CommonLibrary.MultilevelBom In oAssembly
            AddSpecialOrderAssemblyInstructions(oChildAssembly)
        Next

    End Sub

    ''' <summary>
    ''' Vinyl counterpart of the method above. It uses the Manawa Purchasing lead time, calendar
    ''' and route code, and strips only Capacity route codes.
    ''' </summary>
    Private Sub AddSpecialOrderAssemblyInstructions_Vinyl(ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oWindow As SeldaVex.AWindow)

        Dim bSlidingDoor As Boolean

        For Each oPart As CommonLibrary.MultilevelBomPart In oAssembly.Parts
            'Leadtime Manawa Purchasing

            Dim Leadtime_Manawa As Single = 1
            Dim sPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
            ' This depends only on oWindow, so it is the same for every part.
            bSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(oWindow)

            ' Screens and screen channels never change the assembly's lead time, calendar or
            ' routing, even when they are special order.
            If oPart.SpecialOrder = True And _
                    sPartType <> "Screen Channel" And _
                    sPartType <> "Screen" Then
                'Add Leadtime Manawa Purchasing
                Dim LeadtimeManawa As CommonLibrary.MultilevelBomInstruction = oAssembly.Instructions("Leadtime Manawa Purchasing")
                Dim daysManawa As Single = GetInstructionValues_Numeric(LeadtimeManawa)
                Dim Leadtime_Purchased As CommonLibrary.MultilevelBomInstruction = oPart.Instructions("Purchased Leadtime")
                Dim daysPurchased As Single = GetInstructionValues_Numeric(Leadtime_Purchased)

                ' And binds tighter than Or, so this reads as (Glass assembly in Forgent
                ' Series) or (Teutonic Series sliding door). The assembly name check does not
                ' apply to the Teutonic case.
                If oAssembly.Name = "Glass" And oWindow.SeriesName = "Forgent Series" Or _
                        oWindow.SeriesName = "Teutonic Series" And
                        bSlidingDoor = True Then
                    Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")

                    If strUnitType = "Glass Only" Then
                        daysPurchased = GetInstructionValues(oPart.Instructions("Purchased Leadtime"))
                        ' Example for Glass Only: Purchased Leadtime of 5 gives 5 + (-2) = 3
                        ' days. For any other unit type the lead time is fixed at 1 + 0 = 1
                        ' day.
                        Leadtime_Manawa = -2
                    Else
                        daysPurchased = 1
                        Leadtime_Manawa = 0
                    End If
                End If

                If LeadtimeManawa Is Nothing Then
                    oAssembly.AddMultiLevelInstruction("Leadtime Manawa Purchasing", CStr(daysPurchased + Leadtime_Manawa))

                    'Add Route Code Manawa Purchasing
                    CSSharedFunctions.BOM_AddRouteCodes(oAssembly.Routing, "Manawa Purchasing", 166, 0, 0)
                Else
                    Dim LeadtimeTotal As Single = daysPurchased + Leadtime_Manawa

                    ' Both branches store LeadtimeTotal, so the existing value is replaced
                    ' whenever this part's total differs from it.
                    If LeadtimeTotal > daysManawa Then
                        LeadtimeManawa.Value = CStr(LeadtimeTotal)

                    ElseIf LeadtimeManawa.Value > LeadtimeTotal Then
                        LeadtimeManawa.Value = CStr(LeadtimeTotal)
                    End If
                End If

                'Schedule Calendar
                Dim Calendar_Manawa_Purchasing As CommonLibrary.MultilevelBomInstruction = oAssembly.Instructions("Schedule Calendar")

                If Calendar_Manawa_Purchasing Is Nothing Then
                    AddNewAssembyInstruction(oAssembly, "Schedule Calendar", "Manawa Purchasing")
                Else
                    Calendar_Manawa_Purchasing.Value = "Manawa Purchasing"
                End If

                'Route Code Updates - Remove Capacity route codes
                Dim RoutingScheduleWorkstation As New ArrayList
                Try
                    For Each oRoutCode As TormeVex.Scheduling.Workstation In oAssembly.Routing
                        If oRoutCode.Name.Contains("Capacity") = False Then
                            RoutingScheduleWorkstation.Add(oRoutCode)
                        End If
                    Next
                Catch ex As Exception
                End Try
                ' As in the wood path, Routing becomes whatever was collected. An exception
                ' during enumeration leaves a partial list.
                oAssembly.Routing = RoutingScheduleWorkstation
            End If
        Next

        For Each oChildAssembly As CommonLibrary.MultilevelBom In oAssembly
            AddSpecialOrderAssemblyInstructions_Vinyl(oChildAssembly, oWindow)
        Next

    End Sub

    Private Sub AdditionalLinesBOM(ByVal common As SeldaVex.AVSACommon)
        ' There is a significant amount of code here, but the task is very simple:
        ' Move any mull kits that belong to this common in each of the additional
        ' mull lines to this common. This moving includes the addition of the
        ' appropriate parts and sold lines from the addition line to this common.

        ' This will put the mull kit into this common. Later, the mull kit will
        ' be removed from the extra lines and subsequently generated appropriately.

        ' Also, parent/child relationships have been setup in the addition lines,
        ' instead of an MWG hierarchy to support multiple quantities. So, relationships
        ' between commons will flow through the additional lines. There is no need for
        ' the MWG to reflect the child/parent relationship between the main common
        ' and the addition common. Also, the addition line is not a window, though
        ' complement items can be added to AWindow objects.

        ' First, get the mull group into which this common's first window appears
        Dim oSubMullGroup As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(common.Windows(0))

        ' Now, figure out which addition line to this common is the first addition 
        ' line in the mull group. Addition lines have a one-to-many relationship
        ' between one common and many child commons. Each child common represents the
        ' window that involved the creation of the addition line. Therefore, by finding
        ' the parent common whose child common appears in this common's subset of MWG
        ' then we have found this common's addition line. Actually, we are only 
        ' searching for the first addition line, since that is where the first common
        ' in the MWG will assign all the missing items for all the commons in the subset.
        ' Therefore, I do not have to find _all_ the parent commons of additional 
        ' lines for all windows in subset of MWG.
        Dim commonAdditionalLine As SeldaVex.AVSACommon = Nothing
        ' This and commonAdditionalLine stay Nothing when the window is in no sub mull group.
        ' In that case the mull kit and cleanup steps below are skipped.
        Dim commonFirstMullAddition As SeldaVex.AVSACommon = Nothing

        'Wood/Metal Hardware is attached to the second mull lite of the mull group. This is so all sub mullions hardware can be assigned to a single common
        If Not oSubMullGroup Is Nothing Then
            ' The owner of the first window in the sub mull group holds the additional lines
            ' for the whole group. Every common in the group compares itself against it.
            If oSubMullGroup.WIDs.Count > 0 Then
                commonAdditionalLine = oSubMullGroup.WIDs(0).ParentCommon
                ' The commons list is never added to, so the Contains check is true for every
                ' window in WIDs.
                Dim commons As New List(Of AVSACommon)
                For Each oWindow As AWindow In oSubMullGroup.WIDs
                    If Not commons.Contains(oWindow.ParentCommon) Then commonFirstMullAddition = oWindow.ParentCommon
                Next
            End If
        End If


        ' In creating the missing items for the first addition common, I need to create
        ' a few temporary lines to rely on the bom generation rules to figure out
        ' what is going on. Note that addition lines cannot relate back to the common
        ' (and therefore containing window) that the relationship was established. This
        ' is intentional (I think), and is a duplication of each other's information (a 
        ' serious concern). Also, addition lines do ever move around common, so that 
        ' information is maintained. In creating a need temporary common, which will
        ' be in the addition line, this common already exists in the vsa project. So,
        ' this will lead to duplication of that common's information, and the messing
        ' up of the bom generation logic. Therefore, all addition sub-commons that are 
        ' temporary, and will be deleted from the project later, must be given a 
        ' special sub-common id. This special id will mark these commons as temporary,
        ' allowing the absolute deletion of those temporary commons later. I will be
        ' absolutely certain that there are not usual child commons with this special
        ' id must be done during the mull kit generation phase of this code. If the
        ' code determines that there are no child commons with the special sub-common
        ' id, then the product code generated by the bom generation rules will be 
        ' deleted from any addition commons.

        Dim sTempAdditionalLineCommonID As String = "TempLineItem"

        If Not oSubMullGroup Is Nothing Then
            If oSubMullGroup.WIDs.Count > 0 Then
                If Not commonAdditionalLine Is Nothing Then
                    ' Only the common that owns the group's first window creates the temporary
                    ' loose line. The others take their items from it further down.
                    If common Is commonAdditionalLine Then
                        ' Now, create the addition common, and generate its items in order
                        ' to determine what type of window it is: Combination, Specify, etc.  
                        ' We will need this information to determine exactly which parts
                        ' the additional line will have as its depiction of the missing
                        ' items on the first mullion.
                        Dim bIsMullKit As Boolean = False
                        ' One Mull Kit window anywhere in the group is enough. Field service
                        ' windows are judged by Replacement Item instead of Unit Type.
                        For Each oWindow As Window In oSubMullGroup.WIDs
                            Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
                            If CSSharedFunctions.CC_IsFieldService(oWindow) Then
                                strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True, "")
                            End If
                            If strUnitType = "Mull Kit" Then
                                bIsMullKit = True
                            End If
                        Next

                        If bIsMullKit Then
                            For Each oMull As Mull In oSubMullGroup.Mulls

                                Dim subCommonMullatCommonStep As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Include Mull Kit For This Mull")
                                ' The question must exist and be visible, and its answer must
                                ' be visible with backend name "Specify". A hidden answer
                                ' counts as not chosen.
                                If subCommonMullatCommonStep IsNot Nothing AndAlso _
                                    subCommonMullatCommonStep.Visible AndAlso _
                                    subCommonMullatCommonStep.CurrentAnswer IsNot Nothing AndAlso _
                                    subCommonMullatCommonStep.CurrentAnswer.Visible AndAlso _
                                    subCommonMullatCommonStep.CurrentAnswerBackendName = "Specify" Then


                                    Dim WindowCount As Integer = CSSharedFunctions.BOM_GetLooseMullCounter(oSubMullGroup, oMull)
                                    Dim ProductCodeValue As String = ""

                                    'Field Mull Steel
                                    If ProductCodeValue = "" Then
                                        Dim IncludeSteelStiffenerMullatCommonStep As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Include Steel Stiffener")
                                        If IncludeSteelStiffenerMullatCommonStep IsNot Nothing AndAlso _
                                                    IncludeSteelStiffenerMullatCommonStep.Visible AndAlso _
                                                    IncludeSteelStiffenerMullatCommonStep.CurrentAnswer IsNot Nothing AndAlso _
                                                    IncludeSteelStiffenerMullatCommonStep.CurrentAnswer.Visible AndAlso _
                                                    IncludeSteelStiffenerMullatCommonStep.CurrentAnswerBackendName = "Yes" Then
                                            ' Example: WindowCount 3 gives "Field Mull Steel 3".
                                            ' AdditionalLinesBOM_GetProductCodeForLookup strips
                                            ' the counter back off for matching.
                                            ProductCodeValue = "Field Mull Steel " & CStr(WindowCount)
                                        End If
                                    End If

                                    'Field Mull Hardware
                                    If ProductCodeValue = "" Then
                                        Dim IncludeSteelHardwareMullatCommonStep As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Include Steel Stiffener Hardware")
                                        If IncludeSteelHardwareMullatCommonStep IsNot Nothing AndAlso _
                                                    IncludeSteelHardwareMullatCommonStep.Visible AndAlso _
                                                    IncludeSteelHardwareMullatCommonStep.CurrentAnswer IsNot Nothing AndAlso _
                                                    IncludeSteelHardwareMullatCommonStep.CurrentAnswer.Visible AndAlso _
                                                    IncludeSteelHardwareMullatCommonStep.CurrentAnswerBackendName = "Yes" Then
                                            ' Hardware carries no window counter, unlike steel
                                            ' and wood/metal.
                                            ProductCodeValue = "Field Mull Hardware"
                                        End If
                                    End If

                                    'Field Mull Wood/Metal
                                    If ProductCodeValue = "" Then
                                        Dim IncludeMullCasingGlazingatCommonStep As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Include Mull Casing/Cover")
                                        If IncludeMullCasingGlazingatCommonStep IsNot Nothing AndAlso _
                                                    IncludeMullCasingGlazingatCommonStep.Visible AndAlso _
                                                    IncludeMullCasingGlazingatCommonStep.CurrentAnswer IsNot Nothing AndAlso _
                                                    IncludeMullCasingGlazingatCommonStep.CurrentAnswer.Visible AndAlso _
                                                    IncludeMullCasingGlazingatCommonStep.CurrentAnswerBackendName = "Yes" Then
                                            ProductCodeValue = "Field Mull Wood/Metal " & CStr(WindowCount)
                                        End If
                                    End If


                                    ' A mull with no qualifying answer ends the search. Later
                                    ' mulls in the group are not checked.
                                    If ProductCodeValue = "" Then Exit For

                                    Dim add As New SeldaVex.VSACommon()
                                    add.LongDescription = "Loose " & ProductCodeValue
                                    add.ShortDescription = "Loose " & ProductCodeValue

                                    add.ProductCode = ProductCodeValue
                                    add.CategoryCode = common.CategoryCode

                                    add.ExtraLineQuantity = 1

                                    ' This tag is how the temporary line is found and removed
                                    ' at the end of this method. Real additional lines must
                                    ' never carry this ID, or they would be deleted too.
                                    add.PKGeneratedLineID = sTempAdditionalLineCommonID

                                    ' Records which window the loose line was made for, using
                                    ' the first window of this common.
                                    add.ExtraFields.Add(New CommonLibrary.NameValue.clsNameValue("LinkedWindow", common.Windows(0).ID.ToString))

                                    commonAdditionalLine.AdditionalLines.Add(add)

                                    ' At most one temporary loose line is created per call.
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        End If

        Dim RemoveAssembly As New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")

        ' Windows made at the Manawa location are treated as vinyl even when CC_IsVinyl says
        ' otherwise. Vinyl skips every AddComponentPartPackagingScheduleAndRoutings call
        ' below.
        Dim bvinyl As Boolean = CSSharedFunctions.CC_IsVinyl(common.Windows(0))
        Dim strManufacturingLocation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Internal Use", "Manufacturing Location", True, "")

        If strManufacturingLocation = "Manawa" Then
            bvinyl = True
        End If

        ' Now, check to see if the "live" common has any additional lines
        ' attached to it. These lines will be either mull kits or complementary
        ' items added to the window.
        For Each set_ As Windowset In common.WindowSets
            For loSU As Integer = 0 To set_.ParentWindowGroup.AdditionalLines.Count - 1
                ' False marks lines that belong to this common's own window groups.
                AdditionalLinesBOM2(set_.ParentWindowGroup.AdditionalLines(loSU), common, False)
            Next
        Next

        For loCommon As Integer = 0 To common.AdditionalLines.Count - 1
            ' Lines attached directly to this common are handled the same way as the window
            ' group lines above.
            AdditionalLinesBOM2(common.AdditionalLines(loCommon), common, False)
        Next

        ' The logic involved in moving items from the first mullion addition to
        ' the appropriate window units is very complicated. Now, finish up by moving
        ' all the information that is stored in the first mullion addition to the
        ' appropriate windows in the mull set to which this common has some affect.
        '
        ' We only care about this common (which should be the main common for the
        ' window unit), and only if this cuurent common's first window is in the
        ' first mullion addition, as specified above. This will look through the
        ' additional lines of the addition line, searching for those additions
        ' that contain a child common whose first window that appears in the mull
        ' subset in the addition line's mull group. Then, that complementary item
        ' (which is another addition line), will have its missing product code
        ' items applied to the current common. If we encounter a complementary
        ' item in the addition line, then we need to search for the first mullion
        ' addition is has a child common in its mull subset group's window set. This
        ' will allow the TDS items from the addition lines of the complementary item
        ' that appear closest to this common's first window to be included as well.
        ' This will help the bom generation logic for TDS items, in the event that
        ' TDS are the same across all units in a mull group.

        ' Before figuring out the applicable additions, we can only handle additions
        ' to this common if the first mullion addition has children in this common's
        ' mull group. This will be a many mullion only additions. Generally, this
        ' information is in the sills, corners, posts, glazing kits, hardware, jambs,
        ' and accessories. I have decided to also take the mull connectors, and any
        ' complementary items with children common that apply to these common's in
        ' the mull group. This gives the criteria that:
        ' Sill Parts, Corner Kit, Corner Post Kit, Corner Glazing Kit, Field Mull Hardware,
        ' Jambs, Accessories Hardware, Field Mull Wood/Metal, and Mull Connectors are 
        ' the only additions that we care about. Any with child commons that have their
        ' first window appearing in this common's subset mull groups will give their
        ' items to this common.
        If Not oSubMullGroup Is Nothing Then
            If oSubMullGroup.WIDs.Count > 0 Then
                If Not commonAdditionalLine Is Nothing Then
                    ' The owning common already has these lines as its own. Only the other
                    ' commons in the group pull the shared items from it.
                    If Not commonAdditionalLine Is common Then
                        Dim commonApplicationTypes As New List(Of String) From {"Sill Parts", _
                                                                                "Corner Kit", _
                                                                                "Corner Post Kit", _
                                                                                "Corner Glazing Kit", _
                                                                                "Field Mull Hardware", _
                                                                                "Jambs", _
                                                                                "Accessories Hardware", _
                                                                                "Field Mull Wood/Metal", _
                                                                                "Mull Connectors"}
                        ' We now must go through all the additional lines of the first mullion
                        ' addition searching for the applicable addition lines. 
                        For loAdditionalLines As Integer = 0 To commonAdditionalLine.AdditionalLines.Count - 1
                            ' Codes are normalized first, so numbered codes such as "Field
                            ' Mull Wood/Metal 2" match the plain names in the list.
                            If commonApplicationTypes.Contains(AdditionalLinesBOM_GetProductCodeForLookup(commonAdditionalLine.AdditionalLines(loAdditionalLines))) Then
                                ' True marks lines taken from another common's additional
                                ' lines.
                                AdditionalLinesBOM2(commonAdditionalLine.AdditionalLines(loAdditionalLines), common, True)

                                If bvinyl = False Then
                                    AddComponentPartPackagingScheduleAndRoutings(common, commonAdditionalLine.AdditionalLines(loAdditionalLines))
                                End If
                            End If
                        Next
                        ' We need to proceed by going through all of the window units in this 
                        ' common's window set, searching for the first window container in the mull 
                        ' group.
                        For Each set_ As Windowset In commonAdditionalLine.WindowSets
                            ' These are the owning common's window sets, not this common's.
                            ' Their group lines are shared with every common in the mull
                            ' group.
                            For loSU As Integer = 0 To set_.ParentWindowGroup.AdditionalLines.Count - 1
                                If commonApplicationTypes.Contains(AdditionalLinesBOM_GetProductCodeForLookup(set_.ParentWindowGroup.AdditionalLines(loSU))) Then
                                    AdditionalLinesBOM2(set_.ParentWindowGroup.AdditionalLines(loSU), common, True)

                                    If bvinyl = False Then
                                        AddComponentPartPackagingScheduleAndRoutings(common, set_.ParentWindowGroup.AdditionalLines(loSU))
                                    End If
                                End If
                            Next
                        Next
                    End If
                End If
            End If
        End If

        ' These are this common's own lines. Lines borrowed above already got packaging,
        ' schedule and routing in their loops.
        If bvinyl = False Then

            For Each set_ As Windowset In common.WindowSets
                For loSU As Integer = 0 To set_.ParentWindowGroup.AdditionalLines.Count - 1
                    AddComponentPartPackagingScheduleAndRoutings(common, set_.ParentWindowGroup.AdditionalLines(loSU))
                Next
            Next

            For z As Integer = 0 To common.AdditionalLines.Count - 1
                AddComponentPartPackagingScheduleAndRoutings(common, common.AdditionalLines(z))
            Next
        End If

        'Remove MLBomPart and Mullkit QTY line
        If Not commonAdditionalLine Is Nothing Then
            If Not commonFirstMullAddition Is Nothing Then
                ' Only the common picked as commonFirstMullAddition clears the temporary
                ' lines. This happens after every other step in this method has read them.
                If common Is commonFirstMullAddition Then
                    ' Walks backwards so RemoveAt does not shift the indexes still to be
                    ' visited. Each temporary line found replaces the whole MultiLevelBOM. If
                    ' several are tagged, the one at the lowest index is applied last and
                    ' wins.
                    For loAdditionalLines As Integer = commonAdditionalLine.AdditionalLines.Count - 1 To 0 Step -1
                        If commonAdditionalLine.AdditionalLines(loAdditionalLines).PKGeneratedLineID = sTempAdditionalLineCommonID Then
                            commonAdditionalLine.MultiLevelBOM.Clear()
                            commonAdditionalLine.MultiLevelBOM.AddRange(commonAdditionalLine.AdditionalLines(loAdditionalLines).MultiLevelBOM)
                            commonAdditionalLine.AdditionalLines.RemoveAt(loAdditionalLines)
                        End If
                    Next
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the product code with any trailing counter removed, for matching against
    ''' application types. For example, "Field Mull Steel 2" becomes "Field Mull Steel" and
    ''' "Complementary Item 3" becomes "Complementary Item". Codes that start with none of the
    ''' listed prefixes are returned unchanged.
    ''' </summary>
    Private Function AdditionalLinesBOM_GetProductCodeForLookup(ByVal oAdditionalLineBOMCommon As SeldaVex.VSACommon) As String
        ' We need to strip off the field mull counter from the product code 
        ' before the lookup will work. I have already set up the lookup table
        ' so that it generates field mull items for a sequentially numbered
        ' loose field mulls. In searching for the appropriate additions based
        ' on application tyoe, I need to ignore the number of field mulls, so 
        ' that one addition line represents the only necessary product code
        ' in the entire mull group. Also, while I am at it, I will remove
        ' the complementary item code. Since several can be added to a single
        ' mullion, I will end up with "complementary item 1" and 
        ' "complementary item 2". In order to include all of these in my 
        ' search from above, I will simply strip off the counter from 
        ' complementary item as well. This is done differently, since the 
        ' entire product code is defined by the user always. So, I cannot
        ' simply chop off the last three characters of the product code.
        Dim sProductCodeForLookup As String = oAdditionalLineBOMCommon.ProductCode
        ' Matching is by prefix, so any code starting with these words collapses to the same
        ' name, whatever follows.
        If sProductCodeForLookup.StartsWith("Field Mull Wood/Metal") Then
            sProductCodeForLookup = "Field Mull Wood/Metal"
        ElseIf sProductCodeForLookup.StartsWith("Field Mull Steel") Then
            sProductCodeForLookup = "Field Mull Steel"
        ElseIf sProductCodeForLookup.StartsWith("Complementary Item") Then
            sProductCodeForLookup = "Complementary Item"
            'Mull Connectors are attached to the second mull Lite in the mull group
        ElseIf sProductCodeForLookup.StartsWith("Mull Connectors") Then
            sProductCodeForLookup = "Mull Connectors"
        End If

        Return sProductCodeForLookup
    End Function

End Class
