Imports System.Text
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "User Functions - Bill Of Materials"

    Public Shared Function BOM_GetAllVendorPartLocationFromItemMasters(ByVal oLibrary As AVSALibrary, ByVal code As String) As DataTable
        Try
            Dim sbSQL As New System.Text.StringBuilder

            sbSQL.Append(" SELECT")
            sbSQL.Append(" VPL.ItemMasterID, VPL.BranchID, VPL.VendorID, VPL.BaseCost, VPL.WarehouseID, VPL.VendorPartNumber, VPL.LeadTime, VN.Name, IL.DefaultVendorID")
            sbSQL.Append(" FROM Milenix_ItemMasters IM")
            ' ItemLocations and VendorPartLocations are both joined on the item alone. An item
            ' with two locations and three vendor part locations therefore returns six rows.
            sbSQL.Append(" JOIN Milenix_ItemLocations IL")
            sbSQL.Append(" ON IM.ID = IL.ItemMasterID")
            sbSQL.Append(" JOIN Milenix_VendorPartLocations VPL")
            sbSQL.Append(" ON VPL.ItemMasterID = IM.ID")
            sbSQL.Append(" JOIN Milenix_Vendors VN")
            sbSQL.Append(" On VPL.VendorID = VN.VendorID")
            ' A null code is treated as empty, and single quotes are doubled so the code stays
            ' inside the SQL literal.
            sbSQL.Append(String.Format(" WHERE IM.Code = '{0}'", If(code, "").Replace("'", "''")))
            ' Default-vendor rows sort as 0 and the others as 1, so DESC puts the default
            ' vendor's rows after all the others.
            sbSQL.Append(" ORDER BY CASE WHEN IL.DefaultVendorID = VPL.VendorID THEN 0 ELSE 1 END DESC")
            Dim dtAll As DataTable = Nothing
            FillAttributeDataset(sbSQL.ToString, dtAll, oLibrary)
            Dim arColumns() As String = New String() {"ItemMasterID", "BranchID", "VendorID", "BaseCost", "WarehouseID", "VendorPartNumber", "LeadTime", "Name", _
                                                      "DefaultVendorID"}
            Dim myDataView As DataView = New DataView(dtAll, "", "", DataViewRowState.CurrentRows)
            ' Projects to a fixed column list; rows are not made distinct.
            Dim Results As DataTable = myDataView.ToTable("Results", False, arColumns)
            Return Results

        Catch ex As Exception

            Throw GenerateStandardPKError(System.Reflection.MethodInfo.GetCurrentMethod(), ex)
        End Try

    End Function

    Public Shared Function BOM_GetPartByInstructions(ByVal oLibrary As AVSALibrary, _
                                                            ByVal iGroupID As Integer, _
                                                            ByVal oLookupInstructions As CommonLibrary.MultilevelBomInstructionList) As Object
        ' Zero tolerance and an empty tolerance list mean every instruction is compared as
        ' exact text, and no cost column is returned.
        Return BOM_GetPartByInstructions(oLibrary, iGroupID, oLookupInstructions, 0.0F, New List(Of String), False)
    End Function

    Public Shared Function BOM_GetPartByInstructions(ByVal oLibrary As AVSALibrary, _
                                                            ByVal iGroupID As Integer, _
                                                            ByVal oLookupInstructions As CommonLibrary.MultilevelBomInstructionList, _
                                                            ByVal sTolerance As Single, _
                                                            ByVal lApplyTolerance As List(Of String), _
                                                            ByVal bReturnCost As Boolean) As DataTable
        ' The key combines every argument that changes the result, so a different tolerance,
        ' tolerance list or cost flag gets its own cache entry.
        Dim sUniqueKey As String = String.Format("{0}||{1}||{2}||{3}||{4}", _
                                iGroupID.ToString, _
                                GetMD5Checksum(oLookupInstructions), _
                                sTolerance.ToString, _
                                GetMD5Checksum(lApplyTolerance), _
                                bReturnCost.ToString)
        'Try checking the cache for the table before going to the database
        If oLibrary IsNot Nothing AndAlso oLibrary.PropertyBag IsNot Nothing AndAlso oLibrary.PropertyBag.ContainsKey("PK200.BOM_GetPartByInstructions") Then
            Dim dItems As Dictionary(Of String, DataTable) = oLibrary.PropertyBag("PK200.BOM_GetPartByInstructions")
            ' A copy is returned so callers cannot alter the cached table. This code never
            ' removes cache entries.
            If dItems IsNot Nothing AndAlso dItems.ContainsKey(sUniqueKey) Then Return dItems(sUniqueKey).Copy
        End If
        Try
            Dim sbSQL As New System.Text.StringBuilder
            sbSQL.Append(" SELECT ID, Code, MultiLevelBOM, MaterialCost, Planner")
            sbSQL.Append(" FROM Milenix_ItemMasters")
            sbSQL.Append(" WHERE")
            sbSQL.Append(String.Format(" GroupID = '{0}'", iGroupID))
            ' oLibrary must not be Nothing from here on; only the cache lookup above tolerates
            ' it. Items pass when ObsoleteDate is null or later than now.
            If oLibrary.DataAccess.DataAccessSQLConnectionType = Data.SQLConnectionType.SQLite Then
                sbSQL.Append(" AND IFNULL(ObsoleteDate, DATE('now', '+1 days')) > DATE('now') AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4")
            Else
                sbSQL.Append(" AND ISNULL(ObsoleteDate, DATEADD(d, 1, CURRENT_TIMESTAMP)) > CURRENT_TIMESTAMP AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4")
            End If
            Dim dtAll As DataTable = Nothing
            FillAttributeDataset(sbSQL.ToString, dtAll, oLibrary)
            Dim arTempColumns() As String = New String() {"ID", "Code", "MultiLevelBOM", "MaterialCost", "Planner"}
            Dim myTempDataView As DataView = New DataView(dtAll, "", "", DataViewRowState.CurrentRows)
            Dim dtTemp As DataTable = myTempDataView.ToTable("Temp", False, arTempColumns)
            ' Filled only when bReturnCost is True; otherwise it stays null.
            dtTemp.Columns.Add("BaseCost", GetType(Double))
            ' Runs from the last row down so RemoveAt never shifts a row that has not been
            ' visited yet.
            For i As Integer = dtTemp.Rows.Count - 1 To 0 Step -1
                ' Any failure while testing a row, including invalid XML in MultiLevelBOM,
                ' removes that row instead of failing the whole call.
                Dim bFetchingCost As Boolean = False
                Try
                    'Load in an XML document with the instructions in it
                    Dim oBomDoc As New Xml.XmlDocument
                    ' Items without a MultiLevelBOM cannot match and are dropped.
                    If IsDBNull(dtTemp.Rows(i)("MultiLevelBOM")) OrElse dtTemp.Rows(i)("MultiLevelBOM").ToString = "" Then
                        dtTemp.Rows.RemoveAt(i)
                        Continue For
                    End If
                    oBomDoc.LoadXml(dtTemp.Rows(i)("MultiLevelBOM").ToString)
                    Dim bMatchesInstructions As Boolean = False
                    ' Every instruction must match for a part to be kept. With an empty
                    ' instruction list the loop never runs, bMatchesInstructions stays False,
                    ' and every row is removed, so the result is empty.
                    For Each oInstruction As CommonLibrary.MultilevelBomInstruction In oLookupInstructions
                        bMatchesInstructions = False
                        ' Only the first matching node anywhere in the document is read. An
                        ' instruction name containing an apostrophe makes this XPath
                        ' unparsable, and the Catch below then drops the row.
                        Dim oXmlNode As Xml.XmlNode = oBomDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom[name='Part Instructions']/instructions/instruction[name='" & oInstruction.Name & "']/value")
                        If oXmlNode IsNot Nothing Then
                            Dim sInstructionTextValue As Single = 0.0F
                            Dim sMValue As Single = 0.0F
                            ' The numeric comparison is used only when the name is in
                            ' lApplyTolerance and both the wanted and the stored value parse
                            ' as Single. Otherwise the two values must be equal as
                            ' case-sensitive text. The bounds are inclusive: wanted 36 with
                            ' tolerance 0.125 accepts stored values from 35.875 to 36.125.
                            If lApplyTolerance.Contains(oInstruction.Name) AndAlso Single.TryParse(oInstruction.Value, sInstructionTextValue) AndAlso Single.TryParse(oXmlNode.InnerText, sMValue) Then
                                'If the instruction name is in the list of fields to apply tolerance to, then perform a num compare
                                If sMValue >= sInstructionTextValue - sTolerance And sMValue <= sInstructionTextValue + sTolerance Then bMatchesInstructions = True
                            Else
                                'Otherwise test for an exact text match
                                If oXmlNode.InnerText = oInstruction.Value Then bMatchesInstructions = True
                            End If
                        End If
                        If bMatchesInstructions = False Then Exit For 'Exit this loop the instant a match fails
                    Next
                    If bMatchesInstructions Then
                        ' If the active item location has a base cost then add it to the datatable
                        ' This is used for the edit BOM page's SOH price calculation to avoid a bunch extra calls to this function
                        If bReturnCost Then
                            ' The cost query has no ORDER BY, so when an item has several
                            ' vendor part locations, the BaseCost taken is from whichever row
                            ' comes back first. With none, MaterialCost is used instead.
                            If Not IsDBNull(dtTemp.Rows(i)("ID")) Then
                                ' Get the base cost from the item's vendor part locations
                                bFetchingCost = True
                                sbSQL = New StringBuilder
                                sbSQL.Append(" SELECT BaseCost")
                                sbSQL.Append(" FROM Milenix_VendorPartLocations")
                                sbSQL.Append(" WHERE")
                                sbSQL.Append(String.Format(" ItemMasterID LIKE '{0}'", dtTemp.Rows(i)("ID")))

                                Dim ds As DataTable = Nothing
                                FillAttributeDataset(sbSQL.ToString, ds, oLibrary)

                                Dim dt As DataTable = ds.Copy
                                If dt.Rows.Count > 0 Then
                                    dtTemp.Rows(i)("BaseCost") = dt.Rows(0)("BaseCost")
                                Else
                                    dtTemp.Rows(i)("BaseCost") = dtTemp.Rows(i)("MaterialCost")
                                End If
                            End If
                        End If
                    Else
                        dtTemp.Rows.RemoveAt(i)
                        Continue For
                    End If
                Catch ex As Exception
                    If bFetchingCost Then Throw
                    'Code has to be defined as a node in the bom to match
                    'We can assume that if it is not defined in the BOM, then there is no match
                    dtTemp.Rows.RemoveAt(i)
                End Try
            Next

            ' Without bReturnCost only Code is returned, so BaseCost and Planner are dropped
            ' even though they were loaded.
            Dim arColumns() As String = New String() {"Code"}
            If bReturnCost Then arColumns = New String() {"Code", "BaseCost", "Planner"}
            myTempDataView = New DataView(dtTemp, "", "", DataViewRowState.CurrentRows)
            Dim dtResults As DataTable = myTempDataView.ToTable("Results", False, arColumns)

            'Try to save the table into the cache for future quick reference
            If oLibrary IsNot Nothing AndAlso oLibrary.PropertyBag IsNot Nothing Then
                ' The dictionary is created on first use, and a repeated key overwrites the
                ' stored table.
                If Not oLibrary.PropertyBag.ContainsKey("PK200.BOM_GetPartByInstructions") Then
                    AddToPropertyBag(oLibrary.PropertyBag, "PK200.BOM_GetPartByInstructions", New Dictionary(Of String, DataTable))
                End If
                If oLibrary.PropertyBag("PK200.BOM_GetPartByInstructions").ContainsKey(sUniqueKey) Then
                    oLibrary.PropertyBag("PK200.BOM_GetPartByInstructions").Item(sUniqueKey) = dtResults
                Else
                    oLibrary.PropertyBag("PK200.BOM_GetPartByInstructions").Add(sUniqueKey, dtResults)
                End If
            End If
            ' The cached table stays private to the cache; the caller gets a copy.
            Return dtResults.Copy
        Catch ex As Exception
            Throw GenerateStandardPKError(System.Reflection.MethodInfo.GetCurrentMethod(), ex)
        End Try
    End Function

    Public Shared Function BOM_Convert_SharePointMultiChoiceAndLookup(ByRef oObject As Object, _
                                                               ByVal strFieldType As String) As Object

        Dim strConvertedValue As Object = oObject
        ' Values without ";#" are returned unchanged, as are field types not listed below.
        If strConvertedValue IsNot Nothing AndAlso strConvertedValue.ToString.Contains(";#") Then
            Select Case strFieldType

                Case "MultiChoice"
                    strConvertedValue = strConvertedValue.ToString.Replace(";#", "; ")
                    ' Expects the value to start and end with ";#": ";#A;#B;#" becomes "; A;
                    ' B; " and then "A; B". A value shorter than four characters throws here.
                    strConvertedValue = strConvertedValue.ToString.Substring(2, strConvertedValue.ToString.Length - 4)
                Case "Lookup", "LookupMulti", "File"
                    ' Removes each ";#id;#" separator whose id has one to five digits, leaving
                    ' the first id for the next line. For example, "1;#Oak;#2;#Pine" becomes
                    ' "1;#Oak; Pine" and then "Oak; Pine".
                    strConvertedValue = System.Text.RegularExpressions.Regex.Replace(strConvertedValue.ToString, "[;][#][0-9]?[0-9]?[0-9]?[0-9]?[0-9][;][#]", "; ")
                    strConvertedValue = strConvertedValue.ToString.Substring(strConvertedValue.ToString.IndexOf(";#") + 2)
                Case "Calculated"
                    ' Drops everything up to and including the first ";#", so "x;#12.5"
                    ' becomes "12.5".
                    strConvertedValue = strConvertedValue.ToString.Substring(strConvertedValue.ToString.IndexOf(";#") + 2)
            End Select
        End If
        Return strConvertedValue

    End Function


    ''' <summary>
    ''' This function calls the Paradigm Plus Milenix_SP_WoodParts_FinishedPartTemplates List and grabs the templates matching a profile and part width.  
    ''' </summary>
    ''' <param name="oLibrary">
    ''' The AVSALibrary object for the current invocation.
    ''' </param>
    ''' <param name="Profile">
    ''' The Profile value to grab from the list.
    ''' </param>
    ''' <returns>
    ''' A datatable containing the list items.  If there are no items, the table is empty.
    ''' </returns>
    Public Shared Function BOM_GetFinishedPartTemplate(ByVal oLibrary As AVSALibrary, ByVal Profile As String, ByVal PartWidth As Double) As DataTable
        Try
            Dim sbSQL As New System.Text.StringBuilder

            sbSQL.Append(" SELECT ID, TemplateName, PartType, ManufacturingProcess, PrimaryMoulder, PrimaryTenoner, AlternateMoulders, RunTime")
            sbSQL.Append(", MoulderInstructions, TenonerInstructions, CutstockTemplate, TenonBeforeMould, NoTenon, Resaw, OverallCutstockThickness")
            sbSQL.Append(", OverallCutstockWidth, LeadtimeCutting, SpeciesOrientation, CutstockWidthAddon, MaxPartWidth, SubstituteSpecies")
            sbSQL.Append(", MouldAsBLANK, BlankProfile, BlankCutstockTemplate, BlankCNC, SeparateByOrientation, Treated, Primed, Visibility, PairOnTenoner, MaximumLength, MaximumGrade")
            sbSQL.Append(", LegacyProfileNumber, FinishedPartProfile")
            sbSQL.Append(" FROM Milenix_SP_WoodParts_FinishedPartTemplates")
            ' Profile is matched with LIKE, so % and _ in it act as wildcards. Only templates
            ' at least as wide as PartWidth are fetched.
            sbSQL.Append(String.Format(System.Globalization.CultureInfo.InvariantCulture, " WHERE MaxPartWidth >= {0} AND (LegacyProfileNumber LIKE '{1}' OR FinishedPartProfile LIKE '{2}')", PartWidth, If(Profile, "").Replace("'", "''"), If(Profile, "").Replace("'", "''")))

            Dim dsResult As DataTable = Nothing
            FillAttributeDataset(sbSQL.ToString, dsResult, oLibrary)

            ' Define the columns 
            Dim arColumns() As String = New String() {"ID", "TemplateName", "PartType", "ManufacturingProcess", "PrimaryMoulder", "PrimaryTenoner", "AlternateMoulders", "RunTime" _
                                                      , "MoulderInstructions", "TenonerInstructions", "CutstockTemplate", "TenonBeforeMould", "NoTenon", "Resaw", "OverallCutstockThickness" _
                                                      , "OverallCutstockWidth", "LeadtimeCutting", "SpeciesOrientation", "CutstockWidthAddon", "MaxPartWidth", "SubstituteSpecies" _
                                                      , "MouldAsBLANK", "BlankProfile", "BlankCutstockTemplate", "BlankCNC", "SeparateByOrientation", "Treated", "Primed", "Visibility", "PairOnTenoner", "MaximumLength", "MaximumGrade"}
            ' Templates matched by LegacyProfileNumber take priority; FinishedPartProfile
            ' matches are used only when there are none. Apostrophes in Profile are doubled
            ' so the filter stays parsable.
            Dim myDataView As DataView = New DataView(dsResult, String.Format("LegacyProfileNumber LIKE '{0}'", If(Profile, "").Replace("'", "''")), "", DataViewRowState.CurrentRows)
            Dim Results As DataTable = myDataView.ToTable("Temp", False, arColumns)
            If Results.Rows.Count > 0 Then
                For Each Row As DataRow In Results.Rows
                    ' Legacy matches get a built name: profile "P1", part type "Stile" and
                    ' process "A - Cut" give "P1 Stile (A - Cut)". Fallback rows keep their
                    ' stored name.
                    Row("TemplateName") = String.Format("{0} {1} ({2})", Profile, Row("PartType"), Row("ManufacturingProcess"))
                Next
            Else
                myDataView = New DataView(dsResult, String.Format("FinishedPartProfile LIKE '{0}'", If(Profile, "").Replace("'", "''")), "", DataViewRowState.CurrentRows)
                Results = myDataView.ToTable("Temp", False, arColumns)
            End If


            Results.Columns.Add("ManufacturingProcessAbbreviation", Type.GetType("System.String"))
            For i As Integer = Results.Rows.Count - 1 To 0 Step -1
                ' Lookup fields are stripped of their ";#" id parts so only the display text
                ' remains.
                Results.Rows(i)("PrimaryMoulder") = BOM_Convert_SharePointMultiChoiceAndLookup(Results.Rows(i)("PrimaryMoulder"), "Lookup")
                Results.Rows(i)("AlternateMoulders") = BOM_Convert_SharePointMultiChoiceAndLookup(Results.Rows(i)("AlternateMoulders"), "LookupMulti")
                Results.Rows(i)("CutstockTemplate") = BOM_Convert_SharePointMultiChoiceAndLookup(Results.Rows(i)("CutstockTemplate"), "Lookup")
                Results.Rows(i)("PrimaryTenoner") = BOM_Convert_SharePointMultiChoiceAndLookup(Results.Rows(i)("PrimaryTenoner"), "Lookup")
                Results.Rows(i)("SubstituteSpecies") = BOM_Convert_SharePointMultiChoiceAndLookup(Results.Rows(i)("SubstituteSpecies"), "Lookup")
                Results.Rows(i)("BlankCNC") = BOM_Convert_SharePointMultiChoiceAndLookup(Results.Rows(i)("BlankCNC"), "Lookup")
                Results.Rows(i)("BlankCutstockTemplate") = BOM_Convert_SharePointMultiChoiceAndLookup(Results.Rows(i)("BlankCutstockTemplate"), "Lookup")
                ' Keeps the text before the first " - ", so "A - Cut" gives "A". With no
                ' separator the whole value is kept.
                Results.Rows(i)("ManufacturingProcessAbbreviation") = Split(Results.Rows(i)("ManufacturingProcess").ToString, " - ", -1, CompareMethod.Binary)(0)
            Next

            'This code changes the column names on the data table, as generated by the above before returning the final
            'data table.

            Results.Columns("ID").ColumnName = "Template ID"
            ' These names must match the arColumns list below, which selects columns by their
            ' new names. A missed rename makes ToTable throw.
            Results.Columns("TemplateName").ColumnName = "Template Name"
            Results.Columns("PartType").ColumnName = "Part Type"
            Results.Columns("ManufacturingProcess").ColumnName = "Manufacturing Process"
            Results.Columns("ManufacturingProcessAbbreviation").ColumnName = "Manufacturing Process Abbreviation"
            Results.Columns("PrimaryMoulder").ColumnName = "Primary Moulder"
            Results.Columns("PrimaryTenoner").ColumnName = "Primary Tenoner"
            Results.Columns("AlternateMoulders").ColumnName = "Alternate Moulders"
            Results.Columns("RunTime").ColumnName = "Run Time (Feet per Minute)"
            Results.Columns("MoulderInstructions").ColumnName = "Moulder Instructions"
            Results.Columns("TenonerInstructions").ColumnName = "Tenoner Instructions"
            Results.Columns("CutstockTemplate").ColumnName = "Cutstock Template"
            Results.Columns("TenonBeforeMould").ColumnName = "Tenon Before Mould"
            Results.Columns("NoTenon").ColumnName = "No Tenon"
            'Results.Columns("Resaw") Default name is correct.
            Results.Columns("OverallCutstockThickness").ColumnName = "Overall Cutstock Thickness"
            Results.Columns("OverallCutstockWidth").ColumnName = "Overall Cutstock Width"
            Results.Columns("LeadtimeCutting").ColumnName = "Leadtime Cutting"
            Results.Columns("SpeciesOrientation").ColumnName = "Species Orientation"
            Results.Columns("CutstockWidthAddon").ColumnName = "Cutstock Width Addon"
            Results.Columns("MaxPartWidth").ColumnName = "Max Part Width"
            Results.Columns("SubstituteSpecies").ColumnName = "Substitute Species"
            Results.Columns("MouldAsBLANK").ColumnName = "Mould As BLANK"
            Results.Columns("BlankProfile").ColumnName = "Blank Profile"
            Results.Columns("BlankCutstockTemplate").ColumnName = "Blank Cutstock Template"
            Results.Columns("BlankCNC").ColumnName = "Blank CNC"
            Results.Columns("SeparateByOrientation").ColumnName = "Separate by Orientation"
            'Results.Columns("Treated") Default name is correct.
            'Results.Columns("Primed") Default name is correct.
            'Results.Columns("Visibility") Default name is correct.
            Results.Columns("PairOnTenoner").ColumnName = "Pair On Tenoner" 'Note, in legacy treats a pair as 2 parts, in CS treats a pair as one part.
            Results.Columns("MaximumLength").ColumnName = "Maximum Length"
            Results.Columns("MaximumGrade").ColumnName = "Maximum Grade"

            'Now filter for only the relevent information and get the results.
            arColumns = New String() {"Template ID", "Template Name", "Part Type", "Manufacturing Process", "Manufacturing Process Abbreviation" _
                                                      , "Primary Moulder", "Primary Tenoner", "Alternate Moulders", "Run Time (Feet per Minute)", "Moulder Instructions" _
                                                      , "Tenoner Instructions", "Cutstock Template", "Tenon Before Mould", "No Tenon", "Resaw" _
                                                      , "Overall Cutstock Thickness", "Overall Cutstock Width", "Leadtime Cutting", "Species Orientation" _
                                                      , "Cutstock Width Addon", "Max Part Width", "Substitute Species", "Mould As BLANK", "Blank Profile" _
                                                      , "Blank Cutstock Template", "Blank CNC", "Separate by Orientation", "Treated", "Primed", "Visibility", "Pair On Tenoner", "Maximum Length", "Maximum Grade"}

            ' Every row already has MaxPartWidth at least equal to PartWidth, so sorting by
            ' width ascending puts the narrowest fitting template first.
            myDataView = New DataView(Results, "", "[Max Part Width] ASC, [Part Type] ASC, [Manufacturing Process] ASC", DataViewRowState.CurrentRows)
            Dim returnTable As DataTable = myDataView.ToTable("Results", False, arColumns)
            Return returnTable

        Catch ex As Exception
            Throw GenerateStandardPKError(System.Reflection.MethodInfo.GetCurrentMethod(), ex)
        End Try

    End Function

    ''' <summary>
    ''' This function will query the list Milenix_SP_Purchasing_SpecialOrderHardware using the Family ID property and the part lookup. 
    ''' </summary>
    ''' <param name="oLibrary">
    ''' The AVSALibrary object for the current invocation.
    ''' </param>
    Public Shared Function BOM_GetSpecialOrderHardware(ByVal oLibrary As AVSALibrary, ByVal FamilyID As String, ByVal PartLookup As String) As DataTable
        Try
            Dim sbSQL As New System.Text.StringBuilder

            sbSQL.Append(" SELECT Vendor, VendorPartNumber, VendorPartDescription, Price, VendorLeadTime")
            sbSQL.Append(" FROM Milenix_SP_Purchasing_SpecialOrderHardware")
            sbSQL.Append(" WHERE")
            ' A null FamilyID or PartLookup is treated as empty. Both are LIKE patterns, so
            ' wildcards in them widen the match.
            sbSQL.Append(String.Format(" FamilyID LIKE '{0}' AND PartLookup LIKE '{1}'", If(FamilyID, "").Replace("'", "''"), If(PartLookup, "").Replace("'", "''")))
            ' Rows whose ObsoleteDate is null, or later than now, are kept.
            If oLibrary.DataAccess.DataAccessSQLConnectionType = Data.SQLConnectionType.SQLite Then
                sbSQL.Append(" AND IFNULL(ObsoleteDate, DATE('now', '+1 days')) > DATE('now')")
            Else
                sbSQL.Append(" AND ISNULL(ObsoleteDate, DATEADD(d, 1, CURRENT_TIMESTAMP)) > CURRENT_TIMESTAMP")
            End If

            Dim dsResults As DataTable = Nothing
            FillAttributeDataset(sbSQL.ToString, dsResults, oLibrary)

            'This code changes the column names on the data table, as generated by the above before returning the final
            'data table.
            Dim dtTemp As DataTable = dsResults.Copy
            ' The renames are made on a copy, leaving the filled table untouched. The new
            ' names must match arColumns below.
            dtTemp.Columns("VendorPartNumber").ColumnName = "Vendor Part Number"
            dtTemp.Columns("VendorPartDescription").ColumnName = "Vendor Part Description"
            dtTemp.Columns("VendorLeadTime").ColumnName = "Vendor Lead Time"

            Dim arColumns() As String = New String() {"Vendor", "Vendor Part Number", "Vendor Part Description", "Price", "Vendor Lead Time"}
            Dim myDataView As DataView = New DataView(dtTemp, "", "", DataViewRowState.CurrentRows)
            Dim dtResults As DataTable = myDataView.ToTable("Results", False, arColumns)
            Return dtResults

        Catch ex As Exception
            Throw GenerateStandardPKError(System.Reflection.MethodInfo.GetCurrentMethod(), ex)
        End Try

    End Function

    ''' <summary>
    ''' This function will get a base price (from the Special Order Hardware database) based of the Family ID and the part lookup.  It returns the minimum cost
    ''' of all items in the database (similar to the SQL function MIN). 
    ''' </summary>
    ''' <param name="oLibrary">
    ''' The AVSALibrary object for the current invocation
    ''' </param>
    ''' <param name="FamilyID">
    ''' The family ID (on the item master) of the part to query (Checks against the "FamilyID" column in the SOH database).
    ''' </param>
    ''' <param name="PartLookup">
    ''' The part lookup value (found the item location) of the part to query (Checks against the "PartLookup" column in the SOH database).
    ''' </param>
    ''' <returns>
    ''' If found, a numeric (single) value for the new cost.  Else, returns a very high number.
    ''' </returns>
    Public Shared Function BOM_GetSpecialOrderHardwareBasePrice(ByVal oLibrary As AVSALibrary, ByVal FamilyID As String, ByVal PartLookup As String) As Single
        ' Returned unchanged when there are no rows or every Price is null, so callers must
        ' treat 999998 as "no price found". A price at or above it never replaces it.
        Dim BogusCost As Single = 999998
        Dim dsSOH As DataTable = Nothing
        ' Errors from the query are not caught here and reach the caller.
        dsSOH = BOM_GetSpecialOrderHardware(oLibrary, FamilyID, PartLookup)
        If dsSOH IsNot Nothing Then
            For Each row As DataRow In dsSOH.Rows
                If row IsNot Nothing Then
                    If row("Price") IsNot Nothing AndAlso IsDBNull(row("Price")) = False Then
                        ' Each price is rounded up to the next 0.01 before comparing, so
                        ' 12.341 counts as 12.35, and the lowest rounded price wins.
                        Dim rowCost As Single = MathHelpers.Round(CDbl(row("Price")), 0.01, CommonLibrary.GeneralMath.RoundDirection.Up)
                        If rowCost < BogusCost Then BogusCost = rowCost
                    End If
                End If
            Next
        End If
        Return BogusCost
    End Function

#End Region

End Class
