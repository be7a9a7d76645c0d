' Resolves each extrusion part in a bill-of-materials list to a stocked painted or mill part
' number. It reads color, finish, profile and length from the part's instructions, normalizes the
' color, adjusts the length, and queries the painted extrusion lookup, limited to plant branches
' when a kanban location applies. The result table passes through the orientation, tenon type,
' planner and mill length helpers, and its first row supplies Planner and allocation instructions.
' B0 polyester profiles and a few named profiles are retried by calling this method again on a
' one-part list, with marker instructions preventing a second retry. Parts whose ID still equals
' their profile, or that are cut to length, end up as generic special-order IDs.
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region " Private Subs/Functions "

    ''' <summary>
    ''' Common is handed to the filter helpers, but the recursive calls below pass
    ''' oWindow.ParentCommon instead. oAssembly is used only for the kanban location lookup and the
    ''' tenon type helper. Each part in the list is mutated in place through its ID, SpecialOrder
    ''' flag and added instructions.
    ''' </summary>
    Private Sub LookupTrackpointValue_PaintedExtrusionID(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oExtrusionPartList As MultilevelBomPartList, ByVal oAssembly As MultilevelBom)
        For Each oPart As MultilevelBomPart In oExtrusionPartList
            ' Starts False and is reset again before the radius step. It is true afterward only if
            ' the radius bending length call reports a mill aluminum part, and later it decides
            ' whether Tenon Type becomes "T1".
            Dim hasMillAluminumPart As Boolean
            Dim partNumber As String = oPart.ID
            Dim partColor As String = ""
            ' The "-" defaults for finish, profile and class keep a missing instruction from
            ' matching any of the literal values compared below. Color defaults to empty, so the
            ' weatherstrip fallback can detect that no color was given.
            Dim partFinish As String = "-"
            Dim partProfile As String = "-"
            Dim dPartLength As Single = 0
            Dim dCutLength As Single = 0
            Dim partClass As String = "-"
            Dim sTmpPlanner As String
            Dim dTmpPartLength As Single
            Dim dtResult As DataTable
            Dim dLength As String
            Dim strPart As String

            If Not oPart.Instructions("Color") Is Nothing Then
                partColor = oPart.Instructions.Item("Color").Value
            End If

            If Not oPart.Instructions("Finish Type") Is Nothing Then
                partFinish = oPart.Instructions.Item("Finish Type").Value
            End If

            If Not oPart.Instructions("Profile") Is Nothing Then
                partProfile = oPart.Instructions.Item("Profile").Value
            End If

            If Not oPart.Instructions("Cut Length (Rounded)") Is Nothing Then
                If IsNumeric(oPart.Instructions.Item("Cut Length (Rounded)").Value) Then
                    dPartLength = oPart.Instructions.Item("Cut Length (Rounded)").Value
                End If
            End If

            ' Length falls back from "Cut Length (Rounded)" to "Cut Length" to "Part Length", and
            ' a later source is read only while the length is still zero. A missing, non-numeric
            ' or zero value falls through. Example: Rounded = "abc" and Cut Length = "72.5" gives
            ' 72.5.
            If dPartLength = 0 And Not oPart.Instructions("Cut Length") Is Nothing Then
                If IsNumeric(oPart.Instructions.Item("Cut Length").Value) Then
                    dPartLength = oPart.Instructions.Item("Cut Length").Value
                End If
            End If

            If dPartLength = 0 And Not oPart.Instructions("Part Length") Is Nothing Then
                If IsNumeric(oPart.Instructions.Item("Part Length").Value) Then
                    dPartLength = oPart.Instructions.Item("Part Length").Value
                End If
            End If

            ' A part whose ID is set and differs from its profile is treated as already
            ' resolved, so only Planner and Length are copied from the item master. Continue
            ' For moves on to the next part in the list.
            If Not (partNumber = partProfile Or oPart.ID = "") Then
                ' Planner and Length are fetched with two separate item master queries. Only the
                ' Length value is checked for DBNull before being converted with CSng and stored
                ' as the "Part Length" instruction.
                dtResult = CSSharedFunctions.BOM_GetFieldsFromItemMasters(LibraryObject, oPart.ID, New String() {"Planner"})
                If Not dtResult Is Nothing Then
                    If dtResult.Rows.Count > 0 Then
                        If Not dtResult.Rows(0) Is Nothing Then
                            If Not dtResult.Rows(0)("Planner") Is Nothing Then
                                sTmpPlanner = dtResult.Rows(0)("Planner").ToString()
                                AddNewPartInstruction(oPart, "Planner", sTmpPlanner)
                            End If
                        End If
                    End If
                End If

                dtResult = CSSharedFunctions.BOM_GetFieldsFromItemMasters(LibraryObject, oPart.ID, New String() {"Length"})
                If Not dtResult Is Nothing Then
                    If dtResult.Rows.Count > 0 Then
                        If Not dtResult.Rows(0) Is Nothing Then
                            If Not dtResult.Rows(0)("Length") Is Nothing AndAlso Not IsDBNull(dtResult.Rows(0)("Length")) Then
                                dTmpPartLength = CSng(dtResult.Rows(0)("Length"))
                                AddNewPartInstruction(oPart, "Part Length", dTmpPartLength)
                            End If
                        End If
                    End If
                End If

                ' This skips all painted lookups and renaming below for an already resolved part.
                Continue For

            End If

            If Not oPart.Instructions("Part Class") Is Nothing Then
                partClass = oPart.Instructions.Item("Part Class").Value
            End If

            ' Example: finish "Anodized" with color "Clear" becomes "Anodized Clear". A "Mill"
            ' color, or one already containing "Anodized", is left unchanged.
            If partFinish = "Anodized" And partColor <> "Mill" And Not partColor.Contains("Anodized") Then
                partColor = partFinish & " " & partColor
            End If

            ' When present, this instruction overrides every color derived above, including the
            ' anodized prefix. The B5159/B5160/B5181 retry further down relies on this.
            If Not oPart.Instructions("Lookup_ItemMasters_Field2") Is Nothing Then
                partColor = oPart.Instructions.Item("Lookup_ItemMasters_Field2").Value
            End If

            ' Keeps the first non-empty piece around " - ". "Bronze - Dark" gives "Bronze", while
            ' " - Dark" splits into "" and "Dark" and gives "Dark".
            If partColor.Contains(" - ") Then
                Dim vTemp() As String
                Dim i As Integer
                Dim vItem As String
                vTemp = Split(partColor, " - ")
                For i = 0 To vTemp.Length - 1
                    vItem = vTemp(i)
                    If vItem.Length > 0 Then
                        partColor = vItem
                        Exit For
                    End If

                Next

            End If

            ' "White Polyester" becomes "White", and a bare "Polyester" becomes an empty color.
            ' Replace removes every occurrence, not only the trailing one.
            If partColor.EndsWith(" Polyester") Then
                partColor = partColor.Replace(" Polyester", "")
            ElseIf partColor.EndsWith("Polyester") Then
                partColor = partColor.Replace("Polyester", "")
            End If

            ' Length allowance: 7 when the door sash metal parts list instruction exists,
            ' otherwise 6 for an anodized BU130 profile. Both checks are written as literal
            ' values.
            Dim lenAdj As Single = 0.0F
            If Not oPart.Instructions("1144W - Door Sash Metal Parts List") Is Nothing Then
                lenAdj = 7.0F
            ElseIf partProfile = "BU130" And (GetInstructionValues(oPart.Instructions("Paint Finish Type")) = "Anodized" Or partFinish = "Anodized") Then
                lenAdj = 6.0F
            End If

            hasMillAluminumPart = False
            ' A radius part of class "Aluminum Extrusion" drops the allowance. If a mill part with
            ' a positive bending length is reported, that length replaces both the part length and
            ' the cut length. Otherwise the cut length stays zero.
            If Not oPart.Instructions("Radius") Is Nothing Then
                If Not oPart.Instructions("Part Class") Is Nothing Then
                    If oPart.Instructions("Part Class").Value = "Aluminum Extrusion" Then
                        lenAdj = 0

                        Dim dLenAdj As Single = SpliceRadiusAluminumExtrusions_GetRadiusBendingLength(partProfile, partColor, hasMillAluminumPart)

                        If hasMillAluminumPart AndAlso dLenAdj > 0 Then
                            dPartLength = dLenAdj
                            dCutLength = dLenAdj
                        End If

                    End If

                End If

            End If

            ' Example: a 96 part length with the door sash instruction is looked up as 103. In the
            ' radius mill case the allowance is 0, so the bending length is used as is.
            dPartLength = dPartLength + lenAdj

            Dim cuttingStockLength As Single = 1

            ' Weatherstrip takes its color from "Weatherstrip Color" only when no other color was
            ' found, and maps "Bronze" to "Rustic".
            If partClass = "Weatherstrip" Then
                If partColor = "" And Not oPart.Instructions("Weatherstrip Color") Is Nothing Then
                    If oPart.Instructions("Weatherstrip Color").Value = "Bronze" Then
                        partColor = "Rustic"
                    Else
                        partColor = oPart.Instructions("Weatherstrip Color").Value
                    End If
                End If
            End If

            Dim lstPlantBranches As New List(Of String)
            ' An empty return means no kanban location, so the branch list stays empty.
            Dim sKanbanPart As String = GetLocationIDForStockedKanbanParts(oWindow, oAssembly, oPart)
            If sKanbanPart <> "" Then
                lstPlantBranches.Add(sKanbanPart)
            End If

            Dim bShipLoose As Boolean = (GetInstructionValues(oPart.Instructions("Ship Loose")) = "Yes")

            ' For ship-loose parts, each branch whose info rows carry ParentBranchID 6 contributes
            ' every branch code returned for integration "BND" with option 2. Duplicate codes are
            ' skipped.
            If lstPlantBranches.Count > 0 Then
                If bShipLoose Then

                    Dim lstTmpBnd As New List(Of String)
                    For Each sItem As String In lstPlantBranches
                        Dim dtBnd As DataTable = CSSharedFunctions.BOM_GetBranchInfoByBranchCode(LibraryObject, sItem)
                        If Not dtBnd Is Nothing Then
                            For Each drItem As DataRow In dtBnd.Rows
                                If Not drItem Is Nothing Then
                                    If Not drItem("ParentBranchID") Is Nothing Then
                                        If Not IsDBNull(drItem("ParentBranchID")) Then
                                            If drItem("ParentBranchID") = 6 Then
                                                'BandHOption
                                                ' [0] Billing
                                                ' [1] Location
                                                ' [2] Both
                                                Dim bList2 As New List(Of Integer)
                                                bList2.Add(2)
                                                If bList2.Count > 0 Then
                                                    Dim dtPlant As DataTable = CSSharedFunctions.BOM_GetBranchesByIntegrationID(LibraryObject, "BND", bList2)
                                                    If Not dtPlant Is Nothing Then
                                                        For Each drItemPlant As DataRow In dtPlant.Rows
                                                            If Not drItemPlant Is Nothing Then
                                                                If Not drItemPlant("BranchCode") Is Nothing Then
                                                                    If Not IsDBNull(drItemPlant("BranchCode")) Then
                                                                        If Not lstTmpBnd.Contains(drItemPlant("BranchCode")) Then
                                                                            lstTmpBnd.Add(drItemPlant("BranchCode"))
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

                    ' The kanban branch is replaced only if at least one code was collected;
                    ' otherwise it is kept.
                    If lstTmpBnd.Count > 0 Then
                        lstPlantBranches.Clear()
                        lstPlantBranches.AddRange(lstTmpBnd)
                    End If
                End If
            End If

            ' After clearing, the lookup receives an empty branch list, the same as when no kanban
            ' location exists.
            If CheckIfVistaLuxeExtrusion(oWindow, oPart) Or CheckIfNonVistaLuxeExtrusionForDoorBuiltAtEast(oWindow, oPart) Then
                ' Can only be built in MO / EV Plants
                lstPlantBranches.Clear()
            End If

            ' The helpers that follow are passed Common.Windows.Item(0), not oWindow, together
            ' with the same result table.
            dtResult = CSSharedFunctions.BOM_GetPaintedExtrusionPartNumber(LibraryObject, partProfile, partColor, CDbl(dPartLength), CDbl(dCutLength), lstPlantBranches)
            GetPaintedAluminumParts_CheckPartOrientation(Common, Common.Windows.Item(0), oPart, dtResult)

            'if the part has a tenstype instructions then look for part where the tenon type matches with this otherwise prepare to splice this part
            If GetInstructionValues(oPart.Instructions("Use Tenon Type")) = "True" And oPart.Instructions("Radius") Is Nothing Then
                GetStockedFinishedParts_GetTenonTypes(Common, oWindow, oAssembly, oPart, dtResult)
            ElseIf Not oPart.Instructions("Radius") Is Nothing AndAlso hasMillAluminumPart <> False Then
                ' If it is an SZA part and if the tenon type exists or is not equal to T1 then do not assign the tenon type. This way it will splice from the standard size.
                AddNewPartInstruction(oPart, "Tenon Type", "T1")
            Else
                AddNewPartInstruction(oPart, "Tenon Type", "None")
            End If

            GetItemMasterLookUp_FilterByPlanner(Common, Common.Windows.Item(0), dtResult, oPart)
            GetPaintedAluminumParts_CheckMillPartLength(Common, Common.Windows.Item(0), oPart, dtResult)

            ' If the branch-restricted lookup returned nothing, the lookup is repeated without a
            ' branch list and the same helper chain runs again on the new table.
            If lstPlantBranches.Count > 0 Then
                If dtResult Is Nothing OrElse dtResult.Rows.Count = 0 Then
                    dtResult = CSSharedFunctions.BOM_GetPaintedExtrusionPartNumber(LibraryObject, partProfile, partColor, CDbl(dPartLength), CDbl(dCutLength))
                    GetPaintedAluminumParts_CheckPartOrientation(Common, Common.Windows.Item(0), oPart, dtResult)

                    If GetInstructionValues(oPart.Instructions("Use Tenon Type")) = "True" And oPart.Instructions("Radius") Is Nothing Then
                        GetStockedFinishedParts_GetTenonTypes(Common, oWindow, oAssembly, oPart, dtResult)
                    ElseIf Not oPart.Instructions("Radius") Is Nothing AndAlso hasMillAluminumPart <> False Then
                        ' If it is an SZA part and if the tenon type exists or is not equal to T1 then do not assign the tenon type. This way it will splice from the standard size.
                        AddNewPartInstruction(oPart, "Tenon Type", "T1")
                    Else
                        AddNewPartInstruction(oPart, "Tenon Type", "None")
                    End If

                    GetItemMasterLookUp_FilterByPlanner(Common, Common.Windows.Item(0), dtResult, oPart)
                    GetPaintedAluminumParts_CheckMillPartLength(Common, Common.Windows.Item(0), oPart, dtResult)
                End If
            End If

            ' The columns are renamed to "Part Number" and "Part Length" before the table is
            ' handed to GetNextLargestSizePartNumberFromDataTable with the adjusted length and
            ' finish.
            If dtResult Is Nothing = False Then
                If dtResult.Rows.Count > 0 Then
                    Dim iItemQuanity As Single = 0
                    If Not dtResult.Columns("Code") Is Nothing Then
                        dtResult.Columns("Code").ColumnName = "Part Number"
                    End If
                    If Not dtResult.Columns("Length") Is Nothing Then
                        dtResult.Columns("Length").ColumnName = "Part Length"
                    End If

                    GetNextLargestSizePartNumberFromDataTable(oPart, dPartLength, dtResult, partFinish)

                    Dim drResult As DataRow
                    ' Only the first row supplies Planner and allocation values. Each column is
                    ' skipped when it is DBNull.
                    drResult = dtResult.Rows(0)
                    If drResult IsNot Nothing Then
                        If drResult.Item("Planner") IsNot Nothing Then
                            If Not IsDBNull(drResult.Item("Planner")) Then
                                AddNewPartInstruction(oPart, "Planner", drResult.Item("Planner").ToString())
                                ' A Planner value starting with "PTO" marks the part as a special
                                ' order.
                                If drResult.Item("Planner").ToString().StartsWith("PTO") Then
                                    oPart.SpecialOrder = True
                                End If
                            End If

                        End If

                        If drResult.Item("Allocate Percentage") IsNot Nothing Then
                            If Not IsDBNull(drResult.Item("Allocate Percentage")) Then
                                AddNewPartInstruction(oPart, "Allocate Percentage", drResult.Item("Allocate Percentage").ToString())
                            End If

                        End If

                        If drResult.Item("Actual Allocation Method") IsNot Nothing Then
                            If Not IsDBNull(drResult.Item("Actual Allocation Method")) Then
                                AddNewPartInstruction(oPart, "Actual Allocation Method", drResult.Item("Actual Allocation Method").ToString())
                            End If

                        End If
                    End If

                    ' The table is disposed here, so nothing below reads dtResult again.
                    dtResult.Dispose()
                End If
            End If

            If CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(Common.Windows.Item(0)) = False Then

                ' Applies only when the part is still unresolved (ID equals profile), the finish
                ' is Polyester, the profile starts with "B0", and no BU retry has been made.
                ' Example: "B0412" is retried as "BU412".
                If partFinish = "Polyester" And oPart.ID = partProfile And partProfile.StartsWith("B0") And oPart.Instructions("Lookup BU Profile") Is Nothing Then
                    'if the values calculated so far do not match the criteria
                    'set the variables to check for higher profile
                    Dim strPartTemp As String = partProfile.Replace("B0", "BU")
                    Dim oExtrusionPartList2 As New MultilevelBomPartList()
                    oExtrusionPartList2.Add(oPart)
                    oPart.ID = strPartTemp
                    AddNewPartInstruction(oPart, "Profile", strPartTemp)
                    ' Setting this marker makes the recursive call skip this branch, so the retry
                    ' happens at most once per part.
                    AddNewPartInstruction(oPart, "Lookup BU Profile", "True")
                    LookupTrackpointValue_PaintedExtrusionID(oWindow.ParentCommon, oWindow, oExtrusionPartList2, oAssembly)

                    ' A seven-character ID after the retry is kept as found and tagged with the
                    ' fluoropolymer finish. Otherwise the ID and Profile go back to the B0
                    ' profile.
                    If oPart.ID.Length = 7 And oPart.ID <> "AluminumExtrusion" Then
                        AddNewPartInstruction(oPart, "Profile", strPartTemp)
                        AddNewPartInstruction(oPart, "Finish Type", "70% Fluoropolymer")
                    Else
                        oPart.ID = partProfile
                        AddNewPartInstruction(oPart, "Profile", partProfile)
                    End If

                End If

            End If

            ' Still-unresolved B5159, B5160 and B5181 parts are retried once with "Natural" forced
            ' through the Field2 override at the color step. Having the instruction set also stops
            ' this branch from running again.
            If oPart.ID = partProfile And oPart.Instructions("Lookup_ItemMasters_Field2") Is Nothing Then
                Select Case partProfile
                    Case "B5159", "B5160", "B5181"
                        Dim oExtrusionPartList2 As New MultilevelBomPartList()
                        oExtrusionPartList2.Add(oPart)
                        AddNewPartInstruction(oPart, "Lookup_ItemMasters_Field2", "Natural")
                        LookupTrackpointValue_PaintedExtrusionID(oWindow.ParentCommon, oWindow, oExtrusionPartList2, oAssembly)

                    Case "BUAPP"

                        ' A mill BUAPP part gets one of two fixed IDs, depending on whether its
                        ' Description contains "Raised".
                        If partColor = "Mill" Then
                            If oPart.Description.Contains("Raised") Then
                                oPart.ID = "5596780"
                            Else
                                oPart.ID = "5160690"
                            End If
                        End If

                End Select

            End If

            Dim bCutToLength As Boolean = (GetInstructionValues(oPart.Instructions("Cut To Length")) = "True")

            ' Still-unresolved or cut-to-length parts get a "Part Length" instruction only if none
            ' exists; it holds the adjusted length. Class "Aluminum Extrusion" or "Weatherstrip"
            ' then turns the part into a generic special-order ID.
            If oPart.ID = partProfile Or bCutToLength Then
                If oPart.Instructions("Part Length") Is Nothing Then
                    AddNewPartInstruction(oPart, "Part Length", dPartLength)
                End If

                If partClass = "Aluminum Extrusion" Then
                    oPart.ID = "AluminumExtrusion"
                    oPart.SpecialOrder = True
                    dLength = dPartLength
                    strPart = oPart.ID
                ElseIf partClass = "Weatherstrip" Then
                    oPart.ID = "CustomSpecialOrderPart"
                    oPart.SpecialOrder = True
                End If

            End If

        Next

    End Sub

#End Region

End Class
