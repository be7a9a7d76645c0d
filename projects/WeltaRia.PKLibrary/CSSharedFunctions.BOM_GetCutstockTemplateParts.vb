' Builds bill-of-materials lookup tables for cutstock templates, template instructions, bundling
' machines, extrusion templates with mill part numbers, wood part profiles, warehouse picklist
' profiles and sliding door tenoning. Each method follows the same pipeline: build a SELECT with
' quotes doubled, let FillAttributeDataset fill a DataTable, work on a Copy, and run lookup or
' multi-choice columns through BOM_Convert_SharePointMultiChoiceAndLookup. It then renames columns
' to display names and returns a DataView.ToTable named "Results" that keeps only the listed
' columns, in list order. Every method wraps any exception with GenerateStandardPKError, so
' callers see one error shape.
Imports System.Runtime.Caching
Imports WeltaRia.VSALibrary
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.IO
Imports WeltaRia.DataLib
Imports System.Reflection

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Methods"

#Region "BOM"

    ''' <summary>
    ''' Returns the part rows of one cutstock template. The SQL LIKE '%x%' is only a broad
    ''' pre-filter on the raw stored value. The exact match happens after the lookup value is
    ''' converted. The CutstockTemplate column is used for that match and then left out of the
    ''' returned columns.
    ''' </summary>
    Public Shared Function BOM_GetCutstockTemplateParts(ByVal oLibrary As AVSALibrary, ByVal CutstockTemplate As String) As DataTable
        Try

            'Generate SQL statement
            Dim sbSQL As New StringBuilder
            sbSQL.Append(" SELECT CutstockType, SpeciesOrientation, CutstockThickness, CutstockWidth, CutstockGrade, Quantity, [Tongue&Groove], CutstockClass, ResawInCutting")
            sbSQL.Append(", CutstockTemplate")
            sbSQL.Append(" FROM Milenix_SP_WoodParts_CutstockTemplateParts WHERE")
            ' Doubling single quotes keeps a name such as O'Neil inside the literal. A Nothing
            ' argument becomes "", which gives '%%' and fetches every row with a template value
            ' before the exact filter runs.
            sbSQL.Append(String.Format(" CutstockTemplate LIKE '%{0}%'", If(CutstockTemplate, "").Replace("'", "''")))

            'Fill dataset
            Dim dt As DataTable = Nothing
            ' FillAttributeDataset must assign dt. If it leaves dt as Nothing, the Copy below
            ' throws, and the Catch wraps that error.
            FillAttributeDataset(sbSQL.ToString, dt, oLibrary)

            'Parse SharePoint MultiChoice and Lookup columns
            Dim dtResults As DataTable = dt.Copy
            ' The loop walks backwards so that RemoveAt(i) only shifts rows that have already been
            ' visited. A forward loop would skip the row after each removal. The conversion has to
            ' run before the comparison, because the comparison is against the converted text and
            ' not the raw stored value.
            For i As Integer = dtResults.Rows.Count - 1 To 0 Step -1
                'Convert SharePoint MultiChoice and Lookup columns
                dtResults.Rows(i)("CutstockTemplate") = BOM_Convert_SharePointMultiChoiceAndLookup(dtResults.Rows(i)("CutstockTemplate"), "Lookup")

                'Remove cutstock templates not requested
                If dtResults.Rows(i)("CutstockTemplate") <> CutstockTemplate Then dtResults.Rows.RemoveAt(i)
            Next

            ' Renaming must finish before sColumnOrder is used, because ToTable looks columns up
            ' by these display names and throws on any name it cannot find.
            With dtResults
                'Change field names
                .Columns("CutstockType").ColumnName = "Cutstock Type"
                .Columns("SpeciesOrientation").ColumnName = "Species Orientation"
                .Columns("CutstockThickness").ColumnName = "Cutstock Thickness"
                .Columns("CutstockWidth").ColumnName = "Cutstock Width"
                .Columns("CutstockGrade").ColumnName = "Cutstock Grade"
                .Columns("Quantity").ColumnName = "Quantity"
                .Columns("Tongue&Groove").ColumnName = "Tongue & Groove"
                .Columns("CutstockClass").ColumnName = "Cutstock Class"
                .Columns("ResawInCutting").ColumnName = "Resaw in Cutting"

                'Set column order
                Dim sColumnOrder(8) As String
                sColumnOrder(0) = "Cutstock Type"
                sColumnOrder(1) = "Species Orientation"
                sColumnOrder(2) = "Cutstock Thickness"
                sColumnOrder(3) = "Cutstock Width"
                sColumnOrder(4) = "Cutstock Grade"
                sColumnOrder(5) = "Quantity"
                sColumnOrder(6) = "Tongue & Groove"
                sColumnOrder(7) = "Cutstock Class"
                sColumnOrder(8) = "Resaw in Cutting"

                'Sort table
                Dim dvResults As New DataView(dtResults, "", "", DataViewRowState.CurrentRows)
                ' The empty filter and sort keep the rows in table order. ToTable with distinct
                ' False keeps duplicate rows and projects only the nine named columns.
                Return dvResults.ToTable("Results", False, sColumnOrder)
            End With

        Catch ex As Exception
            Throw GenerateStandardPKError(MethodBase.GetCurrentMethod, ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns the instruction lines of one cutstock template, ordered by sequence. No lookup
    ''' conversion is done here, so the template value is matched directly in SQL.
    ''' </summary>
    Public Shared Function BOM_GetCutstockTemplateInstructions(ByVal oLibrary As AVSALibrary, ByVal CustockTemplate As String) As DataTable
        Try

            'Generate SQL statement
            Dim sbSQL As New StringBuilder
            sbSQL.Append(" SELECT InstructionSequence, Instruction")
            sbSQL.Append(" FROM Milenix_SP_WoodParts_CutstockTemplateInstructions WHERE")
            ' There are no % wildcards here, so LIKE acts as an equality test, apart from any % or
            ' _ characters the caller passes, which still act as wildcards because only quotes are
            ' escaped.
            sbSQL.Append(String.Format(" CutstockTemplate LIKE '{0}'", If(CustockTemplate, "").Replace("'", "''")))

            'Fill dataset
            Dim dt As DataTable = Nothing
            FillAttributeDataset(sbSQL.ToString, dt, oLibrary)

            ' The copy is renamed and sorted so that the table FillAttributeDataset produced is
            ' left untouched.
            Dim dtResults As DataTable = dt.Copy

            With dtResults
                'Change field names
                .Columns("InstructionSequence").ColumnName = "Instruction Sequence"

                'Set column order
                Dim sColumnOrder(1) As String
                sColumnOrder(0) = "Instruction Sequence"
                sColumnOrder(1) = "Instruction"

                'Sort table
                Dim dvResults As New DataView(dtResults, "", "Instruction Sequence", DataViewRowState.CurrentRows)
                ' The view sorts on the renamed column, so the sort string must match the rename
                ' above. The order follows the column's data type as filled, so a text column
                ' would put "10" before "2".
                Return dvResults.ToTable("Results", False, sColumnOrder)
            End With

        Catch ex As Exception
            Throw GenerateStandardPKError(MethodBase.GetCurrentMethod, ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns the machine sequence for one profile. The query has no WHERE, so every row is
    ''' fetched and the profile filter is applied only after the Profile lookup is converted.
    ''' </summary>
    Public Shared Function BOM_GetBundlingWoodPartMachines(ByVal oLibrary As AVSALibrary, ByVal Profile As String) As DataTable
        Try

            'Generate SQL statement
            Dim sb As New StringBuilder
            sb.Append(" SELECT Profile, BundlingOrientation, Sequence, Machine, Instruction")
            sb.Append(" FROM Milenix_SP_WoodParts_BundlingWoodPartMachines")

            'Fill dataset
            Dim dt As DataTable = Nothing
            ' The whole bundling table is loaded on each call, so the cost grows with the list
            ' size and not with the number of matches.
            FillAttributeDataset(sb.ToString, dt, oLibrary)

            'Parse SharePoint MultiChoice and Lookup columns
            Dim dtResults As DataTable = dt.Copy
            ' Profile and Machine are both converted. Profile is needed for the filter below, and
            ' Machine is needed for readable output.
            For i As Integer = dtResults.Rows.Count - 1 To 0 Step -1
                'Convert SharePoint MultiChoice and Lookup columns
                dtResults.Rows(i)("Profile") = BOM_Convert_SharePointMultiChoiceAndLookup(dtResults.Rows(i)("Profile"), "Lookup")
                dtResults.Rows(i)("Machine") = BOM_Convert_SharePointMultiChoiceAndLookup(dtResults.Rows(i)("Machine"), "Lookup")
            Next

            'Rename fields
            dtResults.Columns("BundlingOrientation").ColumnName = "Bundling Orientation"

            'Deefine column order
            Dim sColumnOrder() As String = { _
                "Profile", _
                "Bundling Orientation", _
                "Sequence", _
                "Machine", _
                "Instruction"}

            'Sort table
            Dim dvResults As New DataView(dtResults, String.Format("Profile = '{0}'", If(Profile, "").Replace("'", "''")), "Sequence", DataViewRowState.CurrentRows)
            ' The filter is applied here, on converted Profile values, with quotes doubled as in
            ' the SQL. Rows come back in ascending Sequence order, and the result is empty when no
            ' profile matches.
            Return dvResults.ToTable("Results", False, sColumnOrder)

        Catch ex As Exception
            Throw GenerateStandardPKError(MethodBase.GetCurrentMethod, ex)
        End Try
    End Function

    ''' <summary>
    ''' Returns extrusion template rows for a profile, with one row per vendor available length, and
    ''' sets a part number where exactly one mill part matches. The flow is template query,
    ''' conversion, expansion of lengths, mill part query, then matching.
    ''' </summary>
    Public Shared Function BOM_GetExtrusionTemplateWithMillPartNumber(ByVal oLibrary As AVSALibrary, ByVal Profile As String) As DataTable
        Try

            'Generate SQL statement
            Dim sb As New StringBuilder
            sb.Append(" SELECT Profile, ProfileDescription, DieType, DieNumber, PoundsPerFoot, PreferredMillVendor, VendorAvailableLengths, CutToLengthVendor, CutToLengthIfAnodized, PickLocation")
            sb.Append(", PreferredPaintVendor, PaintExposure, MinimumPaintedRadius, PaintCostKynar, PaintCostEpoxyPrimer, PaintCostPowder, PaintCostCustom, PreferredAnodizeVendor, AnodizedExposure")
            sb.Append(", AnodizeCostClear, AnodizeCostChampagne, AnodizeCostLightBronze, AnodizeCostMediumBronze, AnodizeCostDarkBronze, AnodizeCostBlack, AnodizeCostAuburn, PreferredMicaVendor")
            sb.Append(", MicaCost, MicaCustomCost, MicaCustomWithTwoCoatsPrimerCost, Spread, FabricationCharge, FlatCharge, DepartmentContact, Destination, PartType, UseLinkedParts, UseTenonType, DefaultAllocationMethod, DefaultCuttingMachine, MaterialType, Fabricated, MilenixOwned")
            sb.Append(" FROM Milenix_SP_MilenixExtrusionTemplates")
            sb.Append(" WHERE")
            ' There is no wildcard, so this matches the profile text as given. The mill part query
            ' below uses the same pattern, which lets the later match compare only vendor and
            ' length.
            sb.Append(String.Format(" Profile LIKE '{0}'", If(Profile, "").Replace("'", "''")))

            'Fill extrusion template dataset
            Dim dtExtrusionTemplates As DataTable = Nothing
            FillAttributeDataset(sb.ToString, dtExtrusionTemplates, oLibrary)

            'Parse SharePoint MultiChoice and Lookup columns
            Dim dtExtrusionTemplatesClean As DataTable = dtExtrusionTemplates.Copy
            ' VendorAvailableLengths is converted as "MultiChoice" because it can hold several
            ' lengths, which are split below. Every other converted column here is converted as
            ' "Lookup".
            For i As Integer = dtExtrusionTemplatesClean.Rows.Count - 1 To 0 Step -1
                'Convert SharePoint MultiChoice and Lookup columns
                dtExtrusionTemplatesClean.Rows(i)("PreferredMillVendor") = BOM_Convert_SharePointMultiChoiceAndLookup(dtExtrusionTemplatesClean.Rows(i)("PreferredMillVendor"), "Lookup")
                dtExtrusionTemplatesClean.Rows(i)("VendorAvailableLengths") = BOM_Convert_SharePointMultiChoiceAndLookup(dtExtrusionTemplatesClean.Rows(i)("VendorAvailableLengths"), "MultiChoice")
                dtExtrusionTemplatesClean.Rows(i)("CutToLengthVendor") = BOM_Convert_SharePointMultiChoiceAndLookup(dtExtrusionTemplatesClean.Rows(i)("CutToLengthVendor"), "Lookup")
                dtExtrusionTemplatesClean.Rows(i)("PickLocation") = BOM_Convert_SharePointMultiChoiceAndLookup(dtExtrusionTemplatesClean.Rows(i)("PickLocation"), "Lookup")
                dtExtrusionTemplatesClean.Rows(i)("PreferredPaintVendor") = BOM_Convert_SharePointMultiChoiceAndLookup(dtExtrusionTemplatesClean.Rows(i)("PreferredPaintVendor"), "Lookup")
                dtExtrusionTemplatesClean.Rows(i)("PreferredAnodizeVendor") = BOM_Convert_SharePointMultiChoiceAndLookup(dtExtrusionTemplatesClean.Rows(i)("PreferredAnodizeVendor"), "Lookup")
                dtExtrusionTemplatesClean.Rows(i)("PreferredMicaVendor") = BOM_Convert_SharePointMultiChoiceAndLookup(dtExtrusionTemplatesClean.Rows(i)("PreferredMicaVendor"), "Lookup")
                dtExtrusionTemplatesClean.Rows(i)("DefaultCuttingMachine") = BOM_Convert_SharePointMultiChoiceAndLookup(dtExtrusionTemplatesClean.Rows(i)("DefaultCuttingMachine"), "Lookup")
            Next

            'Create table with VendorAvailbleLength as a field instead of being multi choice
            Dim dtExtrusionTemplatesWithoutMultiChoice As DataTable = dtExtrusionTemplatesClean.Clone
            ' The Clone copies only the schema, with no rows. The two added columns come after all
            ' cloned columns, so an ItemArray from the clean table is shorter and leaves them
            ' DBNull when the row is added.
            dtExtrusionTemplatesWithoutMultiChoice.Columns.Add("VendorAvailableLength", Type.GetType("System.String"))
            dtExtrusionTemplatesWithoutMultiChoice.Columns.Add("PartNumber", Type.GetType("System.String"))
            ' This loop runs backwards over the templates, so the expanded rows come out in
            ' reverse of the order the query returned them.
            For i As Integer = dtExtrusionTemplatesClean.Rows.Count - 1 To 0 Step -1
                ' A template with no lengths still yields one row, with VendorAvailableLength left
                ' DBNull, so it is not dropped.
                If dtExtrusionTemplatesClean.Rows(i)("VendorAvailableLengths").ToString <> "" Then
                    ' The split assumes the converted value separates choices with semicolons. For
                    ' example, "8; 10;;12" becomes "8", " 10" and "12", because RemoveEmptyEntries
                    ' discards the empty piece. A value made only of ";" passes the check above
                    ' but splits to nothing, so that template adds no row.
                    For Each sVendorAvailableLength As String In dtExtrusionTemplatesClean.Rows(i)("VendorAvailableLengths").ToString.Split(";".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                        dtExtrusionTemplatesWithoutMultiChoice.Rows.Add(dtExtrusionTemplatesClean.Rows(i).ItemArray)
                        ' The row just added is always the last one, so Count - 1 addresses it.
                        ' Trim turns " 10" into "10", so it can equal a mill part's
                        ' VendorAvailableLength.
                        dtExtrusionTemplatesWithoutMultiChoice.Rows(dtExtrusionTemplatesWithoutMultiChoice.Rows.Count - 1)("VendorAvailableLength") = sVendorAvailableLength.Trim
                    Next
                Else
                    ' This row keeps VendorAvailableLength and PartNumber as DBNull.
                    dtExtrusionTemplatesWithoutMultiChoice.Rows.Add(dtExtrusionTemplatesClean.Rows(i).ItemArray)
                End If
            Next

            'Generate SQL statement for extrusion mill parts
            sb = New StringBuilder
            ' The mill part rows supply PartNumber keyed by vendor and length. ProfileDescription
            ' and Profile are selected but are not used in the match.
            sb.Append(" SELECT Profile, ProfileDescription, VendorAvailableLength, PreferredMillVendor, PartNumber")
            sb.Append(" FROM Milenix_SP_MilenixExtrusionMillParts")
            sb.Append(" WHERE")
            sb.Append(String.Format(" Profile LIKE '{0}'", If(Profile, "").Replace("'", "''")))

            'Fill mill parts dataset
            Dim dt As DataTable = Nothing
            FillAttributeDataset(sb.ToString, dt, oLibrary)

            'Parse SharePoint MultiChoice and Lookup columns
            Dim dtExtrusionMillParts As DataTable = dt.Copy
            ' Only PreferredMillVendor is converted, so it compares as the same converted text as
            ' the template side.
            For i As Integer = dtExtrusionMillParts.Rows.Count - 1 To 0 Step -1
                'Convert SharePoint MultiChoice and Lookup columns
                dtExtrusionMillParts.Rows(i)("PreferredMillVendor") = BOM_Convert_SharePointMultiChoiceAndLookup(dtExtrusionMillParts.Rows(i)("PreferredMillVendor"), "Lookup")
            Next

            'Match mill parts with extrusion template parts
            If dtExtrusionMillParts.Rows.Count > 0 Then
                ' When the table has no mill parts, the Select calls are skipped and every
                ' PartNumber stays DBNull.
                For i As Integer = dtExtrusionTemplatesWithoutMultiChoice.Rows.Count - 1 To 0 Step -1
                    ' Vendor and length values are quote-escaped because they are spliced into a
                    ' DataTable filter expression. A DBNull length becomes "" through ToString.
                    Dim iMatches() As DataRow = dtExtrusionMillParts.Select(String.Format("PreferredMillVendor = '{0}' AND VendorAvailableLength = '{1}'", dtExtrusionTemplatesWithoutMultiChoice.Rows(i)("PreferredMillVendor").ToString.Replace("'", "''"), dtExtrusionTemplatesWithoutMultiChoice.Rows(i)("VendorAvailableLength").ToString.Replace("'", "''")))
                    ' A part number is assigned only on exactly one match. Zero matches or two or
                    ' more leave PartNumber DBNull rather than picking one of them.
                    If iMatches.Count = 1 Then dtExtrusionTemplatesWithoutMultiChoice.Rows(i)("PartNumber") = iMatches(0)("PartNumber")
                Next
            End If
            'Rename fields
            With dtExtrusionTemplatesWithoutMultiChoice
                ' These renames give the display names that sColumnOrder refers to. Profile,
                ' Spread, Destination and Fabricated keep their original names.
                .Columns("ProfileDescription").ColumnName = "Profile Description"
                .Columns("DieType").ColumnName = "Die Type"
                .Columns("DieNumber").ColumnName = "Die Number"
                .Columns("PoundsPerFoot").ColumnName = "Pounds Per Foot"
                .Columns("PreferredMillVendor").ColumnName = "Preferred Mill Vendor"
                .Columns("VendorAvailableLengths").ColumnName = "Vendor Available Length(s)"
                .Columns("VendorAvailableLength").ColumnName = "Vendor Available Length"
                .Columns("CutToLengthVendor").ColumnName = "Cut To Length Vendor"
                .Columns("CutToLengthIfAnodized").ColumnName = "Cut To Length If Anodized"
                .Columns("PickLocation").ColumnName = "Pick Location"
                .Columns("PreferredPaintVendor").ColumnName = "Preferred Paint Vendor"
                .Columns("PaintExposure").ColumnName = "Paint Exposure"
                .Columns("MinimumPaintedRadius").ColumnName = "Minimum Painted Radius"
                .Columns("PaintCostKynar").ColumnName = "Paint Cost-Kynar"
                .Columns("PaintCostEpoxyPrimer").ColumnName = "Paint Cost-Epoxy Primer"
                .Columns("PaintCostPowder").ColumnName = "Paint Cost-Powder"
                .Columns("PaintCostCustom").ColumnName = "Paint Cost-Custom Kynar"
                .Columns("PreferredAnodizeVendor").ColumnName = "Preferred Anodize Vendor"
                .Columns("AnodizedExposure").ColumnName = "Anodized Exposure"
                .Columns("AnodizeCostClear").ColumnName = "Anodize Cost-Clear"
                .Columns("AnodizeCostChampagne").ColumnName = "Anodize Cost-Champagne"
                .Columns("AnodizeCostLightBronze").ColumnName = "Anodize Cost-Light Bronze"
                .Columns("AnodizeCostMediumBronze").ColumnName = "Anodize Cost-Medium Bronze"
                .Columns("AnodizeCostDarkBronze").ColumnName = "Anodize Cost-Dark Bronze"
                .Columns("AnodizeCostBlack").ColumnName = "Anodize Cost-Black"
                .Columns("AnodizeCostAuburn").ColumnName = "Anodize Cost-Auburn"
                .Columns("PreferredMicaVendor").ColumnName = "Preferred Mica Vendor"
                .Columns("MicaCost").ColumnName = "Mica Cost"
                .Columns("MicaCustomCost").ColumnName = "Mica Custom Cost"
                .Columns("MicaCustomWithTwoCoatsPrimerCost").ColumnName = "Mica Custom With Two Coats Primer Cost"
                .Columns("FabricationCharge").ColumnName = "Fabrication Charge"
                .Columns("FlatCharge").ColumnName = "Flat Charge"
                .Columns("DepartmentContact").ColumnName = "Department Contact"
                .Columns("PartNumber").ColumnName = "Part Number"
                .Columns("UseLinkedParts").ColumnName = "Use Linked Parts"
                .Columns("UseTenonType").ColumnName = "Use Tenon Type"
                .Columns("DefaultAllocationMethod").ColumnName = "Default Allocation Method"
                .Columns("DefaultCuttingMachine").ColumnName = "Default Cutting Machine"
                .Columns("MaterialType").ColumnName = "Material Type"
                .Columns("MilenixOwned").ColumnName = "Milenix Owned"
            End With

            'Define column order    
            Dim sColumnOrder() As String = { _
                "Profile Description", _
                "Die Type", _
                "Die Number", _
                "Pounds Per Foot", _
                "Preferred Mill Vendor", _
                "Vendor Available Length(s)", _
                "Vendor Available Length", _
                "Cut To Length Vendor", _
                "Cut To Length If Anodized", _
                "Pick Location", _
                "Preferred Paint Vendor", _
                "Paint Exposure", _
                "Minimum Painted Radius", _
                "Paint Cost-Kynar", _
                "Paint Cost-Epoxy Primer", _
                "Paint Cost-Powder", _
                "Paint Cost-Custom Kynar", _
                "Preferred Anodize Vendor", _
                "Anodized Exposure", _
                "Anodize Cost-Clear", _
                "Anodize Cost-Champagne", _
                "Anodize Cost-Light Bronze", _
                "Anodize Cost-Medium Bronze", _
                "Anodize Cost-Dark Bronze", _
                "Anodize Cost-Black", _
                "Anodize Cost-Auburn", _
                "Preferred Mica Vendor", _
                "Mica Cost", _
                "Mica Custom Cost", _
                "Mica Custom With Two Coats Primer Cost", _
                "Spread", _
                "Fabrication Charge", _
                "Flat Charge", _
                "Department Contact", _
                "Part Number", _
            "Destination", _
            "Use Linked Parts", _
            "Use Tenon Type", _
            "Default Allocation Method", _
            "Default Cutting Machine", _
            "Material Type", _
            "Fabricated", _
            "Milenix Owned"}

            'Sort table
            Dim dvResults As New DataView(dtExtrusionTemplatesWithoutMultiChoice, "", "", DataViewRowState.CurrentRows)
            ' Profile and PartType are selected but are not in sColumnOrder, so ToTable drops them
            ' along with any other unlisted column. Row order stays as built by the expansion
            ' loop.
            Return dvResults.ToTable("Results", False, sColumnOrder)

        Catch ex As Exception
            Throw GenerateStandardPKError(MethodBase.GetCurrentMethod, ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns the dimensions and file reference for a wood part profile, and splits the stored
    ''' file reference into a file name and a full path.
    ''' </summary>
    Public Shared Function BOM_GetWoodPartsProfile(ByVal oLibrary As AVSALibrary, ByVal Profile As String) As DataTable
        Try

            'Generate SQL statement
            Dim sb As New StringBuilder
            sb.Append(" SELECT ProfileWidth, ProfileThickness, DefaultWidth, DefaultThickness, AbsoluteFileRef")
            sb.Append(" FROM Milenix_SP_WoodParts_Profiles")
            ' No wildcards are used, so this matches the profile number text as given, with quotes
            ' doubled.
            sb.Append(String.Format(" WHERE ProfileNumber LIKE '{0}'", If(Profile, "").Replace("'", "''")))

            'Fill dataset
            Dim dt As DataTable = Nothing
            FillAttributeDataset(sb.ToString, dt, oLibrary)

            'Generate secondary data table
            Dim dtResults As DataTable = dt.Copy
            ' The two columns are added to the copy after the fill, so they start as DBNull until
            ' the loop sets them.
            dtResults.Columns.Add("Item Name", GetType(String))
            dtResults.Columns.Add("Path", GetType(String))

            'Extract path and item name from full path
            For i As Integer = dtResults.Rows.Count - 1 To 0 Step -1
                ' Path.GetFileName takes the text after the last directory separator, so
                ' "/lists/Profiles/P100.dwg" gives "P100.dwg". The cell object is converted to
                ' String implicitly.
                dtResults.Rows(i)("Item Name") = Path.GetFileName(dtResults.Rows(i)("AbsoluteFileRef"))
                ' The full reference is copied into Path so that the output can drop
                ' AbsoluteFileRef itself, which is not in sColumnOrder.
                dtResults.Rows(i)("Path") = dtResults.Rows(i)("AbsoluteFileRef")
            Next

            'Rename fields
            dtResults.Columns("ProfileWidth").ColumnName = "Profile Width"
            dtResults.Columns("ProfileThickness").ColumnName = "Profile Thickness"
            dtResults.Columns("DefaultWidth").ColumnName = "Default Width"
            dtResults.Columns("DefaultThickness").ColumnName = "Default Thickness"

            'Deefine column order
            Dim sColumnOrder() As String = { _
                "Item Name", _
                "Profile Width", _
                "Profile Thickness", _
                "Default Width", _
                "Default Thickness", _
                "Path"}

            'Sort table
            Dim dvResults As New DataView(dtResults, "", "", DataViewRowState.CurrentRows)
            ' Item Name comes first in the output even though it was added last.
            Return dvResults.ToTable("Results", False, sColumnOrder)

        Catch ex As Exception
            Throw GenerateStandardPKError(MethodBase.GetCurrentMethod, ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns the whole warehouse picklist profile table, with no filter and no lookup conversion,
    ''' under display names.
    ''' </summary>
    Public Shared Function BOM_GetWarehousePicklistProfiles(ByVal oLibrary As AVSALibrary) As DataTable
        Try

            'Generate SQL statement
            Dim sb As New StringBuilder
            sb.Append(" SELECT Profile, PartNumber, Slot, VinylFab")
            sb.Append(" FROM Milenix_SP_Inventory_WarehousePicklistProfiles")

            'Fill dataset
            Dim dt As DataTable = Nothing
            FillAttributeDataset(sb.ToString, dt, oLibrary)

            'Generate secondary data table
            Dim dtResults As DataTable = dt.Copy
            ' Profile and Slot keep their names. Only these two columns are renamed to match
            ' sColumnOrder.
            dtResults.Columns("PartNumber").ColumnName = "Part Number"
            dtResults.Columns("VinylFab").ColumnName = "Vinyl Fab"

            'Deefine column order
            Dim sColumnOrder() As String = { _
                "Profile", _
                "Part Number", _
                "Slot", _
                "Vinyl Fab"}


            'Sort table
            Dim dvResults As New DataView(dtResults, "", "", DataViewRowState.CurrentRows)
            ' The empty filter and sort return all rows in query order with the four listed
            ' columns.
            Return dvResults.ToTable("Results", False, sColumnOrder)

        Catch ex As Exception
            Throw GenerateStandardPKError(MethodBase.GetCurrentMethod, ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns tenoning stations for a profile whose maximum part width is at least the given
    ''' width. Width is filtered in SQL, and profile is filtered after the lookup conversion.
    ''' </summary>
    Public Shared Function BOM_GetWoodPartsSlidingDoorTenoning(ByVal oLibrary As AVSALibrary, ByVal Profile As String, ByVal sMaxPartWidth As Single) As DataTable
        Try

            'Generate SQL statement
            Dim sb As New StringBuilder
            sb.Append(" SELECT ProfileNumber, PartType, Station, Head, TenonOrientation, StationColor, MaxPartWidth")
            sb.Append(" FROM Milenix_SP_WoodParts_SlidingDoorTenoning")
            ' InvariantCulture always writes a period as the decimal mark, so 12.5 becomes "12.5"
            ' rather than "12,5" under locales that use a comma, and the SQL stays valid.
            sb.Append(" WHERE MaxPartWidth >= " & sMaxPartWidth.ToString(System.Globalization.CultureInfo.InvariantCulture))

            'Fill dataset
            Dim dt As DataTable = Nothing
            ' Rows for every profile with a large enough MaxPartWidth come back here. The profile
            ' is narrowed later in the DataView.
            FillAttributeDataset(sb.ToString, dt, oLibrary)

            'Parse SharePoint MultiChoice and Lookup columns
            Dim dtResults As DataTable = dt.Copy
            ' ProfileNumber must be converted before the view filter, which compares converted
            ' text.
            For i As Integer = dtResults.Rows.Count - 1 To 0 Step -1
                'Convert SharePoint MultiChoice and Lookup columns
                dtResults.Rows(i)("ProfileNumber") = BOM_Convert_SharePointMultiChoiceAndLookup(dtResults.Rows(i)("ProfileNumber"), "Lookup")
            Next

            'Rename fields
            dtResults.Columns("ProfileNumber").ColumnName = "Profile Number"
            ' Station and Head keep their names. The renamed columns must match the filter, sort
            ' and sColumnOrder names used below.
            dtResults.Columns("PartType").ColumnName = "Part Type"
            dtResults.Columns("TenonOrientation").ColumnName = "Tenon Orientation"
            dtResults.Columns("StationColor").ColumnName = "Station Color"
            dtResults.Columns("MaxPartWidth").ColumnName = "Max Part Width"

            'Deefine column order
            Dim sColumnOrder() As String = { _
                "Part Type", _
                "Station", _
                "Head", _
                "Tenon Orientation", _
                "Station Color", _
                "Max Part Width"}


            'Sort table
            Dim dvResults As New DataView(dtResults, String.Format("[Profile Number] = '{0}'", If(Profile, "").Replace("'", "''")), "Max Part Width", DataViewRowState.CurrentRows)
            ' The column name is bracketed because it contains a space. The ascending sort on Max
            ' Part Width puts the smallest width that still qualifies first, and Profile Number
            ' itself is dropped from the output.
            Return dvResults.ToTable("Results", False, sColumnOrder)

        Catch ex As Exception
            Throw GenerateStandardPKError(MethodBase.GetCurrentMethod, ex)
        End Try
    End Function

#End Region

#End Region

End Class
