' Four loaders fill named DataTables in the shared MilenixExternalDataSets collection. Each reads
' either a SharePoint list through ED_GetSharePointListToTable or a mirror SQL table through
' PKDataAccess, chosen by ED_UseCustomTable_SharePoint, and stamps the result with a StaleHorizon
' extended property. The BOM lookup functions build dialect-specific SQL against
' Milenix_ItemMasters and fill a table through FillAttributeDataset. They then filter and sort in
' memory with a DataView and return a projected copy. BOM_GetFinishedPart also parses each item's
' MultiLevelBOM XML for six instruction values before filtering by species and length.
Imports System.Text

Imports WeltaRia.Data
Imports WeltaRia

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Data Init Methods"

    ''' <summary>
    ''' Rebuilds the "WoodPartsProfiles" table in place and stamps it with staleHorizon; the list,
    ''' view and mirror-table names come from Milenix PK settings.
    ''' </summary>
    Public Shared Sub ED_LoadTable_WoodPartsProfiles(ByVal oLibrary As AVSALibrary, ByVal staleHorizon As Date)

        Dim TableName As String = "WoodPartsProfiles"
        Dim SPListName As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Milenix_SP_WoodParts_Profiles_List)
        Dim SPViewName As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Milenix_SP_WoodParts_Profiles_View)
        ' A missing view setting becomes an empty string, so the SharePoint helper always receives
        ' a string.
        If SPViewName Is Nothing Then SPViewName = ""
        Dim SPMirrorTable As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Milenix_SP_WoodParts_Profiles_Tbl)

        Dim DT As DataTable
        ' Reset clears the cached table's rows, columns and constraints but keeps the same object,
        ' so the table already in MilenixExternalDataSets is refilled rather than replaced.
        If MilenixExternalDataSets.Tables.Contains(TableName) Then
            MilenixExternalDataSets.Tables(TableName).Reset()
            DT = MilenixExternalDataSets.Tables(TableName)
        Else
            DT = New DataTable
        End If

        ' When the custom-table flag is off, data comes from SharePoint; otherwise it comes from
        ' the SQL mirror table below.
        If Not ED_UseCustomTable_SharePoint() Then
            ED_GetSharePointListToTable(SPListName, SPViewName, SPMirrorTable, DT)
        Else
            ' The aliases give the columns display names, for example ProfileWidth becomes
            ' "Profile Width" and AbsoluteFileRef becomes "Name".
            Dim Query As String = "SELECT [ProfileNumber] AS [Profile Number], [ProfileWidth] AS [Profile Width], [ProfileThickness] AS [Profile Thickness], [Width_Rounded] AS [Width (Rounded)], [Thickness_Rounded] AS [Thickness (Rounded)], [AbsoluteFileRef] AS [Name], [DefaultWidth] AS [Default Width], [DefaultThickness] AS [Default Thickness]" & _
                " FROM Milenix_SP_WoodParts_Profiles WPP"
            Dim DA As New PKDataAccess(oLibrary)
            Dim DS As DataSet = DA.ExecuteQuery(Query)
            ' A null result or a dataset with no tables leaves DT with no rows and no columns
            ' after the reset.
            If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                ' DT has no columns at this point, so Merge adds the source schema along with the
                ' rows.
                DT.Merge(DS.Tables(0))
            End If
        End If

        ' The name must be set before the table is added, so the Contains check on the next call
        ' finds it and takes the reuse path.
        DT.TableName = TableName
        ' The horizon date is stored on the table itself, so readers of the cached table can get
        ' it without another lookup.
        DT.ExtendedProperties.Item("StaleHorizon") = staleHorizon
        ' A reused table already belongs to the collection, and adding it again would throw, so
        ' only a new table is added.
        If Not MilenixExternalDataSets.Tables.Contains(TableName) Then MilenixExternalDataSets.Tables.Add(DT)

    End Sub

    ''' <summary>
    ''' Follows the same reset, fill, stamp and register steps for "WoodPartsProfilesJointedToSize",
    ''' using the JTS settings and a two-column query.
    ''' </summary>
    Public Shared Sub ED_LoadTable_WoodPartsProfilesJointedToSize(ByVal oLibrary As AVSALibrary, ByVal staleHorizon As Date)

        Dim TableName As String = "WoodPartsProfilesJointedToSize"
        Dim SPListName As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Milenix_SP_WoodParts_ProfilesJTS_List)
        Dim SPViewName As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Milenix_SP_WoodParts_ProfilesJTS_View)
        If SPViewName Is Nothing Then SPViewName = ""
        Dim SPMirrorTable As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Milenix_SP_WoodParts_ProfilesJTS_Tbl)

        Dim DT As DataTable
        If MilenixExternalDataSets.Tables.Contains(TableName) Then
            MilenixExternalDataSets.Tables(TableName).Reset()
            DT = MilenixExternalDataSets.Tables(TableName)
        Else
            DT = New DataTable
        End If

        If Not ED_UseCustomTable_SharePoint() Then
            ED_GetSharePointListToTable(SPListName, SPViewName, SPMirrorTable, DT)
        Else
            Dim Query As String = "SELECT [Profile], [MaximumRemoval] AS [Maximum Removal]" & _
                " FROM Milenix_SP_WoodParts_ProfilesJointedToSize WPPJTS"
            Dim DA As New PKDataAccess(oLibrary)
            Dim DS As DataSet = DA.ExecuteQuery(Query)
            If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                DT.Merge(DS.Tables(0))
            End If
        End If

        DT.TableName = TableName
        DT.ExtendedProperties.Item("StaleHorizon") = staleHorizon
        If Not MilenixExternalDataSets.Tables.Contains(TableName) Then MilenixExternalDataSets.Tables.Add(DT)

    End Sub

    ''' <summary>
    ''' Follows the same steps for "WarehousePicklistProfiles", using the inventory warehouse
    ''' picklist settings; the SQL path returns Profile, Part Number, Slot and Vinyl Fab.
    ''' </summary>
    Public Shared Sub ED_LoadTable_WarehousePicklistProfiles(ByVal oLibrary As AVSALibrary, ByVal staleHorizon As Date)

        Dim TableName As String = "WarehousePicklistProfiles"
        Dim SPListName As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Milenix_SP_Inventory_WarehousePicklist_List)
        Dim SPViewName As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Milenix_SP_Inventory_WarehousePicklist_View)
        If SPViewName Is Nothing Then SPViewName = ""
        Dim SPMirrorTable As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Milenix_SP_Inventory_WarehousePicklist_Tbl)

        Dim DT As DataTable
        If MilenixExternalDataSets.Tables.Contains(TableName) Then
            MilenixExternalDataSets.Tables(TableName).Reset()
            DT = MilenixExternalDataSets.Tables(TableName)
        Else
            DT = New DataTable
        End If

        If Not ED_UseCustomTable_SharePoint() Then
            ED_GetSharePointListToTable(SPListName, SPViewName, SPMirrorTable, DT)
        Else
            Dim Query As String = "SELECT [Profile], [PartNumber] AS [Part Number], [Slot], [VinylFab] AS [Vinyl Fab]" & _
                " FROM Milenix_SP_Inventory_WarehousePicklistProfiles WPP"
            Dim DA As New PKDataAccess(oLibrary)
            Dim DS As DataSet = DA.ExecuteQuery(Query)
            If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                DT.Merge(DS.Tables(0))
            End If
        End If

        DT.TableName = TableName
        DT.ExtendedProperties.Item("StaleHorizon") = staleHorizon
        If Not MilenixExternalDataSets.Tables.Contains(TableName) Then MilenixExternalDataSets.Tables.Add(DT)

    End Sub

    ''' <summary>
    ''' Follows the same steps for "WoodPartsRadiusTemplates"; the SQL path returns the profile,
    ''' template letter, cutstock template and overall template dimensions.
    ''' </summary>
    Public Shared Sub ED_LoadTable_WoodPartsRadiusTemplates(ByVal oLibrary As AVSALibrary, ByVal staleHorizon As Date)

        Dim TableName As String = "WoodPartsRadiusTemplates"
        Dim SPListName As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Milenix_SP_WoodParts_RadiusTemp_List)
        Dim SPViewName As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Milenix_SP_WoodParts_RadiusTemp_View)
        If SPViewName Is Nothing Then SPViewName = ""
        Dim SPMirrorTable As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.Milenix_SP_WoodParts_RadiusTemp_Tbl)

        Dim DT As DataTable
        If MilenixExternalDataSets.Tables.Contains(TableName) Then
            MilenixExternalDataSets.Tables(TableName).Reset()
            DT = MilenixExternalDataSets.Tables(TableName)
        Else
            DT = New DataTable
        End If

        If Not ED_UseCustomTable_SharePoint() Then
            ED_GetSharePointListToTable(SPListName, SPViewName, SPMirrorTable, DT)
        Else
            Dim Query As String = "SELECT [Profile], [TemplateLetter] AS [Template Letter], [CutstockTemplate] AS [Cutstock Template], [OverallTemplateWidth] AS [Overall Template Width], [OverallTemplateThickness] AS [Overall Template Thickness]" & _
                " FROM Milenix_SP_WoodParts_RadiusTemplates WPRT"
            Dim DA As New PKDataAccess(oLibrary)
            Dim DS As DataSet = DA.ExecuteQuery(Query)
            If Not DS Is Nothing AndAlso DS.Tables.Count > 0 Then
                DT.Merge(DS.Tables(0))
            End If
        End If

        DT.TableName = TableName
        DT.ExtendedProperties.Item("StaleHorizon") = staleHorizon
        If Not MilenixExternalDataSets.Tables.Contains(TableName) Then MilenixExternalDataSets.Tables.Add(DT)

    End Sub

#End Region

    ''' <summary>
    ''' Returns Code, Length, Purchase and MilenixInventoryMethod for current items whose code
    ''' starts with the group, whose Field2 matches the colour, and whose length is at least
    ''' minLength.
    ''' </summary>
    Public Shared Function BOM_GetVinylExtrusionPart_4500Series(ByVal oLibrary As AVSALibrary, ByVal group As String, ByVal color As String, ByVal minLength As Double) As DataTable
        'Object version
        If minLength < 0 Then minLength = 0

        ' The earlier clamp turns a negative minLength into 0, so the length filter never asks for
        ' negative lengths.
        Try
            Dim sbQuery As New System.Text.StringBuilder
            sbQuery.Append(" SELECT Code, Length, Purchase, MilenixInventoryMethod")
            sbQuery.Append(" FROM Milenix_ItemMasters WHERE")
            ' SQLite and SQL Server need different null and date functions. In both dialects a
            ' null ObsoleteDate counts as tomorrow, so the item is treated as current, and item
            ' types 3 and 4 are excluded.
            If oLibrary.DataAccess.DataAccessSQLConnectionType = WeltaRia.Data.SQLConnectionType.SQLite Then
                ' The group has its quotes doubled and gets a trailing %, making it a prefix
                ' match. The colour is matched with LIKE but has no wildcard added.
                sbQuery.Append(String.Format(" Code LIKE '{0}%' AND IFNULL(Field2, '') LIKE '{1}' AND IFNULL(ObsoleteDate, DATE('now', '+1 days')) > DATE('now') AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4", Replace(group, "'", "''"), CSSharedFunctions.EscapeForSQL(color)))
            Else
                'Sql
                sbQuery.Append(String.Format(" Code LIKE '{0}%' AND ISNULL(Field2, '') LIKE '{1}' AND ISNULL(ObsoleteDate, DATEADD(d, 1, CURRENT_TIMESTAMP)) > CURRENT_TIMESTAMP AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4", Replace(group, "'", "''"), CSSharedFunctions.EscapeForSQL(color)))
            End If

            ' temp starts as Nothing and is expected to be filled by FillAttributeDataset from the
            ' built query.
            Dim temp As DataTable = Nothing
            FillAttributeDataset(sbQuery.ToString, temp, oLibrary)

            Dim columnsList() As String = {"Code", "Length", "Purchase", "MilenixInventoryMethod"}
            ' The length filter runs in memory. Invariant culture keeps the decimal point, so
            ' minLength 12.5 always gives "Length >= 12.5", even under a comma-decimal culture.
            Dim criteria As String = String.Format(System.Globalization.CultureInfo.InvariantCulture, "Length >= {0}", minLength)
            Dim sort = "Length"
            Dim dv As New DataView(temp, criteria, sort, DataViewRowState.CurrentRows)
            ' The DataView sorts by Length ascending. ToTable with distinct False keeps duplicate
            ' rows and returns only the four listed columns in a table named "Results".
            Return dv.ToTable("Results", False, columnsList)
        Catch ex As Exception
            ' Any failure, including a bad query or a missing column, is rethrown as the standard
            ' PK error for this method.
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)
        End Try
    End Function

    ''' <summary>
    ''' Overload without a branch restriction; it passes Nothing for the branch codes.
    ''' </summary>
    Public Shared Function BOM_GetFinishedPart(ByVal oLibrary As AVSALibrary, ByVal Profile As String, ByVal intSpecies As String, ByVal extSpecies As String, ByVal minLength As Double) As DataTable
        Return BOM_GetFinishedPart(oLibrary, Profile, intSpecies, extSpecies, minLength, Nothing)
    End Function
    ''' <summary>
    ''' Finds wood finished parts for a profile whose BOM XML carries all six required instructions.
    ''' It keeps only those matching both species and at least minLength (less a small tolerance),
    ''' sorted by part length.
    ''' </summary>
    Public Shared Function BOM_GetFinishedPart(ByVal oLibrary As AVSALibrary, ByVal Profile As String, ByVal intSpecies As String, ByVal extSpecies As String, ByVal minLength As Double, ByVal BranchCodes As List(Of String)) As DataTable
        'Object version
        If minLength < 0 Then minLength = 0

        Try
            'Get the branch codes
            Dim strBranchCodes As String = ""
            ' Blank codes are skipped and quotes are doubled. For example, {"A", "", "B'C"} yields
            ' 'A', 'B''C'.
            If Not BranchCodes Is Nothing Then
                For Each BranchCode As String In BranchCodes
                    If BranchCode <> "" Then
                        If strBranchCodes <> "" Then strBranchCodes &= ", "
                        strBranchCodes &= "'" & Replace(BranchCode, "'", "''") & "'"
                    End If
                Next
            End If

            Dim sbQuery As New System.Text.StringBuilder
            sbQuery.Append(" SELECT ID, Code, Description, MultiLevelBOM")
            sbQuery.Append(" FROM Milenix_ItemMasters IM")
            ' The branch joins are added only when at least one non-blank code remains, so
            ' Nothing, an empty list and an all-blank list all search every branch. An item
            ' stocked at several of the listed branches comes back once per matching location.
            If strBranchCodes <> "" Then
                sbQuery.Append(" JOIN Milenix_ItemLocations IL")
                sbQuery.Append(" ON IM.ID = IL.ItemMasterID")
                sbQuery.Append(" JOIN Milenix_Branches B")
                sbQuery.Append(" ON IL.BranchID = B.BranchID")
                sbQuery.Append(" JOIN Milenix_ItemGroups IG")
                sbQuery.Append(" ON IM.GroupID = IG.GroupID")
                sbQuery.Append(" WHERE")
                sbQuery.Append(" B.BranchCode IN (" & strBranchCodes & ") AND")
            Else
                sbQuery.Append(" JOIN Milenix_ItemGroups IG")
                sbQuery.Append(" ON IM.GroupID = IG.GroupID")
                sbQuery.Append(" WHERE")
            End If

            ' The profile must equal the first four characters of the group name with trailing
            ' spaces removed. For example, the group name "AB1 Casing" gives "AB1 " and then
            ' "AB1", which matches profile "AB1".
            If oLibrary.DataAccess.DataAccessSQLConnectionType = WeltaRia.Data.SQLConnectionType.SQLite Then
                sbQuery.Append(" RTRIM(SUBSTR(IG.Name, 1, 4)) = '" & Replace(Profile, "'", "''") & "' AND")
                sbQuery.Append(" Category LIKE '%Wood%' AND IFNULL(ObsoleteDate, DATE('now', '+1 days')) > DATE('now') AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4")
            Else
                'Sql
                sbQuery.Append(" RTRIM(LEFT(IG.Name, 4)) = '" & Replace(Profile, "'", "''") & "' AND")
                ' Apart from the profile test, the conditions mirror the vinyl lookup: the
                ' category must contain "Wood", the item must not be obsolete or deleted, and item
                ' types 3 and 4 are excluded.
                sbQuery.Append(" Category LIKE '%Wood%' AND ISNULL(ObsoleteDate, DATEADD(d, 1, CURRENT_TIMESTAMP)) > CURRENT_TIMESTAMP AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4")
            End If

            Dim temp As DataTable = Nothing
            FillAttributeDataset(sbQuery.ToString, temp, oLibrary)

            Dim columnsList() As String = {"ID", "Code", "Description", "MultiLevelBOM"}
            Dim criteria As String = ""
            Dim sort = ""
            Dim dv As New DataView(temp, criteria, sort, DataViewRowState.CurrentRows)
            ' The copy keeps the four queried columns, and the six added columns below hold values
            ' read from each item's BOM XML.
            Dim dt As DataTable = dv.ToTable("Temp", False, columnsList)

            dt.Columns.Add("Allocate Percentage", GetType(String))
            dt.Columns.Add("Exterior Species", GetType(String))
            dt.Columns.Add("Interior Species", GetType(String))
            dt.Columns.Add("Part Length", GetType(Double))
            dt.Columns.Add("Tenon Type", GetType(String))
            dt.Columns.Add("Manufacturing Process", GetType(String))

            Dim docS As System.Xml.XmlDocument
            Dim xmlnode As System.Xml.XmlNode
            ' The loop runs backwards because rows are removed by index. Running forwards would
            ' skip the row that slides into each removed position.
            For i As Integer = dt.Rows.Count - 1 To 0 Step -1
                Try
                    docS = New System.Xml.XmlDocument()
                    ' Items with a null or empty BOM cannot supply the instructions, so they are
                    ' dropped before parsing.
                    If IsDBNull(dt.Rows(i)("MultiLevelBOM")) OrElse dt.Rows(i)("MultiLevelBOM").ToString = "" Then
                        'Doesn't have a BOM
                        dt.Rows.RemoveAt(i)
                        Continue For
                    End If

                    docS.LoadXml(dt.Rows(i)("MultiLevelBOM").ToString)

                    xmlnode = Nothing
                    ' Each lookup takes the first matching instruction value under this fixed
                    ' path. If any of the six instructions is missing, the whole item is removed.
                    xmlnode = docS.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Allocate Percentage']/value")
                    If xmlnode Is Nothing Then
                        dt.Rows.RemoveAt(i)
                        Continue For
                    Else
                        dt.Rows(i)("Allocate Percentage") = xmlnode.InnerText
                    End If

                    xmlnode = docS.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Exterior Species']/value")
                    If xmlnode Is Nothing Then
                        dt.Rows.RemoveAt(i)
                        Continue For
                    Else
                        dt.Rows(i)("Exterior Species") = xmlnode.InnerText
                    End If

                    xmlnode = docS.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Interior Species']/value")
                    If xmlnode Is Nothing Then
                        dt.Rows.RemoveAt(i)
                        Continue For
                    Else
                        dt.Rows(i)("Interior Species") = xmlnode.InnerText
                    End If

                    xmlnode = docS.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Part Length']/value")
                    If xmlnode Is Nothing Then
                        dt.Rows.RemoveAt(i)
                        Continue For
                    Else
                        ' Part Length is parsed with the current culture. Text that does not parse
                        ' throws, and the catch below removes the row.
                        dt.Rows(i)("Part Length") = Double.Parse(xmlnode.InnerText)
                    End If

                    xmlnode = docS.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Tenon Type']/value")
                    If xmlnode Is Nothing Then
                        dt.Rows.RemoveAt(i)
                        Continue For
                    Else
                        dt.Rows(i)("Tenon Type") = xmlnode.InnerText
                    End If

                    xmlnode = docS.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Manufacturing Process']/value")
                    ' Manufacturing Process is the last of the six required values; only rows that
                    ' reach this point with all six filled stay in the table.
                    If xmlnode Is Nothing Then
                        dt.Rows.RemoveAt(i)
                        Continue For
                    Else
                        dt.Rows(i)("Manufacturing Process") = xmlnode.InnerText
                    End If
                Catch ex As Exception
                    'Something doesn't have a valid BOM
                    dt.Rows.RemoveAt(i)
                End Try
            Next

            'Determine the filters
            Dim tolerance As Single = 0.009
            ' The result drops ID and MultiLevelBOM and reorders the remaining columns for
            ' callers.
            columnsList = {"Code", "Description", "Part Length", "Allocate Percentage", "Tenon Type", "Manufacturing Process"}
            ' Both species must match exactly, and the length bound is lowered by the tolerance.
            ' For example, minLength 36 gives a bound of about 35.991, so a part recorded as
            ' 35.995 still qualifies.
            criteria = String.Format(System.Globalization.CultureInfo.InvariantCulture, "[Interior Species] = '{0}' AND [Exterior Species] = '{1}' AND [Part Length] >= {2}", Replace(intSpecies, "'", "''"), Replace(extSpecies, "'", "''"), minLength - tolerance)
            ' Sorting ascending puts the shortest part that satisfies the length bound first.
            sort = "[Part Length] ASC"
            dv = New DataView(dt, criteria, sort, DataViewRowState.CurrentRows)
            Return dv.ToTable("Results", False, columnsList)

        Catch ex As Exception
            ' Errors outside the per-row catch, such as query or filter failures, are rethrown as
            ' the standard PK error for this method.
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)
        End Try
    End Function


    ''' <summary>
    ''' Convenience overload that passes Nothing for the branch codes to the overload that takes
    ''' them, so no branch restriction applies.
    ''' </summary>
    Public Shared Function BOM_GetFinishedPartByWidth(oLibrary As WeltaRia.AVSALibrary, Profile As String, intSpecies As String, extSpecies As String, minLength As Double, minWidth As Double, minThickness As Double) As DataTable
        Return BOM_GetFinishedPartByWidth(oLibrary, Profile, intSpecies, extSpecies, minLength, minWidth, minThickness, Nothing)
    End Function

End Class
