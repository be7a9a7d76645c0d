Imports System.IO
Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization
Imports System.Text.Encoding


Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Table to field mappings for external data
    ''' </summary>
    ''' <remarks>
    ''' Key is SharePoint field name, value is corresponding column name
    ''' </remarks>
    Private Shared ED_TableMapping As Dictionary(Of String, String)

    ''' <summary>
    ''' Table to field types mapping for external data
    ''' </summary>
    ''' <remarks>
    ''' Key is SharePoint field name, value is corresponding field type
    ''' </remarks>
    Private Shared ED_FieldTypes As Dictionary(Of String, String)

#Region "Loops Through Tables and removes stale data. For each table it calls the Load function appropriate for that table."
    ''' <summary>
    ''' ED_RefreshExternalData loops through the tables and, if any table is stale or missing, reloads all of them
    ''' with a new stale horizon at the next 30 minute mark
    ''' </summary>
    ''' <param name="oLibrary"></param>
    ''' <param name="tableNames"></param>
    ''' <remarks>
    ''' Calls to: ED_LoadTableByName, ED_SetAllTablesToStale
    '''  Table.ExtendedProperties("StaleHorizon")
    ''' </remarks>
    Private Shared Sub ED_RefreshExternalData(ByVal oLibrary As AVSALibrary, ByVal tableNames() As String, ByVal connection As SqlClient.SqlConnection, ByVal environmentPrefix As String)

        ' The stale check and the reload run under one lock, so a second caller waits and then
        ' finds the tables already fresh instead of reloading them again.
        SyncLock ED_RefreshExternalDataLocker

            '****Get a list of tables that need updated****

            'This blob basically says, any time there is a request for one of our table based on our business rules we need to refresh all the tables
            'based on logic that spans databases or has hidden dependencies.  Armed with these understandings we start by adding additional tables to
            'the list of tables that need to be refreshed.
            If tableNames.Contains("ItemMasters") Or tableNames.Contains("AssociatedItemMasters") Or tableNames.Contains("ItemGroups") Or tableNames.Contains("ItemLocations") Or tableNames.Contains("Branches") Then
                ' *** (Select_Query_PK.1096) the list of tables that cause a call to ED_RefreshExternalData when added to a scan in the Station Module calls
                '                 GroupingLogic_CreateNewItemGroup and assigns an order to the new piece before ItemGroups get stale has been added/modified in
                '                 this if condition.

                ' *** (Select_Query_PK.1484) The set of tables that causes a call to ED_RefreshExternalData has been modified again to properly account
                '                 for change in availabilty of parts when adding AssociatedItemMasters. These are updated separately from ItemMasters, and 
                '                 (Select_Query_PK.1597) accessor code from ItemGroups is called when the table is not stale which assumes that
                '                 group availability in ED_GetActivePartGroupsForCombo includes associated items that may be 
                '                 newly added.

                If Not tableNames.Contains("ItemMasters") Then
                    ' ReDim Preserve copies the array into a new one that is one element larger
                    ' and assigns it to this ByVal parameter. The caller's array keeps its
                    ' original contents.
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "ItemMasters"
                End If
                If Not tableNames.Contains("AssociatedItemMasters") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "AssociatedItemMasters"
                End If
                If Not tableNames.Contains("ItemGroups") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "ItemGroups"
                End If
                If Not tableNames.Contains("ItemLocations") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "ItemLocations"
                End If
                If Not tableNames.Contains("Branches") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "Branches"
                End If
            End If

            If tableNames.Contains("Workstations") Or tableNames.Contains("MasterSchedules") Or tableNames.Contains("MasterScheduleWorkstations") Then
                If Not tableNames.Contains("Workstations") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "Workstations"
                End If
                If Not tableNames.Contains("MasterSchedules") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "MasterSchedules"
                End If
                If Not tableNames.Contains("MasterScheduleWorkstations") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "MasterScheduleWorkstations"
                End If
            End If

            ' *** (Select_Query_PK.1096) the list of tables that cause a call to ED_RefreshExternalData when added to a scan in the Station Module calls
            '                 GroupingLogic_CreateNewItemGroup and assigns an order to the new piece before ItemGroups get stale has been added/modified in
            '                 this if condition.
            '                 also updated as in the previous condition block.

            If tableNames.Contains("ItemMasters") Or tableNames.Contains("AssociatedItemMasters") Or tableNames.Contains("ItemGroups") Or tableNames.Contains("ItemLocations") Or tableNames.Contains("WoodPartsProfilesJointedToSize") Or tableNames.Contains("Branches") Or tableNames.Contains("Departments") Or tableNames.Contains("Workstations") Or _
            tableNames.Contains("MasterSchedules") Or tableNames.Contains("MasterScheduleWorkstations") Then
                ' Any table in either group above also triggers this block, so a request for one
                ' member reloads all ten tables. Tables load in array order, caller's names first.
                ' For example, a request for Workstations alone loads Workstations,
                ' MasterSchedules, MasterScheduleWorkstations, ItemMasters, AssociatedItemMasters,
                ' ItemGroups, ItemLocations, Branches, WoodPartsProfilesJointedToSize and
                ' Departments.
                If Not tableNames.Contains("ItemMasters") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "ItemMasters"
                End If
                If Not tableNames.Contains("AssociatedItemMasters") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "AssociatedItemMasters"
                End If
                If Not tableNames.Contains("ItemGroups") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "ItemGroups"
                End If
                If Not tableNames.Contains("ItemLocations") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "ItemLocations"
                End If
                If Not tableNames.Contains("Branches") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "Branches"
                End If
                If Not tableNames.Contains("WoodPartsProfilesJointedToSize") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "WoodPartsProfilesJointedToSize"
                End If
                If Not tableNames.Contains("Departments") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "Departments"
                End If
                If Not tableNames.Contains("Workstations") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "Workstations"
                End If
                If Not tableNames.Contains("MasterSchedules") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "MasterSchedules"
                End If
                If Not tableNames.Contains("MasterScheduleWorkstations") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "MasterScheduleWorkstations"
                End If
            End If

            If tableNames.Contains("MilenixExtrusionTemplates") Or tableNames.Contains("MilenixExtrusionMillParts") Then
                If Not tableNames.Contains("MilenixExtrusionTemplates") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "MilenixExtrusionTemplates"
                End If
                If Not tableNames.Contains("MilenixExtrusionMillParts") Then
                    ReDim Preserve tableNames(UBound(tableNames) + 1)
                    tableNames(UBound(tableNames)) = "MilenixExtrusionMillParts"
                End If
            End If


            'For each table in the list we check to make sure it has not gone stale and confirm that the table exists
            'if either check fails a refresh is needed
            Dim refreshIsNeeded As Boolean
            ' The time is captured once so that every table is judged against the same instant.
            Dim timeNow As DateTime = Now
            refreshIsNeeded = False
            For Each tableName As String In tableNames
                ' Tables are stored under the environment prefix plus the table name. A missing
                ' table counts as stale.
                If MilenixExternalDataSets.Tables.Contains(environmentPrefix + tableName) Then
                    If MilenixExternalDataSets.Tables(environmentPrefix + tableName).ExtendedProperties("StaleHorizon") < timeNow Then
                        refreshIsNeeded = True
                    End If
                Else
                    refreshIsNeeded = True
                End If
            Next

            'If refresh is needed for any table, the contact point is locked and all listed tables are reloaded
            If refreshIsNeeded Then
                'Get exclusive lock on MilenixExternalDataSets
                ED_ReadWriteLock.AcquireWriterLock(-1)
                Dim newHorizon As DateTime
                Try
                    ' One horizon is computed for the whole pass, so every table loaded here
                    ' carries the same StaleHorizon. ED_CreateTableRelationships only links tables
                    ' whose horizons are equal, so loading tables under different horizons would
                    ' stop their relations from being built.
                    newHorizon = ED_Next30MinDateTime()
                    For Each tableName As String In tableNames
                        ED_LoadTableByName(oLibrary, tableName, newHorizon, connection, environmentPrefix)
                    Next
                Catch ex As Exception
                    'Try the refresh a few times..  Set up 3 tries,
                    ' If want to only do one try, or skip this type of retry set retryCount to 0
                    Dim _retryCount As Integer = 2
                    ' The custom table modes get no retries and fail on the first error.
                    If (ED_UseCustomTable_FENMERO() Or ED_UseCustomTable_SharePoint()) Then _retryCount = 0
                    ' This interval is in milliseconds, so 30000 is 30 seconds between attempts.
                    Dim retryInterval As Integer = 30000
                    Dim i As Integer
                    'Except that we need an escape if the statis horizon is not going to update
                    For i = 1 To _retryCount
                        Try
                            ' This sleep happens while both the SyncLock and the writer lock are
                            ' held, so readers wait for the whole retry sequence. With two retries
                            ' that is at least 60 seconds of sleeping.
                            System.Threading.Thread.Sleep(retryInterval)
                            ' Every table in the DataSet is marked stale, not only the listed
                            ' ones. A table left half loaded by the failed attempt is then
                            ' reloaded on the next request rather than served until its old
                            ' horizon.
                            ED_SetAllTablesToStale()
                            ' A new horizon is taken because at least 30 seconds have passed since
                            ' the first attempt.
                            Dim newHorizon2 As DateTime = ED_Next30MinDateTime()
                            For Each tableName As String In tableNames
                                ED_LoadTableByName(oLibrary, tableName, newHorizon2, connection, environmentPrefix)
                            Next
                            Exit For    'The retries worked, we are done
                        Catch retryEx As Exception
                            ' Failures on earlier retries are swallowed, and only the last one is
                            ' rethrown. When retries are configured, the first exception ex is
                            ' never reported.
                            If (i = _retryCount) Then
                                'If Not continuing we do need to undo the damage done by removing existing entries
                                ED_SetAllTablesToStale()
                                ' Leaving the tables stale before throwing makes the next call try
                                ' the load again.
                                Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod(), retryEx)
                            End If
                        End Try
                    Next
                    ' With a retry count of 0 the For loop body never runs, so the original
                    ' exception is wrapped and thrown here. After a successful retry the count is
                    ' 2 and this line does not throw.
                    If _retryCount <= 0 Then Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod(), ex)
                Finally
                    'Always release/open the contact point
                    ED_ReadWriteLock.ReleaseWriterLock()
                End Try
            End If

        End SyncLock

    End Sub


#Region "Called From ED_RefreshExternalData"

    ''' <summary>
    ''' Chooses specific table load function based on table name
    ''' </summary>
    ''' <param name="oLibrary">vendor specific database library</param>
    ''' <param name="tableName">name of table to be loaded</param>
    ''' <remarks>
    ''' Called from: ED_RefreshExternalData
    ''' Calls to: ED_LoadTable_CutstockTemplateParts, ED_LoadTable_FinishedPartTemplates,
    '''    ED_LoadTable_WoodPartsProfiles, ED_LoadTable_ItemMasters, ED_LoadTable_PurchaseDescriptions
    '''    ED_LoadTable_Branches 
    ''' </remarks>
    Private Shared Sub ED_LoadTableByName(ByVal oLibrary As AVSALibrary, ByVal tableName As String, ByVal staleHorizon As DateTime, ByVal connection As SqlClient.SqlConnection, ByVal environmentPrefix As String)
        'Choose the method to create the temp table from the tableName
        Select Case tableName
            ' A table name with no matching Case is skipped without error, and no table is loaded
            ' for it.
            Case "CutstockTemplateParts"
                ED_LoadTable_CutstockTemplateParts(oLibrary, staleHorizon)
            Case "FinishedPartTemplates"
                ED_LoadTable_FinishedPartTemplates(oLibrary, staleHorizon)
            Case "ItemGroups"
                ED_LoadTable_ItemGroups(oLibrary, staleHorizon, connection, environmentPrefix)
            Case "ItemMasters"
                ED_LoadTable_ItemMasters(oLibrary, staleHorizon, connection, environmentPrefix)
            Case "AssociatedItemMasters"
                ED_LoadTable_AssociatedItemMasters(oLibrary, staleHorizon, connection, environmentPrefix)
            Case "ItemLocations"
                ED_LoadTable_ItemLocations(oLibrary, staleHorizon, connection, environmentPrefix)
            Case "Branches"
                ED_LoadTable_Branches(oLibrary, staleHorizon, connection, environmentPrefix)
            Case "MilenixExtrusionMillParts"
                ED_LoadTable_MilenixExtrusionMillParts(oLibrary, staleHorizon)
            Case "MilenixExtrusionTemplates"
                ED_LoadTable_MilenixExtrusionTemplates(oLibrary, staleHorizon)
            Case "PurchaseDescriptions"
                ED_LoadTable_PurchaseDescriptions(oLibrary, staleHorizon, connection, environmentPrefix)
            Case "SpecialOrderHardware"
                ED_LoadTable_SpecialOrderHardware(oLibrary, staleHorizon)
            Case "WoodPartsProfiles"
                ED_LoadTable_WoodPartsProfiles(oLibrary, staleHorizon)
            Case "WoodPartsProfilesJointedToSize"
                ED_LoadTable_WoodPartsProfilesJointedToSize(oLibrary, staleHorizon)
            Case "WarehousePicklistProfiles"
                ED_LoadTable_WarehousePicklistProfiles(oLibrary, staleHorizon)
            Case "WoodPartsRadiusTemplates"
                ED_LoadTable_WoodPartsRadiusTemplates(oLibrary, staleHorizon)
            Case "Workstations"
                ED_LoadTable_Workstations(oLibrary, staleHorizon, connection, environmentPrefix)
            Case "MasterSchedules"
                ED_LoadTable_MasterSchedules(oLibrary, staleHorizon, connection, environmentPrefix)
            Case "MasterScheduleWorkstations"
                ED_LoadTable_MasterScheduleWorkstations(oLibrary, staleHorizon, connection, environmentPrefix)
            Case "Departments"
                ED_LoadTable_Departments(oLibrary, staleHorizon, connection, environmentPrefix)
            Case "CutstockTemplateInstructions"
                ED_LoadTable_CutstockTemplateInstructions(oLibrary, staleHorizon)
            Case "VendorPartLocations"
                ED_LoadTable_VendorPartLocations(oLibrary, staleHorizon, connection, environmentPrefix)
        End Select
    End Sub


    ''' <summary>
    ''' Removes simultaneous table relationships
    ''' </summary>
    ''' <param name="strRelationship">Name of the relationship between the two tables</param>
    ''' <param name="strParentTable">Relationship parent table</param>
    ''' <param name="strChildTable">Relationship child table</param>
    ''' <remarks>
    ''' Called from: ED_LoadTable_ItemMasters
    ''' </remarks>
    Private Shared Sub ED_RemoveTableRelationships(ByVal strRelationship As String, ByVal strParentTable As String, ByVal strChildTable As String)

        'Removed Relationship On Extended Datasets If Needed
        If MilenixExternalDataSets.Relations.Contains(strRelationship) Then MilenixExternalDataSets.Relations.Remove(strRelationship)

        'Removes Constraint From Table
        If MilenixExternalDataSets.Tables.Contains(strChildTable) Then
            ' The relation and the child table's constraint are removed separately, and both are
            ' found by the same name.
            If MilenixExternalDataSets.Tables(strChildTable).Constraints.Contains(strRelationship) Then
                MilenixExternalDataSets.Tables(strChildTable).Constraints.Remove(strRelationship)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Build simultaneously refreshed table relationships
    ''' </summary>
    ''' <param name="strRelationship">Name of the relationship between the two tables</param>
    ''' <param name="strParentTable">Relationship parent table</param>
    ''' <param name="strParentColumn">Column in the parent table containing related items</param>
    ''' <param name="strChildTable">Relationship child table</param>
    ''' <param name="strChildColumn">Column in the child table containing related items</param>
    ''' <remarks>
    ''' Called from: ED_LoadTable_ItemMasters
    ''' Calls to: MilenixExternalDataSets.Relations.Add
    ''' </remarks>
    Private Shared Sub ED_CreateTableRelationships(ByVal strRelationship As String, ByVal strParentTable As String, ByVal strParentColumn As String, ByVal strChildTable As String, ByVal strChildColumn As String)

        Dim DataColumn1 As DataColumn, Datacolumn2 As DataColumn

        ' If Child Tables Exist, Table Has Data, And Table Relationships Don't Exist Then Add Table Relatonships
        If MilenixExternalDataSets.Tables.Contains(strParentTable) AndAlso MilenixExternalDataSets.Tables(strParentTable).Rows.Count > 0 AndAlso _
         MilenixExternalDataSets.Tables.Contains(strChildTable) AndAlso MilenixExternalDataSets.Tables(strChildTable).Rows.Count > 0 AndAlso _
         Not MilenixExternalDataSets.Relations.Contains(strRelationship) AndAlso _
         MilenixExternalDataSets.Tables(strParentTable).ExtendedProperties("StaleHorizon") = MilenixExternalDataSets.Tables(strChildTable).ExtendedProperties("StaleHorizon") Then

            ' A relation is only built when both tables have rows, have no relation of that name
            ' yet, and were loaded in the same pass with an equal StaleHorizon.
            DataColumn1 = MilenixExternalDataSets.Tables(strParentTable).Columns(strParentColumn)
            Datacolumn2 = MilenixExternalDataSets.Tables(strChildTable).Columns(strChildColumn)
            ' Adding the relation also adds constraints and checks the rows already in both
            ' tables, so a child value with no matching parent makes this call throw.
            MilenixExternalDataSets.Relations.Add(strRelationship, DataColumn1, Datacolumn2)
        End If

    End Sub
    ''' <summary>
    ''' Set the stale horizon to the current time - one second so that all tables get reloaded even if they were just reloaded
    ''' </summary>
    ''' <remarks>
    ''' Called from: ED_ReloadExternalData, ED_RefreshExternalData
    ''' </remarks>
    Public Shared Sub ED_SetAllTablesToStale()
        Dim oTable As DataTable
        For Each oTable In MilenixExternalDataSets.Tables
            ' Setting the horizon one second in the past makes the "StaleHorizon < now" test true
            ' at once, even for a table reloaded a moment ago.
            oTable.ExtendedProperties("StaleHorizon") = DateAdd(DateInterval.Second, -1, Now)
        Next
    End Sub


#End Region

#Region "Generate contents for the main external data table"

    ''' <summary>
    ''' Get the list columns from a SharePoint list and add them to the empty table
    ''' </summary>
    ''' <param name="ListName">Name of the SharePoint list from which to get data</param>
    ''' <param name="ViewName">Not used at this time, but may be needed to limit the number of columns returned</param>
    ''' <param name="SiteURL">URL of the SharePoint site</param>
    ''' <param name="dt">Table into which the columns and records will be written</param>
    ''' <remarks>
    ''' Called from ED_LoadGenericParadigmTableFromSharePoint
    ''' Calls to: ED_CallWebservice, ED_BuildDataTable, ED_GetSharePointListItems
    ''' </remarks>
    Private Shared Sub ED_GetSharePointListToTable(ByVal ListName As String, ByVal ViewName As String, ByVal SiteURL As String, ByVal dt As DataTable)

        Dim RequestBodyXML As New XmlDocument
        Dim ServiceResult As New XmlDocument
        ' With no resolver, the XML parser will not fetch external resources that the request or
        ' response refers to.
        RequestBodyXML.XmlResolver = Nothing
        ServiceResult.XmlResolver = Nothing
        SiteURL &= "/_vti_bin/lists.asmx"
        ' The list name is escaped once for XML element text, and the escaped value is reused in
        ' every GetListItems page request.
        ListName = Security.SecurityElement.Escape(ListName)
        RequestBodyXML.InnerXml = ED_RequestBodyGetList.Replace("[[LISTNAME]]", ListName)
        ServiceResult.InnerXml = ED_CallWebservice(SiteURL, "POST", RequestBodyXML.InnerXml, ED_GetListSoapAction)
        ' These shared mappings are replaced with empty ones for each list before the table schema
        ' is built. Row import reads them afterwards, so one list must be processed fully before
        ' the next one starts.
        ED_TableMapping = New Dictionary(Of String, String)
        ED_FieldTypes = New Dictionary(Of String, String)
        ED_BuildDataTable(ServiceResult, dt)
        ' The first page is requested with no paging position.
        ED_GetSharePointListItems(dt, ListName, ViewName, SiteURL, RequestBodyXML, ServiceResult, "")

    End Sub


    ''' <summary>
    ''' Get the records from a SharePoint list, recursively calling itself if there are more pages of records
    ''' </summary>
    ''' <param name="Table">Table into which the data will be written</param>
    ''' <param name="ListName">Name of the SharePoint list from which to get data</param>
    ''' <param name="ViewName">Not used at this time, but may be needed to limit the number of columns returned</param>
    ''' <param name="SiteURL">URL of the SharePoint site</param>
    ''' <param name="xRequestBodyXML">Request body (using parameters), passed in order to reduce instantiation of new objects</param>
    ''' <param name="xServiceResult">Service results from previous calls</param>
    ''' <param name="NextPosition">Position at which to begin fetching next set of records</param>
    ''' <remarks>
    ''' Called from: ED_GetSharePointListToTable, ED_GetSharePointListItems (recursive)
    ''' Calls to: ED_CallWebservice, ED_AddListItemsToDataTable, ED_GetSharePointListItems (recursive)
    ''' </remarks>
    Private Shared Sub ED_GetSharePointListItems(ByRef Table As DataTable, ByVal ListName As String, ByVal ViewName As String, ByVal SiteURL As String, ByVal xRequestBodyXML As XmlDocument, ByVal xServiceResult As XmlDocument, ByVal NextPosition As String)

        Dim xnm As XmlNamespaceManager
        Dim xnPagingPosition As XmlNode

        ' The same two XmlDocument objects are reused for every page, so each call overwrites the
        ' previous request and response.
        xRequestBodyXML.InnerXml = ED_RequestGetListItems.Replace("[[LISTNAME]]", ListName).Replace("[[VIEWNAME]]", ViewName).Replace("[[PAGINGNODE]]", ED_PagingNodeXML.Replace("[[PAGINGPOSITIONNEXT]]", NextPosition))
        xServiceResult.InnerXml = ED_CallWebservice(SiteURL, "POST", xRequestBodyXML.InnerXml, ED_GetListItemsSoapAction)
        ED_AddListItemsToDataTable(Table, xServiceResult)
        xnm = New XmlNamespaceManager(xServiceResult.NameTable)
        xnm.AddNamespace("soap", "http://schemas.xmlsoap.org/soap/envelope/")
        xnm.AddNamespace("rs", "urn:schemas-microsoft-com:rowset")
        xnm.AddNamespace("z", "#RowsetSchema")
        ' SharePoint returns ListItemCollectionPositionNext only while more pages remain, and its
        ' absence ends the recursion. Recursion depth equals the number of pages.
        xnPagingPosition = xServiceResult.SelectSingleNode("//rs:data/@ListItemCollectionPositionNext", xnm)
        If Not xnPagingPosition Is Nothing Then
            ' The paging position is placed inside a quoted XML attribute, so it is escaped first.
            ED_GetSharePointListItems(Table, ListName, ViewName, SiteURL, xRequestBodyXML, xServiceResult, Security.SecurityElement.Escape(xnPagingPosition.InnerText))
        End If

    End Sub


    ''' <summary>
    ''' Iterate through rows / attributes to transfer data from SharePoint to the table
    ''' </summary>
    ''' <param name="Table">Table into which records will be written</param>
    ''' <param name="ListItems">XmlDocument containing the recordset</param>
    ''' <remarks>
    ''' Called from: ED_GetSharePointListItems
    ''' </remarks>
    Private Shared Sub ED_AddListItemsToDataTable(ByRef Table As DataTable, ByVal ListItems As XmlDocument)

        Dim xnm As XmlNamespaceManager
        Dim xAttribute As XmlAttribute
        Dim xNode As XmlNode
        Dim drRow As DataRow
        Dim ParadigmColumnName As String, SPFieldName As String, SPDataType As String, Value As String
        'Prepare namespaces to identify schema
        xnm = New XmlNamespaceManager(ListItems.NameTable)
        xnm.AddNamespace("soap", "http://schemas.xmlsoap.org/soap/envelope/")
        xnm.AddNamespace("rs", "urn:schemas-microsoft-com:rowset")
        xnm.AddNamespace("z", "#RowsetSchema")
        xnm.AddNamespace("default", "http://schemas.microsoft.com/sharepoint/soap/")
        'Loop through each Attribute...
        For Each xNode In ListItems.SelectNodes("/soap:Envelope/soap:Body/default:GetListItemsResponse/default:GetListItemsResult/default:listitems/rs:data/z:row", xnm)
            ' The row is created with only its first column set, from ows_ID. If a row element has
            ' no ows_ID attribute, the attribute lookup returns Nothing and reading Value throws.
            drRow = Table.Rows.Add({xNode.Attributes("ows_ID").Value})
            For Each xAttribute In xNode.Attributes
                ' Replace removes "ows_" anywhere in the name, not only at the start, so ows_Title
                ' becomes Title.
                SPFieldName = xAttribute.Name.Replace("ows_", "")
                Value = xAttribute.Value
                ' ID is skipped because it was already written when the row was created. Fields
                ' with no mapping are ignored.
                If ED_TableMapping.ContainsKey(SPFieldName) = False Or SPFieldName = "ID" Then Continue For
                'get column name from XML path mapping table
                ParadigmColumnName = ED_TableMapping(SPFieldName)
                ' A field whose mapped column is Nothing is also ignored.
                If ParadigmColumnName Is Nothing Then Continue For
                If Value.Contains(";#") = True Then
                    'get the data type for the SharePoint list field
                    SPDataType = ED_FieldTypes(SPFieldName)
                    'Clean value based on it's type
                    Select Case SPDataType
                        Case "MultiChoice"
                            Value = Value.Replace(";#", "; ")
                            ' The value ";#A;#B;#" becomes "; A; B; " after the replace, and
                            ' taking Substring(2, 8 - 4) leaves "A; B".
                            Value = Value.Substring(2, Value.Length - 4)
                        Case "Lookup", "LookupMulti", "File"
                            ' The pattern collapses separator-id-separator runs, with ids of 1 to
                            ' 5 digits, into "; ". The value "3;#Oak;#7;#Pine" becomes "3;#Oak;
                            ' Pine", and the next line cuts it to "Oak; Pine".
                            Value = Regex.Replace(Value, "[;][#][0-9]?[0-9]?[0-9]?[0-9]?[0-9][;][#]", "; ")
                            Value = Value.Substring(Value.IndexOf(";#") + 2)
                        Case "Calculated"
                            ' A value such as "float;#12.5" keeps only the text after the first
                            ' separator, which is "12.5".
                            Value = Value.Substring(Value.IndexOf(";#") + 2)
                    End Select
                End If
                'this conversion requires a bit of processing based on type
                Select Case Table.Columns(ParadigmColumnName).DataType.Name
                    Case "Boolean"
                        ' The raw attribute is tested rather than the cleaned value. Only "1"
                        ' gives True, and any other text gives False.
                        If xAttribute.Value = "1" Then
                            drRow(ParadigmColumnName) = True
                        Else
                            drRow(ParadigmColumnName) = False
                        End If
                    Case "DateTime"
                        ' DateTime.Parse uses the current culture of the running thread.
                        drRow(ParadigmColumnName) = DateTime.Parse(Value)
                    Case "Number"
                        drRow(ParadigmColumnName) = Double.Parse(Value)
                    Case Else
                        drRow(ParadigmColumnName) = Value
                End Select
            Next
        Next

        ' Accepting changes marks the loaded rows as Unchanged instead of Added.
        Table.AcceptChanges()

    End Sub

#End Region

#Region "Definitions for load table tool"

    ''' <summary>
    ''' SOAP action for GetList web service
    ''' </summary>
    ''' <remarks></remarks>
    Private Const ED_GetListSoapAction As String = "http://schemas.microsoft.com/sharepoint/soap/GetList"

    ''' <summary>
    ''' SOAP action for GetListItems web service
    ''' </summary>
    ''' <remarks></remarks>
    Private Const ED_GetListItemsSoapAction As String = "http://schemas.microsoft.com/sharepoint/soap/GetListItems"

    ''' <summary>
    ''' Paging XML to be injected into GetListItem web service request and is used to get subsequent pages of results
    ''' </summary>
    ''' <remarks>[[PAGINGPOSITIONNEXT]]</remarks>
    Private Const ED_PagingNodeXML As String = "<Paging ListItemCollectionPositionNext=""[[PAGINGPOSITIONNEXT]]"" />"

    ''' <summary>
    ''' Envelope used with the GetList web service
    ''' </summary>
    ''' <remarks>[[LISTNAME]]</remarks>
    Private Const ED_RequestBodyGetList As String = "<soap:Envelope xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><GetList xmlns=""http://schemas.microsoft.com/sharepoint/soap/""><listName>[[LISTNAME]]</listName></GetList></soap:Body></soap:Envelope>"

    ''' <summary>
    ''' Envelope used with the GetListItems web service
    ''' </summary>
    ''' <remarks>[[LISTNAME]], [[VIEWNAME]], [[PAGINGNODE]]</remarks>
    Private Const ED_RequestGetListItems As String = "<soap:Envelope xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><GetListItems xmlns=""http://schemas.microsoft.com/sharepoint/soap/""><listName>[[LISTNAME]]</listName><viewName>[[VIEWNAME]]</viewName><viewFields></viewFields><queryOptions><QueryOptions>[[PAGINGNODE]]</QueryOptions></queryOptions></GetListItems></soap:Body></soap:Envelope>"

#End Region

#End Region

End Class
