Imports TormeVex.CommonConstants
Imports CSharedFunctions_AM = WeltaRia.PKLibrary.CSSharedFunctions
Imports TormeVex

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    'This subroutine is called by LookupTrackpointValue_Component to process blank profile and mfg processes specified for finished parts
    Private Function LookupBlankProfilesForFinishedPartTemplateLookup(ByVal Common As VSACommon, _
                                                                      ByVal oPart As MultilevelBomPart, _
                                                                      ByVal strProfile As String, _
                                                                      ByVal strPartType As String, _
                                                                      ByVal strMFGProcess As String) As String

        ' With no matching attribute rows, the profile passed in is returned unchanged.
        Dim strBlankProfileLookup As String = strProfile


        'Lookup entry in attibutes table for blank profiles
        Dim strSQL As String = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 356 AND Attr1 = '" & Replace(strProfile, "'", "''") & "' AND Attr2 = '" & Replace(strPartType, "'", "''") & "'"
        Dim dtBlankAttributes As DataTable = Nothing
        FillAttributeDataset(strSQL, dtBlankAttributes)


        Dim drBlankAttributes As DataRow


        ' Every matching row adds its own instructions, and the last row's values are the ones
        ' returned.
        For Each drBlankAttributes In dtBlankAttributes.Rows

            If Not drBlankAttributes Is Nothing Then
                strMFGProcess = drBlankAttributes.Item("Attr3")
                strBlankProfileLookup = drBlankAttributes.Item("AttrValue")

                AddNewPartInstruction(oPart, "Blank Profile", strBlankProfileLookup)
                AddNewPartInstruction(oPart, "Blank MFG Process", strMFGProcess)

            End If

        Next

        Return strBlankProfileLookup
    End Function

    ''' <summary>
    ''' Returns the stock finished part code, or a make-to-order code when none is found. Along
    ''' the way it writes the Part Length, Allocate Percentage, manufacturing process and PDL
    ''' report instructions on oPart.
    ''' </summary>
    Private Function LookupTrackpointValue_StockFinishedPartID(ByVal Common As VSACommon, _
                                                               ByVal oWindow As AWindow, _
                                                               ByVal oAssembly As MultilevelBom, _
                                                               ByVal oPart As MultilevelBomPart) As String

        'Setup default settings
        '
        Dim strReturnValue As String = "MakeToOrderWoodPart"
        ' Radius parts skip the stock lookup, so when a Radius instruction exists this default
        ' is always the returned value.
        If Not oPart.Instructions.Item("Radius") Is Nothing Then strReturnValue = "MakeToOrderRadiusWoodPart"
        Dim strFinishedPartSpecies As String = "-"
        Dim strFinishedPartParentSpecies As String = "-"
        Dim bBeadedPartFlag As Boolean

        Dim dLengthMax As Single = 0
        Dim fQuantity As Single = 1
        Dim strAllocatePercentage As String = "No"

        'GET INSTRUCTIONS
        'Component template name, needed for Beaded indicator
        Dim strTemplateName As String = ""
        If (Not oPart.Instructions.Item("Template Name") Is Nothing) Then strTemplateName = oPart.Instructions.Item("Template Name").Value

        'Interior species is passed in by the in transom header sub assembly
        If (Not oPart.Instructions.Item("Interior Species") Is Nothing) Then strFinishedPartSpecies = oPart.Instructions.Item("Interior Species").Value
        'Exterior species is passed in by the wood transom, stile and rail sub assembly
        If (Not oPart.Instructions.Item("Exterior Species") Is Nothing) Then strFinishedPartParentSpecies = oPart.Instructions.Item("Exterior Species").Value

        'Radius Parts
        If Not oPart.Instructions.Item("Cut Length (Rounded)") Is Nothing Then
            ' The rounded cut length is preferred. The plain cut length is read only when this
            ' one is missing, non-numeric or zero.
            If IsNumeric(oPart.Instructions.Item("Cut Length (Rounded)").Value) = True Then dLengthMax = CSng(oPart.Instructions.Item("Cut Length (Rounded)").Value)
        End If

        'Regular Parts, if not found then try just cut length
        If dLengthMax = 0 And Not oPart.Instructions.Item("Cut Length") Is Nothing Then
            If (IsNumeric(oPart.Instructions.Item("Cut Length").Value)) Then dLengthMax = CSng(oPart.Instructions.Item("Cut Length").Value)
        End If
        'Profile is passed in by the lookup sub assembly
        Dim strProfileLookup As String = GetInstructionValues(oPart.Instructions.Item("Profile"))
        'MFG Processs is passed in by the lookup sub assembly
        Dim strMFGProcess As String = GetInstructionValues(oPart.Instructions.Item("Manufacturing Process"))
        Dim strPartClass As String = ""
        If Not oPart.Instructions.Item("Part Class") Is Nothing Then strPartClass = oPart.Instructions.Item("Part Class").Value

        'If lookup blank is true then set the strProfileLookup to the blank profile
        If GetInstructionValues(oPart.Instructions.Item("Lookup Blank")) = "True" Then strProfileLookup = GetInstructionValues(oPart.Instructions.Item("Blank Profile"))

        'GET SWITCHES
        Dim strWindowSashMaterial As String
        strWindowSashMaterial = CSharedFunctions_AM.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")

        'OD-2016-0006 Get criteria for Beaded Parts
        Dim strProfile As String = ""
        ' The window profile is read only while the question is visible. Otherwise it stays
        ' empty and every SPSS test below is false.
        If Not oWindow.QuestionGroups("Unit") Is Nothing Then
            If Not oWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing Then
                If oWindow.QuestionGroups("Unit").Questions("Profile").Visible = True Then strProfile = oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString
            End If
        End If

        Dim strInstructionValuePartType As String = GetInstructionValues(oPart.Instructions.Item("Part Type"))
        ' And/Or do not short-circuit, so every door-type check is evaluated even when the
        ' part is not a stile or rail.
        bBeadedPartFlag = (strInstructionValuePartType.Contains("Stile") Or strInstructionValuePartType.Contains("Rail")) And strWindowSashMaterial = "Extruded" And (CSSharedFunctions.CC_IsExteriorDoor(oWindow) = True Or CSSharedFunctions.CC_IsSlidingDoor(oWindow) = True Or CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow) = True Or CSSharedFunctions.CC_IsMultiSlide(oWindow) = True Or CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow) = True Or strProfile.Contains("SPSS"))
        ' SPSS rails are beaded regardless of sash material or door type.
        If strProfile.Contains("SPSS") And strInstructionValuePartType.Contains("Rail") Then bBeadedPartFlag = True

        'Wide Wood Jamb Part, Exterior Species '125CC
        Dim bWideWoodJambFlag As Boolean = strInstructionValuePartType.Contains("Jamb") And (CSSharedFunctions.CC_IsExteriorDoor(oWindow) = True Or CSSharedFunctions.CC_IsSlidingDoor(oWindow) = True Or CSSharedFunctions.CC_IsFoldingDoor(oWindow) = True Or CSSharedFunctions.CC_IsMultiSlide(oWindow) = True Or CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow) = True Or strProfile.Contains("SPSS"))

        'Get the part quantity for the End Quantity Multiplier
        If Not oPart.Instructions.Item("Quantity") Is Nothing Then
            ' A missing or non-numeric quantity leaves the multiplier at 1.
            If IsNumeric(oPart.Instructions("Quantity").Value) Then fQuantity = CSng(oPart.Instructions("Quantity").Value)
        End If

        Dim bSearchStockedParts As Boolean = True
        Dim oResults As DataTable

        Dim bLookupBlank As Boolean = False
        If Not oPart.Instructions.Item("Blank Profile") Is Nothing Then
            'Continue Processing
            If (oPart.Instructions.Item("Blank Profile").Value.Length > 0) Then bLookupBlank = True
        End If

        'Interior PDL parts of impact units are looked up 2 longer
        If oPart.Description.Contains("PDL") And oPart.Description.Contains("Interior") Then
            Dim strWindowPerformance As String
            strWindowPerformance = CSharedFunctions_AM.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
            If strWindowPerformance.Contains("Impact") Then
                ' The +2 is applied before the lookup. It therefore affects the stock length
                ' searched, the allocation ratio and the make-to-order Part Length written
                ' below.
                dLengthMax += 2
            End If
        End If

        If bSearchStockedParts = True Then

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Try to find based on species (parent), profile and species (child) and length
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            'If the part type is specifically for STILE, then get the king species instruction 
            'set by the Frame sub assembly
            If strFinishedPartSpecies = "-" And strFinishedPartParentSpecies = "-" Then
                ' The Species instruction is used only when neither interior nor exterior
                ' species was supplied.
                If Not oPart.Instructions.Item("Species") Is Nothing Then
                    strFinishedPartSpecies = oPart.Instructions.Item("Species").Value
                End If
            End If
            'Backup species to parent species, apply for all transom parts
            If (strFinishedPartSpecies = "-" Or strFinishedPartSpecies = "") Then strFinishedPartSpecies = strFinishedPartParentSpecies
            'Backup parent species to species, apply for all jamb parts
            If (strFinishedPartParentSpecies = "-" Or strFinishedPartParentSpecies = "") Then strFinishedPartParentSpecies = strFinishedPartSpecies
            'Check to see if an Alternate lookup speces instruction has been supplied
            If Not oPart.Instructions.Item("Alternate Species for Lookup") Is Nothing Then
                ' The alternate species replaces both child and parent species. It is set by
                ' the empty-result branch below, so a later pass looks the part up under the
                ' alternate species.
                strFinishedPartSpecies = oPart.Instructions.Item("Alternate Species for Lookup").Value
                strFinishedPartParentSpecies = oPart.Instructions.Item("Alternate Species for Lookup").Value
            End If


            'Check for FSC and no preserve treatment
            '
            Dim sWindowFSCTreatment As String
            Dim bNoPreserve As Boolean
            'Get window question FSC Unit response
            sWindowFSCTreatment = CSharedFunctions_AM.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "FSC Unit", True, "")
            ' An empty FSC answer leaves the species unchanged.
            If (sWindowFSCTreatment.Length > 0) Then
                If (Not sWindowFSCTreatment = "No") Then
                    ' Any answer other than empty or "No" switches both species to FSC. The
                    ' answer comes from the first window in Common, not from oWindow.
                    strFinishedPartSpecies = "FSC"
                    strFinishedPartParentSpecies = "FSC"
                End If
            End If
            'Get window question Wood Treatment response
            bNoPreserve = CSharedFunctions_AM.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Wood Treatment", True, "") = "No"
            If bNoPreserve = True Then
                ' The species steps run in a fixed order and each later step overrides the
                ' earlier ones. The fallback species is replaced by the alternate lookup
                ' species, then by FSC, and a "No" wood treatment replaces all of them with
                ' NoPreserve.
                strFinishedPartSpecies = "NoPreserve"
                strFinishedPartParentSpecies = "NoPreserve"
            End If

            'SESV-297
            'SESV-465
            'Radius parts are not looked up as stock finished parts
            If oPart.Instructions.Item("Radius") Is Nothing Then
                'Backup length deduction
                Dim fBackupLengthDeduction As Single = 999
                Dim fPartLength As Single = 0
                Dim strReturnCode As String = ""
                ' This captures dLengthMax after any impact PDL increase, so both lookup
                ' passes search the same length.
                Dim fLookupLength As Single = dLengthMax

                '1295WG-Arv-Edw-Installation Strap 5-Add Installation Strap to Finished Part Search
                'Part#    DESC
                '4677W    FP STRAP INSTALL 1/2 X 3
                Dim bIsCut As Boolean
                If strProfileLookup = "4677" Then
                    'SESV-773 Command - set bCut True, looking for finished cut strap 
                    'that already was cut to length during drill
                    bIsCut = True
                End If


                '1238 Mod Allocate wood parts when multiple parts are available in Trackpoint
                'Generate a list of branches to search for stock finished parts
                Dim llocationIDs As New List(Of String)
                'Add original branch to list to search first
                Dim strLocationID As String = GetLocationIDForStockedKanbanParts(oWindow, oAssembly, oPart)
                'Add instruction is original branch (kanban part)
                If strLocationID <> "" Then llocationIDs.Add(strLocationID)
                'OD-2021-0003 CA - min job charge - Ship Loose 
                'Determine if the ship loose flag has been set. If it has, search parent branch of CAS if it has one
                Dim bShipLoose As Boolean = GetInstructionValues(oPart.Instructions.Item("Ship Loose")) = "Yes"

                'Branches to lookup into for stocked finished parts
                If llocationIDs.Count > 0 Then
                    ' Ship loose is considered only when an original kanban branch was found.
                    If bShipLoose Then
                        Dim llocationIDsCAS As New List(Of String)
                        For Each strBranchLocationID As String In llocationIDs

                            'For CAS Ship Loose use 6 Mfg - BND (mfd_branches.integrationid = 2)and 4 Mfg ADR (mfd_branches.realbranchcode = 02c) stock
                            'CA - min job charge - ship short aluminum extrusions use BND (mfd_branches.integrationid = 2)
                            Dim dtI As DataTable = CSSharedFunctions.BOM_GetBranchInfoByBranchCode(Me.LibraryObject, strBranchLocationID)
                            If dtI IsNot Nothing Then
                                For Each drI As DataRow In dtI.Rows

                                    If drI IsNot Nothing Then
                                        ' Rows with a missing or DBNull parent are skipped.
                                        If drI("ParentBranchID") IsNot Nothing Then
                                            If Not IsDBNull(drI("ParentBranchID")) Then
                                                ' Only branches whose parent is branch 6 are
                                                ' redirected to the BND branches with integration ID
                                                ' 2. Each code is added once even if several
                                                ' original branches map to it.
                                                If drI("ParentBranchID") = 6 Then
                                                    Dim lBranchIDs As New List(Of Integer)
                                                    lBranchIDs.Add(2)
                                                    'Integration ID  BND 
                                                    If lBranchIDs.Count > 0 Then
                                                        Dim dtB As DataTable = CSSharedFunctions.BOM_GetBranchesByIntegrationID(Me.LibraryObject, "BND", lBranchIDs)
                                                        If dtB IsNot Nothing Then
                                                            For Each drB As DataRow In dtB.Rows
                                                                If drB IsNot Nothing Then
                                                                    If drB("BranchCode") IsNot Nothing Then
                                                                        If Not IsDBNull(drB("BranchCode")) Then
                                                                            If Not llocationIDsCAS.Contains(drB("BranchCode")) Then
                                                                                llocationIDsCAS.Add(drB("BranchCode"))
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            Next
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                Next
                            End If

                        Next
                        'Update llocationIDs to include the parent of all of the CA branches in llocationIDs
                        If llocationIDsCAS.Count > 0 Then
                            ' The original branches are replaced only when at least one BND
                            ' branch was found; otherwise ship-loose parts search the original
                            ' branch.
                            llocationIDs.Clear()
                            llocationIDs.AddRange(llocationIDsCAS)

                        End If
                    End If
                End If

                'Call the finished part lookup function
                oResults = CSSharedFunctions.BOM_GetFinishedPart(Me.LibraryObject, strProfileLookup, strFinishedPartSpecies, strFinishedPartParentSpecies, fLookupLength, llocationIDs)
                '

                'SESV-1117 Clean up un needed Tenon TYpe checks
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                'Matching Stock Finished Parts Returned
                '
                '---------------------------------------
                '1.   Matching Part Tenon Type(s)
                '2.           Matching Part Descriptions
                '             Matching Manufacturing Processes
                '
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '1. 
                GetStockedFinishedParts_GetTenonTypes(Common, oWindow, oAssembly, oPart, oResults)
                '2.
                GetStockedFinishedParts_CheckDescriptions(Common, oWindow, oAssembly, oPart, oResults)
                ' The filters run in this order on the same table, tenon types, then
                ' descriptions, then manufacturing process. Rows removed by one filter are not
                ' seen by the next.
                GetStockedFinishedParts_CheckManufacturingProcess(Common, oWindow, oPart, oResults)

                'BOMS-5880
                'OD-2021-0005 CA - min job charge - Ship Loose
                'If the lookup was not successful in the searched branches,
                'lookup in the warehouses of the parent branch of the original branch

                If (llocationIDs.Count > 0) Then

                    ' The parent-warehouse fallback runs only when a branch list existed and
                    ' the first lookup found no rows. With no branch at all, the part stays
                    ' make-to-order without any retry.
                    If (oResults Is Nothing) OrElse (oResults.Rows.Count = 0) Then

                        '
                        'Copy the branches already searched
                        Dim llocationIDsSearched As New List(Of String)
                        ' The searched branches are copied before the list is cleared because
                        ' the warehouse loop below excludes them. Otherwise a warehouse
                        ' already searched in the first pass would be queried again.
                        llocationIDsSearched.AddRange(llocationIDs)
                        'Remove the searched branches from the locationids lookup list
                        llocationIDs.Clear()

                        'SESV-1197 aluminum extrusions not being allocated to CAS
                        'Parents of the original branch
                        Dim lBranchParentIDs As New List(Of Integer)
                        ' Parent branches come from the original branch code even when ship
                        ' loose replaced the searched list with BND branches.
                        Dim dtP As DataTable = CSSharedFunctions.BOM_GetBranchInfoByBranchCode(Me.LibraryObject, strLocationID)
                        If dtP IsNot Nothing Then
                            For Each dr1 As DataRow In dtP.Rows
                                If dr1 IsNot Nothing Then
                                    If dr1("ParentBranchID") IsNot Nothing Then
                                        If Not IsDBNull(dr1("ParentBranchID")) Then
                                            ' Each parent of the original branch is collected.
                                            ' Several rows can add several parents to search.
                                            lBranchParentIDs.Add(CInt(dr1("ParentBranchID")))
                                        End If
                                    End If
                                End If
                            Next
                        End If

                        'Warehouses of the parent branches that have not been searched yet
                        If lBranchParentIDs.Count > 0 Then
                            Dim dtW As DataTable = CSSharedFunctions.BOM_GetBranchesByIntegrationID(Me.LibraryObject, "WHS", lBranchParentIDs)
                            If dtW IsNot Nothing Then
                                For Each drW As DataRow In dtW.Rows
                                    If drW IsNot Nothing Then
                                        If drW("BranchCode") IsNot Nothing Then
                                            If Not IsDBNull(drW("BranchCode")) Then
                                                If Not llocationIDsSearched.Contains(drW("BranchCode")) Then
                                                    llocationIDs.Add(drW("BranchCode"))
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        ' If every parent warehouse was already searched, no second query runs
                        ' and oResults keeps the empty result of the first pass.
                        If llocationIDs.Count > 0 Then
                            oResults = CSSharedFunctions.BOM_GetFinishedPart(Me.LibraryObject, strProfileLookup, strFinishedPartSpecies, strFinishedPartParentSpecies, fLookupLength, llocationIDs)
                            GetStockedFinishedParts_GetTenonTypes(Common, oWindow, oAssembly, oPart, oResults)
                            GetStockedFinishedParts_CheckDescriptions(Common, oWindow, oAssembly, oPart, oResults)
                            GetStockedFinishedParts_CheckManufacturingProcess(Common, oWindow, oPart, oResults)
                        End If
                    End If
                End If

                'Check to see if the results contain data
                If Not oResults Is Nothing Then
                    If oResults.Rows.Count > 0 Then

                        ' Only the first remaining row is used, so the row order left by the
                        ' lookup and filters decides which stock part is chosen.
                        Dim oDataRow As DataRow = oResults.Rows(0)
                        ' A stock code replaces the make-to-order default, so the cut-length
                        ' and "Make To Order" steps below are skipped for this part.
                        strReturnValue = oDataRow.Item("Code")
                        ' The stock part length is the divisor for the allocation ratio below.
                        fPartLength = oDataRow.Item("Part Length")
                        AddNewPartInstruction(oPart, "Part Length", CStr(fPartLength))
                        'ASSIGN DATA ROW VALUES
                        strAllocatePercentage = oDataRow.Item("Allocate Percentage")
                        'Retrieve the manufacturing process  from the sql table
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        Dim strMfgProcessLevel3 As String = oDataRow.Item("Manufacturing Process")
                        'Set Manufacturing Process instruction equal to level 3 mfg process value
                        '
                        AddNewPartInstruction(oPart, "BOM_Manufacturing Process (Trackpoint)", strMfgProcessLevel3)
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        'If the allocate part is active then update end quantity multiplier to the full cost
                        'the final quantity multiplier will be greater than 
                        'AllocateEndQuantityMultiplier/AllocateInfComponentDivisor
                        'for any finished part that is cut to length but like a component can be allocated
                        If strAllocatePercentage = "Yes" Then
                            ' The allocated value is the share of the stock length used, times
                            ' quantity. For example, a 36 cut length from a 96 stock part with
                            ' quantity 2 gives 36 / 96 * 2 = 0.75.
                            oPart.Value = dLengthMax / fPartLength * fQuantity

                            '1331 BLD Reverse 25% Forgent Trackpoint Cost for SOP & SDL
                            If oWindow.SeriesName = "Forgent Series" Then

                                If strPartClass = "Wood Part" Then
                                    ' Forgent Series wood parts scale the allocated value by
                                    ' 1.1. For example, 0.75 becomes 0.825.
                                    oPart.Value = CSng(oPart.Value * 1.1)
                                End If

                            End If
                        End If
                    Else
                        'Place the non-FSC, Preserve species into the alternate species for lookup instruction
                        'BOMS-5170 Created new instruction for this purpose, the Species instruction was not being passed in to the Trackpoint scorpt properly

                        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        'BOMS-5133 Adding a Mixed Grain Fir to Vertical Grain Fir lookup
                        'Mixed Grain Fir Lookup... primarily for BEV braces, looks for Mixed Grain Fir finished parts and then Virtical Grain Fir
                        'if the MGF finished part is not found
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                        If strFinishedPartSpecies = "Mixed Grain Fir" Then
                            ' These branches run only when the lookup returned a table with no
                            ' rows, and the first matching condition wins. Mixed Grain Fir and
                            ' Oak/Red Oak swap to each other's species. The other cases write
                            ' the current species as the alternate, so both child and parent
                            ' use it next time.
                            AddNewPartInstruction(oPart, "Alternate Species for Lookup", "Vertical Grain Fir")
                            'Else for Oak Lookup... or bast/jambs without a king part do this
                        ElseIf strFinishedPartSpecies = "Oak" Then
                            AddNewPartInstruction(oPart, "Alternate Species for Lookup", "Red Oak")

                            'Command - Add reverse species look up in case a species, like Red Oak, is lacking a cut part
                        ElseIf strFinishedPartSpecies = "Red Oak" Then
                            AddNewPartInstruction(oPart, "Alternate Species for Lookup", "Oak")

                            'SESV-2 Command - Add part property lookup for transoms with bases
                        ElseIf bBeadedPartFlag = True Then
                            AddNewPartInstruction(oPart, "Alternate Species for Lookup", strFinishedPartSpecies)
                        ElseIf bWideWoodJambFlag = True Then
                            AddNewPartInstruction(oPart, "Alternate Species for Lookup", strFinishedPartSpecies)

                            'Command - Add interior tranom species lookup in case the interior parent part is missing
                        ElseIf strFinishedPartParentSpecies = "Pine" And strFinishedPartSpecies = "Vertical Grain Fir" Then
                            AddNewPartInstruction(oPart, "Alternate Species for Lookup", strFinishedPartSpecies)

                            'BOMS-5121 
                            'Alternate Species Lookup... will try to find a replacement stile part ...
                            'if the white oak finished parts are missing in the alternate søecies finished part table
                        ElseIf strFinishedPartParentSpecies = "Pine" And Not strFinishedPartSpecies = "Pine" _
                               And (strInstructionValuePartType = "Stile" Or strInstructionValuePartType = "Head Block") Then
                            AddNewPartInstruction(oPart, "Alternate Species for Lookup", strFinishedPartSpecies)


                        End If

                    End If 'oResults FINISHED PART LOOKUP

                    ' The table is disposed only on this non-null path, after its first row
                    ' has been read.
                    oResults.Dispose()
                End If
            End If 'NOT A RADIUS PART
        End If 'CHECK TO SEE IF TO LOOK FOR A FINISHED PART
        'Calculated in the stock finished part lookup list and in the produce after part multipliers from the stock component
        If oPart.Instructions.Item("Allocate Percentage") Is Nothing Then AddNewPartInstruction(oPart, "Allocate Percentage", strAllocatePercentage)
        'Update the part length if needed for sql finished part lookup, set the cut length fractional inches
        'If its a componepnt instruction then update the value
        '
        'STEP 4 SET PART LENGTH TO CUT LENGTH IF MAKE TO ORDER WOOD PART IS RETURNED
        If strReturnValue = "MakeToOrderWoodPart" Or strReturnValue = "MakeToOrderRadiusWoodPart" Then
            'Set Part Length to value found for cut length
            If Not oPart.Instructions.Item("Part Length") Is Nothing Then
                ' Make-to-order parts take the cut length, including any impact PDL increase,
                ' as their part length.
                oPart.Instructions.Item("Part Length").Value = CStr(dLengthMax)
            ElseIf oPart.Instructions.Item("Part Length") Is Nothing Then
                AddNewPartInstruction(oPart, "Part Length", CStr(dLengthMax))
            End If

            'Set Part Length fractional inches from the cut length
            '
            If Not oPart.Instructions.Item("Part Length (Fractional Inches)") Is Nothing And Not oPart.Instructions.Item("Cut Length (Rounded)") Is Nothing AndAlso IsNumeric(oPart.Instructions.Item("Cut Length (Rounded)").Value) Then
                ' The rounded cut length is rounded up to the next 1/64 inch step before
                ' conversion, and an inch mark is appended. For example, 24.01 becomes 24 1/64
                ' inch. When it is missing or non-numeric, the fractional cut length
                ' instruction is copied instead.
                oPart.Instructions.Item("Part Length (Fractional Inches)").Value = CommonConstants.Num2Frac(GeneralMath.Round(CSng(oPart.Instructions.Item("Cut Length (Rounded)").Value), 0.015625F, GeneralMath.RoundDirection.Up)) & """"
            ElseIf oPart.Instructions.Item("Part Length (Fractional Inches)") Is Nothing And Not oPart.Instructions.Item("Cut Length (Rounded)") Is Nothing AndAlso IsNumeric(oPart.Instructions.Item("Cut Length (Rounded)").Value) Then
                AddNewPartInstruction(oPart, "Part Length (Fractional Inches)", CommonConstants.Num2Frac(GeneralMath.Round(CSng(oPart.Instructions.Item("Cut Length (Rounded)").Value), 0.015625F, GeneralMath.RoundDirection.Up)) & """")
                'If its a componepnt instruction then update the value
                '
            ElseIf Not oPart.Instructions.Item("Part Length (Fractional Inches)") Is Nothing And Not oPart.Instructions.Item("Cut Length (Fractional Inches)") Is Nothing Then
                oPart.Instructions.Item("Part Length (Fractional Inches)").Value = oPart.Instructions.Item("Cut Length (Fractional Inches)").Value
            ElseIf oPart.Instructions.Item("Part Length (Fractional Inches)") Is Nothing And Not oPart.Instructions.Item("Cut Length (Fractional Inches)") Is Nothing Then
                AddNewPartInstruction(oPart, "Part Length (Fractional Inches)", oPart.Instructions.Item("Cut Length (Fractional Inches)").Value)
            End If
        End If

        'STEP 5 UPDATE 1168W - PDL PART REPORT WITH LOOKUP SOURCE
        If (Not oPart.Instructions.Item("1168W - PDL Cut Parts List") Is Nothing) Then

            ' Exact equality means the suffix is appended only once. After the first run the
            ' value no longer equals either base text.
            If oPart.Instructions.Item("1168W - PDL Cut Parts List").Value = "Wood Interior" Or oPart.Instructions.Item("1168W - PDL Cut Parts List").Value = "Wood Exterior" Then
                If strReturnValue = "MakeToOrderWoodPart" Or strReturnValue = "MakeToOrderRadiusWoodPart" Then
                    oPart.Instructions.Item("1168W - PDL Cut Parts List").Value &= " - Make To Order"
                Else
                    oPart.Instructions.Item("1168W - PDL Cut Parts List").Value &= " - Kanban"
                End If
            End If

        End If

        Return strReturnValue
    End Function

End Class
