' Works out which stocked finished part a bill-of-materials wood part maps to, and returns that
' part's code or a make-to-order placeholder. It first collects the lookup inputs from the part's
' instructions: profile ID, interior and exterior species, length, width and thickness. Two
' window-level answers about FSC and wood treatment can then override the species. Parts without a
' "Radius" instruction are looked up in finished-part tables over a widening set of branches: the
' part's stock location or its production-linked branches first, then warehouse branches under
' that location's parent branch. A matching row writes its length, allocation, trackpoint and
' manufacturing-process instructions back onto the part, and may change the part's quantity value.
' A make-to-order result instead has its length instructions reset from the cut length.
Imports TormeVex
Imports TormeVex.GeneralMath

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Finished Parts"
#Region "Lookup Functions"

    Private Function LookupTrackpointValue_StockFinishedPartID_2(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart) As String
        ' This default is the return value unless a finished-part row is found; radius parts keep
        ' the radius placeholder because they skip the lookup entirely.
        Dim PartID As String = "MakeToOrderWoodPart"

        'This is the more recent version
        If Not oPart.Instructions("Radius") Is Nothing Then PartID = "MakeToOrderRadiusWoodPart"

        Dim FinishedPartID As String
        Dim Location As String
        Dim TemplateName As String = ""
        Dim InteriorSpecies As String = "-"
        Dim ExteriorSpecies As String = "-"
        ' A length or width of 0 means "not found"; Length is tested against 0 to fall back to the
        ' unrounded cut length.
        Dim Length As Single = 0.0!
        Dim Width As Single = 0.0!
        ' This thickness is only kept for the non-radius lookup when the drawing thickness is
        ' "VARIES"; otherwise it is zeroed before the table query.
        Dim Thickness As Single = GetInstructionValues_Numeric(oPart.Instructions("Part Thickness"))
        Dim Quantity As Single = 1.0!

        'Allocate Percent
        Dim PercentValue As String = "No"

        'check for template name
        If Not oPart.Instructions("Template Name") Is Nothing Then
            TemplateName = oPart.Instructions("Template Name").Value
        End If

        'checking if species instruction is populated
        If Not oPart.Instructions("Interior Species") Is Nothing Then
            ' "-" marks a species side as unset, so the generic Species instruction and the side
            ' mirroring below can fill it.
            InteriorSpecies = oPart.Instructions("Interior Species").Value
        End If

        If Not oPart.Instructions("Exterior Species") Is Nothing Then
            ExteriorSpecies = oPart.Instructions("Exterior Species").Value
        End If

        'looking for cut length
        If Not oPart.Instructions("Cut Length (Rounded)") Is Nothing Then
            If IsNumeric(oPart.Instructions("Cut Length (Rounded)").Value) Then
                ' The instruction value is converted implicitly to Single, and only after
                ' IsNumeric has accepted it, so text values leave Length at 0.
                Length = oPart.Instructions("Cut Length (Rounded)").Value
            End If
        End If

        ' The unrounded cut length is used when the rounded one is missing, non-numeric or zero; a
        ' missing or non-numeric "Cut Length" comes from the helper.
        If Length = 0.0! Then Length = GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))

        'get quantity
        If Not oPart.Instructions("Quantity") Is Nothing Then
            If IsNumeric(oPart.Instructions("Quantity").Value) Then
                ' Quantity defaults to 1 and is only used to scale the part value when percent
                ' allocation applies.
                Quantity = oPart.Instructions("Quantity").Value
            End If
        End If

        ' The profile value is the finished part ID passed to every table lookup.
        FinishedPartID = GetInstructionValues(oPart.Instructions("Profile"))
        Dim SubAssemblyType As String = ""

        If Not oPart.Instructions("Part Class") Is Nothing Then
            ' The part class is only checked later, where Pridatec "Wood Part" values are raised
            ' by 10 percent.
            SubAssemblyType = oPart.Instructions("Part Class").Value
        End If

        'get width for lookup
        If Not oPart.Instructions("Overall Rail Width") Is Nothing Then
            If IsNumeric(oPart.Instructions("Overall Rail Width").Value) Then
                Width = oPart.Instructions("Overall Rail Width").Value
            End If
        End If

        ' Each width that exists and is numeric overwrites the one before it, so Part Width beats
        ' Overall Stile Width, which beats Overall Rail Width.
        If Not oPart.Instructions("Overall Stile Width") Is Nothing Then
            If IsNumeric(oPart.Instructions("Overall Stile Width").Value) Then
                Width = oPart.Instructions("Overall Stile Width").Value
            End If
        End If

        If Not oPart.Instructions("Part Width") Is Nothing Then
            If IsNumeric(oPart.Instructions("Part Width").Value) Then
                Width = oPart.Instructions("Part Width").Value
            End If
        End If

        ' The generic Species instruction fills only the interior side, and only when neither side
        ' was given.
        If InteriorSpecies = "-" And ExteriorSpecies = "-" Then
            If Not oPart.Instructions("Species") Is Nothing Then
                InteriorSpecies = oPart.Instructions("Species").Value
            End If
        End If


        ' Each unset side copies the other. Interior "-" with exterior "Oak" gives Oak on both
        ' sides; if both are still "-", both stay "-".
        If InteriorSpecies = "-" Or InteriorSpecies = "" Then InteriorSpecies = ExteriorSpecies
        If ExteriorSpecies = "-" Or ExteriorSpecies = "" Then ExteriorSpecies = InteriorSpecies

        'lookup added for alternate species
        If Not oPart.Instructions("Alternate Species for Lookup") Is Nothing Then
            ' An alternate species, which this function itself writes after a failed lookup,
            ' replaces both sides on the next call.
            InteriorSpecies = oPart.Instructions("Alternate Species for Lookup").Value
            ExteriorSpecies = oPart.Instructions("Alternate Species for Lookup").Value
        End If

        'check FSC flag
        Dim questionValue As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "FSC Unit", True)
        ' Any non-empty FSC answer other than "No" forces both sides to "FSC" for the lookup.
        If questionValue.Length > 0 Then
            If questionValue <> "No" Then
                InteriorSpecies = "FSC"
                ExteriorSpecies = "FSC"
            End If
        End If

        ' This runs after the FSC check, so an untreated unit looks up "NoPreserve" even when FSC
        ' was set.
        Dim NotTreated As Boolean = (GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Wood Treatment", True) = "No")
        If NotTreated = True Then
            InteriorSpecies = "NoPreserve"
            ExteriorSpecies = "NoPreserve"
        End If

        If TemplateName.Contains("2802") Then
            Dim test As Boolean = True
        End If

        ' Only non-radius parts are matched against stocked finished parts; radius parts go
        ' straight to the make-to-order handling below.
        If oPart.Instructions("Radius") Is Nothing Then 'makeshift if not making radius part
            'now when we lookup we lookup sticks on manufacturing then sell (or buy) them.
            Dim MaxStockLength As Single = 999.0
            ' StockLength is the stock length of the matched row and is the divisor for percent
            ' allocation.
            Dim StockLength As Single = 0.0!
            Dim Percent As String = ""
            Dim LegacyJambSpecial As Boolean
            Dim FinishedPart As DataTable

            'special case for going to buying from Pridatec for Pridatec and not manufacturing
            If FinishedPartID = "2300" Then
                LegacyJambSpecial = True
            End If

            'reset profile thickness to 0 and it won't reject it
            If GetInstructionValues(oPart.Instructions("Profile Thickness from Drawing")) <> "VARIES" Then
                ' With the thickness at 0, the query does not filter on thickness unless the
                ' drawing marks it as "VARIES".
                Thickness = 0.0!
            End If

            'assume staff department
            Dim LocationList As New List(Of String)

            'finding location ID
            Location = GetLocationIDForStockedKanbanParts(oWindow, oAssembly, oPart)
            ' An empty location leaves the list empty, which skips both the branch substitution
            ' and the fallback tiers, so only the first query runs.
            If Location <> "" Then
                LocationList.Add(Location)
            End If

            'do we ship loose?
            Dim ShipLoose As Boolean = GetInstructionValues(oPart.Instructions("Ship Loose")) = "Yes"

            'Don't go to other locations if not allowed to ship loose or no staff
            If LocationList.Count > 0 AndAlso ShipLoose Then
                ' Only for loose-shipped parts, each listed location whose branch has
                ' ParentBranchID 6 contributes the BND branches for integration ID 2. A location
                ' with no production parent adds nothing.
                Dim AllowedTargets As New List(Of String)
                For Each sLoc As String In LocationList
                    'check to see if this is staff or production (BND/BOF)
                    Dim LocInfo As DataTable = BOM_GetBranchInfoByBranchCode(Me.LibraryObject, sLoc)
                    If LocInfo IsNot Nothing Then
                        For Each locRow As DataRow In LocInfo.Rows
                            If locRow IsNot Nothing AndAlso locRow("ParentBranchID") IsNot Nothing AndAlso Not IsDBNull(locRow("ParentBranchID")) Then
                                If locRow("ParentBranchID") = 6 Then 'Production
                                    'only if production does we want to put off to other branches
                                    Dim IntegrationIDs As New List(Of Integer)
                                    IntegrationIDs.Add(2)
                                    If IntegrationIDs.Count > 0 Then
                                        Dim BND_BOF_Branches As DataTable = BOM_GetBranchesByIntegrationID(Me.LibraryObject, "BND", IntegrationIDs)

                                        If BND_BOF_Branches IsNot Nothing Then
                                            For Each BOF_BND As DataRow In BND_BOF_Branches.Rows
                                                If BOF_BND IsNot Nothing AndAlso BOF_BND("BranchCode") IsNot Nothing AndAlso Not IsDBNull(BOF_BND("BranchCode")) Then
                                                    ' Branch codes are de-duplicated, because several
                                                    ' production locations could return the same BND
                                                    ' branches.
                                                    If Not AllowedTargets.Contains(BOF_BND("BranchCode")) Then
                                                        AllowedTargets.Add(BOF_BND("BranchCode"))
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If 'ParentBranchID = Production
                            End If
                        Next
                    End If
                Next
                ' The original stock location is kept when no BND branches were found.
                If AllowedTargets.Count > 0 Then
                    LocationList.Clear()
                    LocationList.AddRange(AllowedTargets)
                End If
            End If

            ' sort from smallest to largest, check each table for a part, if none found add other locations till get part.
            'just top one will be used
            'Notes: should just be one supplier and all should have good table set, but some branches might not...


            FinishedPart = BOM_GetFinishedPartByWidth(Me.LibraryObject, FinishedPartID, InteriorSpecies, ExteriorSpecies, Length, Width, Thickness, LocationList)

            'get tenon type instruction
            GetStockedFinishedParts_GetTenonTypes(Common, oWindow, oAssembly, oPart, FinishedPart)
            ' The three helpers run after every query, and are given the table even when it is
            ' Nothing or has no rows.
            GetStockedFinishedParts_CheckDescriptions(Common, oWindow, oAssembly, oPart, FinishedPart)
            GetStockedFinishedParts_CheckManufacturingProcess(Common, oWindow, oPart, FinishedPart)


            ' The fallback tiers run only when the first query had locations and returned no rows.
            ' Every branch already tried is archived in FirstLocations so it is not queried again.
            If LocationList.Count > 0 Then
                If FinishedPart Is Nothing OrElse FinishedPart.Rows.Count = 0 Then
                    'archive first locations
                    Dim FirstLocations As New List(Of String)
                    FirstLocations.AddRange(LocationList)
                    LocationList.Clear()
                    'get next locations in table
                    Dim ParentBranchIDs As New List(Of Integer)
                    ' The parent branch IDs come from the original stock location, not from the
                    ' substituted BND list.
                    Dim FirstLocationTable As DataTable = BOM_GetBranchInfoByBranchCode(Me.LibraryObject, Location)
                    If FirstLocationTable IsNot Nothing Then
                        For Each FLRow As DataRow In FirstLocationTable.Rows
                            If FLRow IsNot Nothing AndAlso FLRow("ParentBranchID") IsNot Nothing AndAlso Not IsDBNull(FLRow("ParentBranchID")) Then
                                ParentBranchIDs.Add(FLRow("ParentBranchID"))
                            End If
                        Next
                    End If
                    If ParentBranchIDs.Count > 0 Then
                        ' Warehouse branches under those parents become the next search set, minus
                        ' any branch already tried.
                        Dim whse_branches As DataTable = BOM_GetBranchesByIntegrationID(Me.LibraryObject, "WHS", ParentBranchIDs)
                        If whse_branches IsNot Nothing Then
                            For Each whse_loc As DataRow In whse_branches.Rows
                                If whse_loc IsNot Nothing AndAlso whse_loc("BranchCode") IsNot Nothing AndAlso Not IsDBNull(whse_loc("BranchCode")) Then
                                    If Not FirstLocations.Contains(whse_loc("BranchCode")) Then
                                        LocationList.Add(whse_loc("BranchCode"))
                                    End If
                                End If
                            Next
                        End If
                    End If

                    If LocationList.Count > 0 Then
                        FinishedPart = BOM_GetFinishedPartByWidth(Me.LibraryObject, FinishedPartID, InteriorSpecies, ExteriorSpecies, Length, Width, Thickness, LocationList)

                        'get tenon type instruction
                        GetStockedFinishedParts_GetTenonTypes(Common, oWindow, oAssembly, oPart, FinishedPart)
                        GetStockedFinishedParts_CheckDescriptions(Common, oWindow, oAssembly, oPart, FinishedPart)
                        GetStockedFinishedParts_CheckManufacturingProcess(Common, oWindow, oPart, FinishedPart)
                    End If

                    ' The third tier repeats the same warehouse query. Because it excludes every
                    ' branch archived so far, it only searches warehouse branches that the
                    ' previous query did not return.
                    If LocationList.Count > 0 Then
                        If FinishedPart Is Nothing OrElse FinishedPart.Rows.Count = 0 Then
                            'archive previous
                            FirstLocations.AddRange(LocationList)
                            LocationList.Clear()
                            'do warehouses from parents, so only those
                            Dim notproductionTable As DataTable = BOM_GetBranchesByIntegrationID(Me.LibraryObject, "WHS", ParentBranchIDs)
                            If notproductionTable IsNot Nothing Then
                                For Each nonprod_Loc As DataRow In notproductionTable.Rows
                                    If nonprod_Loc IsNot Nothing AndAlso nonprod_Loc("BranchCode") IsNot Nothing AndAlso Not IsDBNull(nonprod_Loc("BranchCode")) Then
                                        If Not FirstLocations.Contains(nonprod_Loc("BranchCode")) Then
                                            LocationList.Add(nonprod_Loc("BranchCode"))
                                        End If
                                    End If
                                Next
                            End If
                            If LocationList.Count > 0 Then
                                FinishedPart = BOM_GetFinishedPartByWidth(Me.LibraryObject, FinishedPartID, InteriorSpecies, ExteriorSpecies, Length, Width, Thickness, LocationList)

                                'get tenon type instruction
                                GetStockedFinishedParts_GetTenonTypes(Common, oWindow, oAssembly, oPart, FinishedPart)
                                GetStockedFinishedParts_CheckDescriptions(Common, oWindow, oAssembly, oPart, FinishedPart)
                                GetStockedFinishedParts_CheckManufacturingProcess(Common, oWindow, oPart, FinishedPart)
                            End If
                        End If
                    End If
                End If
            End If

            ' If every tier fails, a species-specific alternate may be written instead: Mixed
            ' Grain Fir becomes Vertical Grain Fir, and Pine exteriors retry with the interior
            ' species, for stiles only unless the interior is Vertical Grain Fir. The returned
            ' PartID stays make-to-order.
            If Not FinishedPart Is Nothing Then
                If FinishedPart.Rows.Count > 0 Then
                    'should only be one row, just the best fit if had any options
                    Dim PartRow As DataRow = FinishedPart.Rows(0)
                    ' Only the first row is used. Code, length and allocation are converted
                    ' implicitly from the row's column values.
                    PartID = PartRow.Item("Code")
                    StockLength = PartRow.Item("Part Length")
                    AddNewPartInstruction(oPart, "Part Length", CStr(StockLength))
                    PercentValue = PartRow.Item("Allocate Percentage")

                    'For framing Jambs of Pridatec production the jamb if considered a wood part needs to
                    'be divided by the part length because we only buy the raw material in 196" lengths
                    If oWindow.SeriesName = "Pridatec Series" And oPart.Description.Contains("Extension Jambs") Then
                        PercentValue = "Yes"
                        oPart.Value = (Length / StockLength) * Quantity
                    End If

                    AddNewPartInstruction(oPart, "Allocate Percentage", PercentValue)

                    ' The width and thickness from the row are only recorded as trackpoints when
                    ' the drawing says the dimension varies, which is the same case in which the
                    ' thickness was passed to the query.
                    If GetInstructionValues(oPart.Instructions("Profile Width from Drawing")).ToUpper = "VARIES" Then
                        Dim WidthTrackpoint As Object = PartRow.Item("Part Width")
                        AddNewPartInstruction(oPart, "Part Width (Trackpoint)", CStr(WidthTrackpoint))
                    End If

                    If GetInstructionValues(oPart.Instructions("Profile Thickness from Drawing")).ToUpper = "VARIES" Then
                        Dim ThicknessTrackpoint As Object = PartRow.Item("Part Thickness")
                        AddNewPartInstruction(oPart, "Part Thickness (Trackpoint)", CStr(ThicknessTrackpoint))
                    End If

                    Dim ManuProcess As String = PartRow.Item("Manufacturing Process")
                    AddNewPartInstruction(oPart, "BOM_Manufacturing Process (Trackpoint)", ManuProcess)

                    ' The part value becomes the fraction of a stock stick that is used. Length
                    ' 49, StockLength 196 and Quantity 2 give 0.5, and a Pridatec "Wood Part"
                    ' raises that to 0.55.
                    If PercentValue = "Yes" Then
                        'For framing Jambs of Pridatec production the jamb if considered a wood part needs to
                        'be divided by the part length because we only buy the raw material in 196" lengths
                        oPart.Value = (Length / StockLength) * Quantity
                        If oWindow.SeriesName = "Pridatec Series" AndAlso SubAssemblyType = "Wood Part" Then
                            oPart.Value = oPart.Value * 1.1
                        End If
                    End If
                    ' The table is only disposed on the match path; the no-row path does not call
                    ' Dispose.
                    FinishedPart.Dispose()
                Else
                    'no part found
                    If InteriorSpecies = "Mixed Grain Fir" Then
                        'try again for vertical grain, even if already checked vertical grain, it doesn't hurt to check more than once.
                        AddNewPartInstruction(oPart, "Alternate Species for Lookup", "Vertical Grain Fir")
                    ElseIf ExteriorSpecies = "Pine" And InteriorSpecies = "Vertical Grain Fir" Then
                        'had vertical on both sides so try again for exterior
                        AddNewPartInstruction(oPart, "Alternate Species for Lookup", InteriorSpecies)
                    ElseIf ExteriorSpecies = "Pine" And Not InteriorSpecies = "Pine" And GetInstructionValues(oPart.Instructions("Part Type")) = "Stile" Then
                        '43562 When a stile door part has only pine and mixed grain for species & no stile exists, then run a lookup for MGF
                        AddNewPartInstruction(oPart, "Alternate Species for Lookup", InteriorSpecies)
                    End If
                End If
            End If
        End If

        ' This runs on every path. It writes "No" for radius and unmatched parts, and rewrites the
        ' matched value already added above.
        AddNewPartInstruction(oPart, "Allocate Percentage", PercentValue)

        ' This covers radius parts and non-radius parts whose lookups all failed, so their length
        ' reflects the cut length rather than a stock length.
        If PartID = "MakeToOrderWoodPart" Or PartID = "MakeToOrderRadiusWoodPart" Then
            'reset part length trackpoint since it will be going to 'make to order'
            If Not oPart.Instructions("Part Length") Is Nothing Then
                ' The part length is overwritten with the cut length used for the lookup,
                ' replacing any earlier stock length.
                oPart.Instructions("Part Length").Value = Length
            ElseIf oPart.Instructions("Part Length") Is Nothing Then
                AddNewPartInstruction(oPart, "Part Length", Length)
            End If

            ' A numeric rounded cut length takes precedence. It is rounded to the nearest 1/64
            ' inch, converted by Num2Frac and given an inch mark; for example, 35.51 rounds to
            ' 35.515625. Only when that is not available is the cut length's own fractional text
            ' copied.
            If Not oPart.Instructions("Part Length (Fractional Inches)") Is Nothing And Not oPart.Instructions("Cut Length (Rounded)") Is Nothing AndAlso IsNumeric(oPart.Instructions("Cut Length (Rounded)").Value) Then
                oPart.Instructions("Part Length (Fractional Inches)").Value = CommonConstants.Num2Frac(TormeVex.GeneralMath.Round(CType(oPart.Instructions("Cut Length (Rounded)").Value, Single), 0.015625!, RoundDirection.Nearest)) & """"
            ElseIf oPart.Instructions("Part Length (Fractional Inches)") Is Nothing And Not oPart.Instructions("Cut Length (Rounded)") Is Nothing AndAlso IsNumeric(oPart.Instructions("Cut Length (Rounded)").Value) Then
                AddNewPartInstruction(oPart, "Part Length (Fractional Inches)", CommonConstants.Num2Frac(TormeVex.GeneralMath.Round(CType(oPart.Instructions("Cut Length (Rounded)").Value, Single), 0.015625!, RoundDirection.Nearest)) & """")
            ElseIf Not oPart.Instructions("Part Length (Fractional Inches)") Is Nothing And Not oPart.Instructions("Cut Length (Fractional Inches)") Is Nothing Then
                oPart.Instructions("Part Length (Fractional Inches)").Value = oPart.Instructions("Cut Length (Fractional Inches)").Value
            ElseIf oPart.Instructions("Part Length (Fractional Inches)") Is Nothing And Not oPart.Instructions("Cut Length (Fractional Inches)") Is Nothing Then
                AddNewPartInstruction(oPart, "Part Length (Fractional Inches)", oPart.Instructions("Cut Length (Fractional Inches)").Value)
            End If
        End If

        ' The caller receives either the matched stock code or one of the two make-to-order
        ' placeholders.
        Return PartID
    End Function

#End Region
#End Region

End Class
