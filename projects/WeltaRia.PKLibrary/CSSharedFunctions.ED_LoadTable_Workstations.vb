' Loads reference data into the shared MilenixExternalDataSets collection, one table per method,
' so later lookups can work from memory rather than the database. Each method either reuses and
' resets the table already held under its name or creates a new one, fills it from SQL or from a
' SharePoint list depending on configuration switches, stamps the caller's stale horizon on it,
' and adds it to the set if it is not already there. The workstation and master-schedule loaders
' also detach and rebuild the relations to the MasterScheduleWorkstations link table, with
' constraint checking turned off while the tables are rebuilt. The SQL-backed tables carry the
' caller's environment prefix in their names, while the SharePoint-backed tables use fixed names.
Imports System.Data.SqlClient


Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Rebuilds the prefixed Workstations table keyed on ID and relinks it as the parent of
    ''' MasterScheduleWorkstations.WorkstationID. If the link table has not been loaded yet, the
    ''' relation is still requested here, and it is requested again when
    ''' ED_LoadTable_MasterScheduleWorkstations runs, so either load order ends with the relation
    ''' re-created.
    ''' </summary>
    Public Shared Sub ED_LoadTable_Workstations(ByVal oLibrary As AVSALibrary, _
                                                ByVal staleHorizon As DateTime, _
                                                ByVal connection As SqlConnection, _
                                                ByVal environmentPrefix As String)
        Dim sqlQuery As String
        Dim da As SqlDataAdapter
        Dim cmd As SqlCommand
        Dim dbData As DataTable
        ' With environmentPrefix "Prod_" this gives the table name "Prod_Workstations" and,
        ' further down, the relation name "Prod_Workstations_MasterScheduleWorkstations"; every
        ' name in this method must use the same prefix or the lookups and relations miss each
        ' other.
        Dim dbDataName = environmentPrefix & "Workstations"
        ' Constraint checks are switched off for the whole rebuild, because while the table is
        ' emptied and refilled the child rows in MasterScheduleWorkstations briefly have no parent
        ' rows.
        MilenixExternalDataSets.EnforceConstraints = False
        If MilenixExternalDataSets.Tables.Contains(dbDataName) Then
            ' The relation is dropped before Reset, because Reset removes the table's columns and
            ' the ID column is held by this relation while it exists.
            ED_RemoveTableRelationships(environmentPrefix & "Workstations_MasterScheduleWorkstations", environmentPrefix & "Workstations", environmentPrefix & "MasterScheduleWorkstations")
            ' Reset strips rows, columns and the primary key but leaves the table in the data set,
            ' so the same object is refilled and other code holding it keeps a valid reference.
            MilenixExternalDataSets.Tables(dbDataName).Reset()
            dbData = MilenixExternalDataSets.Tables(dbDataName)
        Else
            dbData = New DataTable(dbDataName)
        End If
        sqlQuery = String.Empty
        ' The switch chooses between a direct query on the passed connection and a query against
        ' the Milenix_ copy of the table through PKDataAccess; the connection argument is used
        ' only on the first path.
        If Not ED_UseCustomTable_FENMERO() Then
            sqlQuery =
                "SELECT ID, Name, DeptID " &
                "FROM Workstations WS (NOLOCK)"
            cmd = New SqlCommand(sqlQuery, connection)
            da = New SqlDataAdapter(cmd)
            ' Because Reset left the table with no columns, Fill builds the schema from the query
            ' result before adding rows. NOLOCK reads without taking shared locks, so rows from
            ' uncommitted transactions can appear.
            da.Fill(dbData)
        Else
            'Okay to replace this select with any custom sql workstations data fetch
            sqlQuery =
                "SELECT ID, Name, DeptID " &
                "FROM Milenix_Workstations WS"
            ' PKDataAccess returns a whole DataSet; only its first table is used, and a missing
            ' result or an empty set leaves dbData with no columns or rows rather than raising an
            ' error here.
            Dim dataAccess = New PKDataAccess(oLibrary)
            Dim dbSet = dataAccess.ExecuteQuery(sqlQuery)
            If dbSet IsNot Nothing AndAlso dbSet.Tables.Count > 0 Then
                dbData.Merge(dbSet.Tables(0))
            End If
        End If
        ' Reset cleared any earlier key, so on every normal reload the count is zero and the key
        ' is set again. If the fetched rows hold a duplicate ID, assigning the key throws, and so
        ' does a result that lacks an ID column.
        If dbData.PrimaryKey.Count = 0 Then
            dbData.PrimaryKey = {dbData.Columns("ID")}
        End If
        ' The horizon is written on every load, replacing the value stored by the previous load of
        ' this table.
        dbData.ExtendedProperties("StaleHorizon") = staleHorizon
        ' A reused table is already in the set, and adding it a second time would throw, so only a
        ' newly created table is added.
        If Not MilenixExternalDataSets.Tables.Contains(dbDataName) Then
            MilenixExternalDataSets.Tables.Add(dbData)
        End If
        ' Parent ID links to child WorkstationID, and the relation is keyed by the same prefixed
        ' name that ED_RemoveTableRelationships removes at the start of the next reload.
        ED_CreateTableRelationships(environmentPrefix & "Workstations_MasterScheduleWorkstations", environmentPrefix & "Workstations", "ID", environmentPrefix & "MasterScheduleWorkstations", "WorkstationID")
        ' Switching constraints back on validates every constraint in the data set at once, so a
        ' link row whose WorkstationID or MasterScheduleID has no parent fails the load here, not
        ' at the point where it was read.
        MilenixExternalDataSets.EnforceConstraints = True
    End Sub

    ''' <summary>
    ''' Same flow as the Workstations loader, keyed on MasterScheduleID and related to
    ''' MasterScheduleWorkstations.MasterScheduleID under the name
    ''' "&lt;prefix&gt;MasterSchedules_MasterScheduleWorkstations".
    ''' </summary>
    Public Shared Sub ED_LoadTable_MasterSchedules(ByVal oLibrary As AVSALibrary, _
                                                   ByVal staleHorizon As DateTime, _
                                                   ByVal connection As SqlConnection, _
                                                   ByVal environmentPrefix As String)
        Dim sqlQuery As String
        Dim da As SqlDataAdapter
        Dim cmd As SqlCommand
        Dim dbData As DataTable
        Dim dbDataName = environmentPrefix & "MasterSchedules"
        MilenixExternalDataSets.EnforceConstraints = False
        If MilenixExternalDataSets.Tables.Contains(dbDataName) Then
            ' Only the MasterSchedules side of the link is dropped here; the Workstations relation
            ' on the link table stays in place because this reload does not change that table.
            ED_RemoveTableRelationships(environmentPrefix & "MasterSchedules_MasterScheduleWorkstations", environmentPrefix & "MasterSchedules", environmentPrefix & "MasterScheduleWorkstations")
            MilenixExternalDataSets.Tables(dbDataName).Reset()
            dbData = MilenixExternalDataSets.Tables(dbDataName)
        Else
            dbData = New DataTable(dbDataName)
        End If
        sqlQuery = String.Empty
        If Not ED_UseCustomTable_FENMERO() Then
            sqlQuery =
                "SELECT MasterScheduleID, Name, SequenceNumber " &
                "FROM MasterSchedules MS (NOLOCK)"
            cmd = New SqlCommand(sqlQuery, connection)
            da = New SqlDataAdapter(cmd)
            da.Fill(dbData)
        Else
            'Okay to replace this select with any custom sql master schedules data fetch
            sqlQuery =
                "SELECT MasterScheduleID, Name, SequenceNumber " &
                "FROM Milenix_MasterSchedules MS"
            Dim dataAccess = New PKDataAccess(oLibrary)
            Dim dbSet = dataAccess.ExecuteQuery(sqlQuery)
            If dbSet IsNot Nothing AndAlso dbSet.Tables.Count > 0 Then
                dbData.Merge(dbSet.Tables(0))
            End If
        End If
        ' After Reset the key is empty again, so MasterScheduleID becomes the key on every reload,
        ' and duplicate IDs in the fetched data cause an exception at this point.
        If dbData.PrimaryKey.Count = 0 Then
            dbData.PrimaryKey = {dbData.Columns("MasterScheduleID")}
        End If
        dbData.ExtendedProperties("StaleHorizon") = staleHorizon
        If Not MilenixExternalDataSets.Tables.Contains(dbDataName) Then
            MilenixExternalDataSets.Tables.Add(dbData)
        End If
        ED_CreateTableRelationships(environmentPrefix & "MasterSchedules_MasterScheduleWorkstations", environmentPrefix & "MasterSchedules", "MasterScheduleID", environmentPrefix & "MasterScheduleWorkstations", "MasterScheduleID")
        MilenixExternalDataSets.EnforceConstraints = True
    End Sub

    ''' <summary>
    ''' Rebuilds the link table between master schedules and workstations. As the child of both
    ''' relations, it must drop both before its own Reset and re-create both afterwards.
    ''' </summary>
    Public Shared Sub ED_LoadTable_MasterScheduleWorkstations(ByVal oLibrary As AVSALibrary, _
                                                              ByVal staleHorizon As DateTime, _
                                                              ByVal connection As SqlConnection, _
                                                              ByVal environmentPrefix As String)
        Dim sqlQuery As String
        Dim da As SqlDataAdapter
        Dim cmd As SqlCommand
        Dim dbData As DataTable
        Dim dbDataName = environmentPrefix & "MasterScheduleWorkstations"
        MilenixExternalDataSets.EnforceConstraints = False
        ' Both relations that reference this table are removed, since either would keep its
        ' MasterScheduleID or WorkstationID column attached when Reset tries to remove them.
        If MilenixExternalDataSets.Tables.Contains(dbDataName) Then
            ED_RemoveTableRelationships(environmentPrefix & "Workstations_MasterScheduleWorkstations", environmentPrefix & "Workstations", environmentPrefix & "MasterScheduleWorkstations")
            ED_RemoveTableRelationships(environmentPrefix & "MasterSchedules_MasterScheduleWorkstations", environmentPrefix & "MasterSchedules", environmentPrefix & "MasterScheduleWorkstations")
            MilenixExternalDataSets.Tables(dbDataName).Reset()
            dbData = MilenixExternalDataSets.Tables(dbDataName)
        Else
            dbData = New DataTable(dbDataName)
        End If
        sqlQuery = String.Empty
        If Not ED_UseCustomTable_FENMERO() Then
            sqlQuery =
                "SELECT MasterScheduleID, WorkstationID " &
                "FROM MasterScheduleWorkstations MSW (NOLOCK)"
            cmd = New SqlCommand(sqlQuery, connection)
            da = New SqlDataAdapter(cmd)
            da.Fill(dbData)
        Else
            'Okay to replace this select with a custom query if the custom tables has different column requirements
            sqlQuery =
                "SELECT MasterScheduleID, WorkstationID " &
                "FROM Milenix_MasterScheduleWorkstations MSW"
            Dim dataAccess = New PKDataAccess(oLibrary)
            Dim dbSet = dataAccess.ExecuteQuery(sqlQuery)
            If dbSet IsNot Nothing AndAlso dbSet.Tables.Count > 0 Then
                dbData.Merge(dbSet.Tables(0))
            End If
        End If
        ' The key is the pair of columns, so rows (1, 5) and (1, 6) are both accepted, while a
        ' second (1, 5) in the fetched data makes this assignment throw.
        If dbData.PrimaryKey.Count = 0 Then
            dbData.PrimaryKey = {dbData.Columns("MasterScheduleID"), dbData.Columns("WorkstationID")}
        End If
        dbData.ExtendedProperties("StaleHorizon") = staleHorizon
        If Not MilenixExternalDataSets.Tables.Contains(dbDataName) Then
            MilenixExternalDataSets.Tables.Add(dbData)
        End If
        ' These are the same relation names and columns used by the parent loaders, so whichever
        ' of the three loaders runs last leaves both relations in place.
        ED_CreateTableRelationships(environmentPrefix & "Workstations_MasterScheduleWorkstations", environmentPrefix & "Workstations", "ID", environmentPrefix & "MasterScheduleWorkstations", "WorkstationID")
        ED_CreateTableRelationships(environmentPrefix & "MasterSchedules_MasterScheduleWorkstations", environmentPrefix & "MasterSchedules", "MasterScheduleID", environmentPrefix & "MasterScheduleWorkstations", "MasterScheduleID")
        MilenixExternalDataSets.EnforceConstraints = True
    End Sub

    ''' <summary>
    ''' Loads the prefixed Departments table keyed on DepartmentID. It has no relations, so it does
    ''' not remove relations or change EnforceConstraints before calling Reset.
    ''' </summary>
    Public Shared Sub ED_LoadTable_Departments(ByVal oLibrary As AVSALibrary, _
                                               ByVal staleHorizon As DateTime, _
                                               ByVal connection As SqlConnection, _
                                               ByVal environmentPrefix As String)
        Dim sqlQuery As String
        Dim da As SqlDataAdapter
        Dim cmd As SqlCommand
        Dim dbData As DataTable
        Dim dbDataName = environmentPrefix & "Departments"
        ' Nothing in this file links to Departments, so the table can be reset directly.
        If MilenixExternalDataSets.Tables.Contains(dbDataName) Then
            MilenixExternalDataSets.Tables(dbDataName).Reset()
            dbData = MilenixExternalDataSets.Tables(dbDataName)
        Else
            dbData = New DataTable(dbDataName)
        End If
        sqlQuery = String.Empty
        If Not ED_UseCustomTable_FENMERO() Then
            sqlQuery =
                "SELECT DepartmentID, BranchID, Name " &
                "FROM Departments D (NOLOCK)"
            cmd = New SqlCommand(sqlQuery, connection)
            da = New SqlDataAdapter(cmd)
            da.Fill(dbData)
        Else
            'Okay to replace this select with any custom sql departments data fetch
            sqlQuery =
                "SELECT DepartmentID, BranchID, Name " &
                "FROM Milenix_Departments D"
            Dim dataAccess = New PKDataAccess(oLibrary)
            Dim dbSet = dataAccess.ExecuteQuery(sqlQuery)
            If dbSet IsNot Nothing AndAlso dbSet.Tables.Count > 0 Then
                dbData.Merge(dbSet.Tables(0))
            End If
        End If
        ' DepartmentID alone is the key; repeated IDs from either source throw when the key is
        ' assigned.
        If dbData.PrimaryKey.Count = 0 Then
            dbData.PrimaryKey = {dbData.Columns("DepartmentID")}
        End If
        dbData.ExtendedProperties("StaleHorizon") = staleHorizon
        If Not MilenixExternalDataSets.Tables.Contains(dbDataName) Then
            MilenixExternalDataSets.Tables.Add(dbData)
        End If
    End Sub

    ''' <summary>
    ''' Loads vendor part locations for the given prefix. Unlike the other SQL loaders it has no
    ''' configuration switch: it always reads the Milenix_ table through PKDataAccess, and the
    ''' connection argument is not used.
    ''' </summary>
    Public Shared Sub ED_LoadTable_VendorPartLocations(ByVal oLibrary As AVSALibrary, _
                                                       ByVal staleHorizon As DateTime, _
                                                       ByVal connection As SqlConnection, _
                                                       ByVal environmentPrefix As String)
        Dim sqlQuery As String
        Dim dbData As DataTable
        Dim dbDataName = environmentPrefix & "VendorPartLocations"
        If MilenixExternalDataSets.Tables.Contains(dbDataName) Then
            MilenixExternalDataSets.Tables(dbDataName).Reset()
            dbData = MilenixExternalDataSets.Tables(dbDataName)
        Else
            dbData = New DataTable(dbDataName)
        End If
        sqlQuery = String.Empty
        ' The query always targets the Milenix_ table, whatever the custom-table setting returns.
        sqlQuery =
            "SELECT ItemMasterID, BranchID, VendorID, BaseCost, WarehouseID " &
            "FROM Milenix_VendorPartLocations VPL"
        Dim dataAccess = New PKDataAccess(oLibrary)
        Dim dbSet = dataAccess.ExecuteQuery(sqlQuery)
        If dbSet IsNot Nothing AndAlso dbSet.Tables.Count > 0 Then
            dbData.Merge(dbSet.Tables(0))
        End If
        ' BaseCost is the only fetched column left out of the key, so one price is allowed per
        ' item, branch, vendor and warehouse combination, and a second row for the same
        ' combination throws here.
        If dbData.PrimaryKey.Count = 0 Then
            dbData.PrimaryKey = {dbData.Columns("ItemMasterID"), dbData.Columns("BranchID"), dbData.Columns("VendorID"), dbData.Columns("WarehouseID")}
        End If
        dbData.ExtendedProperties("StaleHorizon") = staleHorizon
        If Not MilenixExternalDataSets.Tables.Contains(dbDataName) Then
            MilenixExternalDataSets.Tables.Add(dbData)
        End If
    End Sub

    ''' <summary>
    ''' Loads finished part templates either from a configured SharePoint list or from a SQL copy of
    ''' that list, under a fixed table name with no prefix, no primary key and no relations.
    ''' </summary>
    Public Shared Sub ED_LoadTable_FinishedPartTemplates(ByVal oLibrary As AVSALibrary, _
                                                       ByVal staleHorizon As DateTime)
        Dim sqlQuery As String
        Dim dbData As DataTable
        ' This name is used unchanged for every environment, so loads for different prefixes share
        ' and overwrite the same table.
        Dim BaseName = "FinishedPartTemplates"
        Dim siteURL = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_SharePointSite)
        ' A setting that is not configured becomes an empty string, so the SharePoint reader
        ' always receives a string for the fields to ignore, never Nothing.
        Dim fields = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_FieldsToIgnoreForFinishedPartTemplates)
        If fields Is Nothing Then fields = ""
        Dim listGUID = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_FinishedPartTemplatesSharePoint)
        If MilenixExternalDataSets.Tables.Contains(BaseName) Then
            MilenixExternalDataSets.Tables(BaseName).Reset()
            dbData = MilenixExternalDataSets.Tables(BaseName)
        Else
            ' A new table is created without a name and is named only after it is filled.
            dbData = New DataTable
        End If
        ' The site URL, list GUID and ignore list are read above even when this switch selects the
        ' SQL path, where they go unused.
        If Not ED_UseCustomTable_SharePoint() Then
            ED_GetSharePointListToTable(siteURL, fields, listGUID, dbData)
        Else
            ' Each alias renames a compact column to a spaced, readable name, for example RunTime
            ' to "Run Time (Feet per Minute)". Code that reads this table by column name depends
            ' on these exact aliases, so changing one renames the column for every consumer.
            sqlQuery =
                "SELECT [FinishedPartProfile] AS [Finished Part Profile], [PartType] AS [Part Type], [ManufacturingProcess] AS [Manufacturing Process], [TemplateName] AS [Template Name], [PrimaryMoulder] AS [Primary Moulder], [AlternateMoulders] AS [Alternate Moulders], [RunTime] AS [Run Time (Feet per Minute)], [CutstockTemplate] AS [Cutstock Template], [MoulderInstructions] AS [Moulder Instructions], [TenonerInstructions] AS [Tenoner Instructions], [TenonBeforeMould] AS [Tenon Before Mould], [Resaw], [OverallCutstockThickness] AS [Overall Cutstock Thickness], [OverallCutstockWidth] AS [Overall Cutstock Width], [LeadtimeCutting] AS [Leadtime Cutting], [SpeciesOrientation] AS [Species Orientation], [CutstockWidthAddon] AS [Cutstock Width Addon], [MaxPartWidth] AS [Max Part Width], [NoTenon] AS [No Tenon], [PrimaryTenoner] AS [Primary Tenoner], [SubstituteSpecies] AS [Substitute Species], [LegacyProfileNumber] AS [Legacy Profile Number], [MouldAsBLANK] AS [Mould As BLANK], [BlankProfile] AS [Blank Profile], [BlankCNC] AS [Blank CNC], [SeparateByOrientation] AS [Separate by Orientation], [BlankCutstockTemplate] AS [Blank Cutstock Template], [Primed], [Treated], [Visibility], [PairOnTenoner] AS [Pair On Tenoner], [MaximumLength] AS [Maximum Length], [MaximumGrade] AS [Maximum Grade] " &
                "FROM Milenix_SP_WoodParts_FinishedPartTemplates FPT"
            Dim dataAccess = New PKDataAccess(oLibrary)
            Dim dbSet = dataAccess.ExecuteQuery(sqlQuery)
            If dbSet IsNot Nothing AndAlso dbSet.Tables.Count > 0 Then
                dbData.Merge(dbSet.Tables(0))
            End If
        End If
        ' The name is set after filling, which both names a new table and keeps a reused one under
        ' the key that the Contains checks use.
        dbData.TableName = BaseName
        dbData.ExtendedProperties("StaleHorizon") = staleHorizon
        If Not MilenixExternalDataSets.Tables.Contains(BaseName) Then
            MilenixExternalDataSets.Tables.Add(dbData)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the finished part templates loader, using the special-order-hardware site, list
    ''' and ignore-list settings and a fixed table name "SpecialOrderHardware".
    ''' </summary>
    Public Shared Sub ED_LoadTable_SpecialOrderHardware(ByVal oLibrary As AVSALibrary, _
                                                       ByVal staleHorizon As DateTime)
        Dim sqlQuery As String
        Dim dbData As DataTable
        Dim BaseName = "SpecialOrderHardware"
        Dim siteURL = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_SpecialOrderHardwareSharePointSite)
        Dim fields = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_FieldsToIgnoreForSpecialOrderHardware)
        If fields Is Nothing Then fields = ""
        Dim listGUID = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_SpecialOrderHardwareSharePoint)
        If MilenixExternalDataSets.Tables.Contains(BaseName) Then
            MilenixExternalDataSets.Tables(BaseName).Reset()
            dbData = MilenixExternalDataSets.Tables(BaseName)
        Else
            dbData = New DataTable
        End If
        If Not ED_UseCustomTable_SharePoint() Then
            ED_GetSharePointListToTable(siteURL, fields, listGUID, dbData)
        Else
            ' The aliases reproduce labels such as "Part Lookup (IT use Only)" exactly, including
            ' their spacing and capitals, because consumers look up columns by these strings.
            sqlQuery =
                "SELECT [PartLookup] AS [Part Lookup (IT use Only)], [FamilyID] AS [Family ID (IT use Only)], [Vendor], [ObsoleteDate] AS [Obsolete Date], [VendorPartNumber] AS [Vendor Part Number], [VendorPartDescription] AS [Vendor Part Description], [Price], [VendorLeadTime] AS [Vendor Lead Time] " &
                "FROM Milenix_SP_Purchasing_SpecialOrderHardware SOH"
            Dim dataAccess = New PKDataAccess(oLibrary)
            Dim dbSet = dataAccess.ExecuteQuery(sqlQuery)
            If dbSet IsNot Nothing AndAlso dbSet.Tables.Count > 0 Then
                dbData.Merge(dbSet.Tables(0))
            End If
        End If
        dbData.TableName = BaseName
        dbData.ExtendedProperties("StaleHorizon") = staleHorizon
        If Not MilenixExternalDataSets.Tables.Contains(BaseName) Then
            MilenixExternalDataSets.Tables.Add(dbData)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the other SharePoint loaders, for the cutstock template parts list, under the
    ''' fixed name "CutstockTemplateParts".
    ''' </summary>
    Public Shared Sub ED_LoadTable_CutstockTemplateParts(ByVal oLibrary As AVSALibrary, _
                                                       ByVal staleHorizon As DateTime)
        Dim sqlQuery As String
        Dim dbData As DataTable
        Dim BaseName = "CutstockTemplateParts"
        Dim siteURL = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_CutstockTemplatePartsSharePointSite)
        Dim fields = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_FieldsToIgnoreForCutstockTemplateParts)
        If fields Is Nothing Then fields = ""
        Dim listGUID = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_CutstockTemplatePartsSharePoint)
        If MilenixExternalDataSets.Tables.Contains(BaseName) Then
            MilenixExternalDataSets.Tables(BaseName).Reset()
            dbData = MilenixExternalDataSets.Tables(BaseName)
        Else
            dbData = New DataTable
        End If
        If Not ED_UseCustomTable_SharePoint() Then
            ED_GetSharePointListToTable(siteURL, fields, listGUID, dbData)
        Else
            ' The alias "[Tongue & Groove]" puts a space on each side of the ampersand, while the
            ' stored column name does not, so the column appears to consumers under the spaced
            ' form.
            sqlQuery =
                "SELECT [CutstockType] AS [Cutstock Type], [CutstockWidth] AS [Cutstock Width], [Quantity], [ResawInCutting] AS [Resaw in Cutting], [CutstockProfile] AS [Cutstock Profile], [CutstockThickness] AS [Cutstock Thickness], [CutstockGrade] AS [Cutstock Grade], [SpeciesOrientation] AS [Species Orientation], [CutstockTemplate] AS [Cutstock Template], [CutstockClass] AS [Cutstock Class], [Tongue&Groove] AS [Tongue & Groove]" &
                "FROM Milenix_SP_WoodParts_CutstockTemplateParts CTP"
            Dim dataAccess = New PKDataAccess(oLibrary)
            Dim dbSet = dataAccess.ExecuteQuery(sqlQuery)
            If dbSet IsNot Nothing AndAlso dbSet.Tables.Count > 0 Then
                dbData.Merge(dbSet.Tables(0))
            End If
        End If
        dbData.TableName = BaseName
        dbData.ExtendedProperties("StaleHorizon") = staleHorizon
        If Not MilenixExternalDataSets.Tables.Contains(BaseName) Then
            MilenixExternalDataSets.Tables.Add(dbData)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the other SharePoint loaders, for cutstock template instructions, under the
    ''' fixed name "CutstockTemplateInstructions". No key is set, so rows that repeat a template and
    ''' sequence are kept.
    ''' </summary>
    Public Shared Sub ED_LoadTable_CutstockTemplateInstructions(ByVal oLibrary As AVSALibrary, _
                                                       ByVal staleHorizon As DateTime)
        Dim sqlQuery As String
        Dim dbData As DataTable
        Dim BaseName = "CutstockTemplateInstructions"
        Dim siteURL = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_CutstockTemplateInstructionsSharePointSite)
        Dim fields = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_FieldsToIgnoreForCutstockTemplateInstructions)
        If fields Is Nothing Then fields = ""
        Dim listGUID = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_CutstockTemplateInstructionsSharePoint)
        If MilenixExternalDataSets.Tables.Contains(BaseName) Then
            MilenixExternalDataSets.Tables(BaseName).Reset()
            dbData = MilenixExternalDataSets.Tables(BaseName)
        Else
            dbData = New DataTable
        End If
        If Not ED_UseCustomTable_SharePoint() Then
            ED_GetSharePointListToTable(siteURL, fields, listGUID, dbData)
        Else
            ' Instruction Sequence is fetched as a column, but no ORDER BY is given, so row order
            ' in the table is whatever the source returns.
            sqlQuery =
                "SELECT [CutstockTemplate] AS [Cutstock Template], [InstructionSequence] AS [Instruction Sequence], [Instruction] " &
                "FROM Milenix_SP_WoodParts_CutstockTemplateInstructions WPCTI"
            Dim dataAccess = New PKDataAccess(oLibrary)
            Dim dbSet = dataAccess.ExecuteQuery(sqlQuery)
            If dbSet IsNot Nothing AndAlso dbSet.Tables.Count > 0 Then
                dbData.Merge(dbSet.Tables(0))
            End If
        End If
        dbData.TableName = BaseName
        dbData.ExtendedProperties("StaleHorizon") = staleHorizon
        If Not MilenixExternalDataSets.Tables.Contains(BaseName) Then
            MilenixExternalDataSets.Tables.Add(dbData)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the other SharePoint loaders, for extrusion templates, under the fixed name
    ''' "MilenixExtrusionTemplates".
    ''' </summary>
    Public Shared Sub ED_LoadTable_MilenixExtrusionTemplates(ByVal oLibrary As AVSALibrary, _
                                                           ByVal staleHorizon As DateTime)
        Dim sqlQuery As String
        Dim dbData As DataTable
        Dim BaseName = "MilenixExtrusionTemplates"
        Dim siteURL = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_MilenixExtrusionTemplatesSharePointSite)
        Dim fields = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_FieldsToIgnoreForMilenixExtrusionTemplates)
        If fields Is Nothing Then fields = ""
        Dim listGUID = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_MilenixExtrusionTemplatesSharePoint)
        If MilenixExternalDataSets.Tables.Contains(BaseName) Then
            MilenixExternalDataSets.Tables(BaseName).Reset()
            dbData = MilenixExternalDataSets.Tables(BaseName)
        Else
            dbData = New DataTable
        End If
        If Not ED_UseCustomTable_SharePoint() Then
            ED_GetSharePointListToTable(siteURL, fields, listGUID, dbData)
        Else
            ' Several aliases add hyphens or change words, such as PaintCostCustom to "Paint
            ' Cost-Custom Kynar" and VendorAvailableLengths to "Vendor Available Length(s)". A
            ' consumer must use the alias, not the stored column name.
            sqlQuery =
                "SELECT [Profile], [ProfileDescription] AS [Profile Description], [DieType] AS [Die Type], [DieNumber] AS [Die Number], [PoundsPerFoot] AS [Pounds Per Foot], [PreferredMillVendor] AS [Preferred Mill Vendor], [VendorAvailableLengths] AS [Vendor Available Length(s)], [CutToLengthVendor] AS [Cut To Length Vendor], [CutToLengthIfAnodized] AS [Cut To Length If Anodized], [PickLocation] AS [Pick Location], [PreferredPaintVendor] AS [Preferred Paint Vendor], [PaintExposure] AS [Paint Exposure], [MinimumPaintedRadius] AS [Minimum Painted Radius], [PaintCostKynar] AS [Paint Cost-Kynar], [PaintCostEpoxyPrimer] AS [Paint Cost-Epoxy Primer], [PaintCostPowder] AS [Paint Cost-Powder], [PaintCostCustom] AS [Paint Cost-Custom Kynar], [PreferredAnodizeVendor] AS [Preferred Anodize Vendor], [AnodizedExposure] AS [Anodized Exposure], [AnodizeCostClear] AS [Anodize Cost-Clear], [AnodizeCostChampagne] AS [Anodize Cost-Champagne], [AnodizeCostLightBronze] AS [Anodize Cost-Light Bronze], [AnodizeCostMediumBronze] AS [Anodize Cost-Medium Bronze], [AnodizeCostDarkBronze] AS [Anodize Cost-Dark Bronze], [AnodizeCostBlack] AS [Anodize Cost-Black], [AnodizeCostAuburn] AS [Anodize Cost-Auburn], [PreferredMicaVendor] AS [Preferred Mica Vendor], [MicaCost] AS [Mica Cost], [MicaCustomCost] AS [Mica Custom Cost], [MicaCustomWithTwoCoatsPrimerCost] AS [Mica Custom With Two Coats Primer Cost], [Spread], [FabricationCharge] AS [Fabrication Charge], [FlatCharge] AS [Flat Charge], [DepartmentContact] AS [Department Contact], [Destination], [PartType] AS [Part Type], [UseLinkedParts] AS [Use Linked Parts], [UseTenonType] AS [Use Tenon Type], [DefaultAllocationMethod] AS [Default Allocation Method], [MaterialType] AS [Material Type], [Fabricated] AS [Fabricated], [MilenixOwned] AS [Milenix Owned], [DefaultCuttingMachine] AS [Default Cutting Machine] " &
                "FROM Milenix_SP_MilenixExtrusionTemplates KET"
            Dim dataAccess = New PKDataAccess(oLibrary)
            Dim dbSet = dataAccess.ExecuteQuery(sqlQuery)
            If dbSet IsNot Nothing AndAlso dbSet.Tables.Count > 0 Then
                dbData.Merge(dbSet.Tables(0))
            End If
        End If
        dbData.TableName = BaseName
        dbData.ExtendedProperties("StaleHorizon") = staleHorizon
        If Not MilenixExternalDataSets.Tables.Contains(BaseName) Then
            MilenixExternalDataSets.Tables.Add(dbData)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the other SharePoint loaders, for extrusion mill parts, under the fixed name
    ''' "MilenixExtrusionMillParts".
    ''' </summary>
    Public Shared Sub ED_LoadTable_MilenixExtrusionMillParts(ByVal oLibrary As AVSALibrary, _
                                                           ByVal staleHorizon As DateTime)
        Dim sqlQuery As String
        Dim dbData As DataTable
        Dim BaseName = "MilenixExtrusionMillParts"
        Dim siteURL = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_MilenixExtrusionMillPartsSharePointSite)
        Dim fields = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_FieldsToIgnoreForMilenixExtrusionMillParts)
        If fields Is Nothing Then fields = ""
        Dim listGUID = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VSA_VA_MilenixExtrusionMillPartsSharePoint)
        If MilenixExternalDataSets.Tables.Contains(BaseName) Then
            MilenixExternalDataSets.Tables(BaseName).Reset()
            dbData = MilenixExternalDataSets.Tables(BaseName)
        Else
            dbData = New DataTable
        End If
        If Not ED_UseCustomTable_SharePoint() Then
            ED_GetSharePointListToTable(siteURL, fields, listGUID, dbData)
        Else
            ' The alias here is the singular "Vendor Available Length", while the templates table
            ' uses "Vendor Available Length(s)", so code reading both tables cannot share one
            ' column name.
            sqlQuery =
                "SELECT [Profile], [ProfileDescription] AS [Profile Description], [VendorAvailableLength] AS [Vendor Available Length], [PreferredMillVendor] AS [Preferred Mill Vendor], [PartNumber] AS [Part Number] " &
                "FROM Milenix_SP_MilenixExtrusionMillParts KEMP"
            Dim dataAccess = New PKDataAccess(oLibrary)
            Dim dbSet = dataAccess.ExecuteQuery(sqlQuery)
            If dbSet IsNot Nothing AndAlso dbSet.Tables.Count > 0 Then
                dbData.Merge(dbSet.Tables(0))
            End If
        End If
        ' As in the other SharePoint loaders, the name is applied after the fill and before the
        ' Contains check, which the check needs to find the table under this name.
        dbData.TableName = BaseName
        dbData.ExtendedProperties("StaleHorizon") = staleHorizon
        If Not MilenixExternalDataSets.Tables.Contains(BaseName) Then
            MilenixExternalDataSets.Tables.Add(dbData)
        End If
    End Sub

End Class
