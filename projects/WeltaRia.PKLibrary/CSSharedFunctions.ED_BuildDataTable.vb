' Loads lookup data into the shared dataset MilenixExternalDataSets and provides helpers for
' reading SharePoint SOAP list responses. Each ED_LoadTable_* routine follows the same order: turn
' off constraint checking, detach the relations that touch its table, clear or create the table,
' fill it from SQL Server or from the Milenix_ custom table, set its key and StaleHorizon, add it
' to the dataset, rebuild its relations, and turn checking back on. Table and relation names carry
' environmentPrefix, so one dataset can hold several environments side by side. ED_CallWebservice
' fetches the raw XML, and ED_BuildDataTable turns a GetList response into columns plus two shared
' name and type lookups.
Imports System
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports WeltaRia
Imports WeltaRia.DatabaseConnection
Imports WeltaRia.CommonLibrary
Imports WeltaRia.IPKSecurity
Imports WeltaRia.DBObjectsSetup
Imports System.Data.SqlClient

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region " ED Custom Data Pulls "

    ''' <summary>
    ''' Builds the schema of dtList from a SharePoint GetList response and adds no rows. It adds an
    ''' Int32 ID key first, then one column per selected field, named by DisplayName. It records
    ''' StaticName to DisplayName in ED_TableMapping and StaticName to Type in ED_FieldTypes, so
    ''' list item data keyed by internal field names can later be placed into the right columns.
    ''' </summary>
    Private Shared Sub ED_BuildDataTable(ByVal List As XmlDocument, ByVal dtList As DataTable)
        'This procedure is to read the Sharepoint XML documents and create the columns for the datatable

        Dim nsmgr As New XmlNamespaceManager(List.NameTable)
        ' XPath 1.0 cannot match elements in a default namespace without a prefix, so every
        ' namespace in the response needs a prefix here. "default" is the prefix used in the query
        ' below for the SharePoint SOAP namespace.
        nsmgr.AddNamespace("soap", "http://schemas.xmlsoap.org/soap/envelope/")
        nsmgr.AddNamespace("xsi", "http://www.w3.org/2001/XMLSchema-instance")
        nsmgr.AddNamespace("xsd", "http://www.w3.org/2001/XMLSchema")
        nsmgr.AddNamespace("default", "http://schemas.microsoft.com/sharepoint/soap/")

        Dim dc As DataColumn

        ' Create the id/key column
        dc = dtList.Columns.Add("ID", Type.GetType("System.Int32"))
        ' Columns.Add returns the new column, which becomes the sole primary key, so each row
        ' needs a unique, non-null ID.
        dtList.PrimaryKey = New DataColumn() {dc}

        Dim columnNode As XmlNode
        ' Selects fields that are not hidden and that are either custom fields (not from the
        ' built-in v3 source) or one of the built-in Title, FileLeafRef or FileRef fields. All
        ' other built-in fields are skipped.
        For Each columnNode In List.SelectNodes("/soap:Envelope/soap:Body/default:GetListResponse/default:GetListResult/default:List/default:Fields/default:Field[not(@Hidden='TRUE') and (not(@SourceID='http://schemas.microsoft.com/sharepoint/v3') or @Name='Title' or @StaticName='FileLeafRef' or @StaticName='FileRef')]", nsmgr)
            'Need to add the columns, doing it like this to avoid duplicates - columns names may not match up with field names
            Select Case columnNode.Attributes("Type").Value
                ' Only Number, Boolean and DateTime get typed columns, and Number is stored as
                ' Double. Any other Type, such as Text or Choice, falls to the String column in
                ' Case Else.
                Case "Number"
                    dc = dtList.Columns.Add(columnNode.Attributes("DisplayName").Value, Type.GetType("System.Double"))
                Case "Boolean"
                    dc = dtList.Columns.Add(columnNode.Attributes("DisplayName").Value, Type.GetType("System.Boolean"))
                Case "DateTime"
                    dc = dtList.Columns.Add(columnNode.Attributes("DisplayName").Value, Type.GetType("System.DateTime"))
                ' A calculated field is typed by its ResultType, not by its Type. For example,
                ' Type "Calculated" with ResultType "DateTime" becomes a DateTime column, and a
                ' ResultType of "Text" becomes String.
                Case "Calculated"
                    Select Case columnNode.Attributes("ResultType").Value
                        Case "Number"
                            dc = dtList.Columns.Add(columnNode.Attributes("DisplayName").Value, Type.GetType("System.Double"))
                        Case "Boolean"
                            dc = dtList.Columns.Add(columnNode.Attributes("DisplayName").Value, Type.GetType("System.Boolean"))
                        Case "DateTime"
                            dc = dtList.Columns.Add(columnNode.Attributes("DisplayName").Value, Type.GetType("System.DateTime"))
                        Case Else
                            dc = dtList.Columns.Add(columnNode.Attributes("DisplayName").Value, Type.GetType("System.String"))
                    End Select
                Case Else
                    dc = dtList.Columns.Add(columnNode.Attributes("DisplayName").Value, Type.GetType("System.String"))
            End Select

            ' ED_FieldTypes keeps the raw Type, so a calculated field is stored as "Calculated"
            ' here, not as its ResultType.
            ED_TableMapping.Add(columnNode.Attributes("StaticName").Value, columnNode.Attributes("DisplayName").Value)
            ED_FieldTypes.Add(columnNode.Attributes("StaticName").Value, columnNode.Attributes("Type").Value)
        Next
    End Sub

    ''' <summary>
    ''' Sends one HTTP request and returns the whole response body as a string. Any failure from
    ''' GetRequestStream or GetResponse, including an HTTP error status raised as a WebException, is
    ''' not caught and passes to the caller.
    ''' </summary>
    Private Shared Function ED_CallWebservice(ByVal URL As String, ByVal Method As String, ByVal RequestBody As String, Optional ByVal SoapAction As String = "") As String
        'This function calls the external webservice and returns the XML response

        Dim request As System.Net.HttpWebRequest = HttpWebRequest.Create(URL)
        ' The timeout is in milliseconds, so 180000 allows three minutes.
        request.Timeout = 180000

        ' Settings that come back as Nothing become empty strings, so the comparisons below only
        ' need to test against "".
        Dim settingUN As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.SharepointWSUN)
        If settingUN Is Nothing Then settingUN = ""
        Dim settingPW As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.SharepointWSPW)
        If settingPW Is Nothing Then settingPW = ""
        Dim settingDM As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.SharepointWSDM)
        If settingDM Is Nothing Then settingDM = ""
        ' A username and a domain give a domain credential, and a username alone gives a
        ' credential without a domain. The password may be empty in either case. With no username,
        ' the request runs under the process's default credentials.
        If settingUN <> "" And settingDM <> "" Then
            request.Credentials = New System.Net.NetworkCredential(settingUN, settingPW, settingDM)
        ElseIf settingUN <> "" Then
            request.Credentials = New System.Net.NetworkCredential(settingUN, settingPW)
        Else
            request.Credentials = System.Net.CredentialCache.DefaultCredentials
        End If

        ' Only "POST" sends a body, headers and a method. Any other Method value leaves the
        ' request at its default GET, and RequestBody and SoapAction are then ignored.
        If Method = "POST" Then
            Dim encoding As New UTF8Encoding()
            Dim rqBody As Byte() = encoding.GetBytes(RequestBody)

            ' ContentLength must be the UTF-8 byte count, not the character count. For example,
            ' the body "<a>é</a>" has 8 characters but 9 bytes, because é takes two bytes.
            request.ContentLength = rqBody.Length
            request.ContentType = "text/xml;charset=UTF-8"
            If SoapAction <> "" Then
                request.Headers.Add("SoapAction", SoapAction)
            End If
            request.Method = Method
            ' The request stream is closed before GetResponse is called, which the request needs
            ' once ContentLength has been declared.
            Using dataStream As Stream = request.GetRequestStream()
                dataStream.Write(rqBody, 0, rqBody.Length)
            End Using
        End If

        'Receive the response from the server
        Dim responseFromServer As String
        ' The three nested Using blocks close the response, its stream and the reader even when
        ' ReadToEnd throws.
        Using response As System.Net.HttpWebResponse = request.GetResponse()
            Using dataStreamResponse As Stream = response.GetResponseStream()
                Using reader As New System.IO.StreamReader(dataStreamResponse)
                    responseFromServer = reader.ReadToEnd()
                End Using
            End Using
        End Using

        Return responseFromServer
    End Function

    ''' <summary>
    ''' Reloads the ItemGroups table and restores its link to ItemMasters through GroupID.
    ''' </summary>
    Public Shared Sub ED_LoadTable_ItemGroups(ByVal oLibrary As AVSALibrary, ByVal staleHorizon As DateTime, ByVal connection As SqlConnection, ByVal environmentPrefix As String)
        Dim strTable = environmentPrefix & "ItemGroups"

        ' Checking stays off while rows are replaced, so ItemMasters rows can briefly point at
        ' GroupIDs that are not loaded yet. Setting it back to True at the end checks every
        ' constraint in the dataset and throws if any row breaks one.
        MilenixExternalDataSets.EnforceConstraints = False

        'If the table already exists in the dataset, delete all records, otherwise need to create it
        Dim dtList As DataTable
        ' The relation is removed before Reset, so no relation or foreign-key constraint still
        ' refers to columns that Reset is about to drop. Reset also drops the old primary key,
        ' which is why the key is set again further down.
        If MilenixExternalDataSets.Tables.Contains(strTable) Then
            ED_RemoveTableRelationships(environmentPrefix & "ItemGroups_ItemMasters", environmentPrefix & "ItemGroups", environmentPrefix & "ItemMasters")
            MilenixExternalDataSets.Tables(strTable).Reset()
            dtList = MilenixExternalDataSets.Tables(strTable)
        Else
            dtList = New DataTable(strTable)
        End If

        Dim dAdapter As SqlDataAdapter
        Dim dCommand As SqlCommand

        Dim ItemGroupsSQL As String = String.Empty
        'Load data into the dataset
        If Not ED_UseCustomTable_FENMERO() Then
            ' The adapter builds the columns from the query result but does not add a primary key.
            ' NOLOCK reads without shared locks, so rows from uncommitted transactions can be
            ' returned.
            ItemGroupsSQL = "SELECT GroupID, Name FROM ItemGroups IG (NOLOCK)"
            dCommand = New SqlCommand(ItemGroupsSQL, connection)
            dAdapter = New SqlDataAdapter(dCommand)
            dAdapter.Fill(dtList)
        Else
            ' The custom branch ignores the connection argument and queries through PKDataAccess
            ' built from oLibrary. Merge into the emptied table brings in the result's columns,
            ' and its key if the result has one.
            ItemGroupsSQL = "SELECT GroupID, Name FROM Milenix_ItemGroups IG"
            Dim da As New PKDataAccess(oLibrary)
            Dim r As DataSet = da.ExecuteQuery(ItemGroupsSQL)
            If Not r Is Nothing AndAlso r.Tables.Count > 0 Then dtList.Merge(r.Tables(0))
        End If

        'If data is coming from the custom table, the primary key is already set
        If dtList.PrimaryKey.Count = 0 Then dtList.PrimaryKey = New DataColumn() {dtList.Columns("GroupID")}

        'Set the expiration 
        dtList.ExtendedProperties("StaleHorizon") = staleHorizon

        'Add the table back to the dataset
        If Not MilenixExternalDataSets.Tables.Contains(strTable) Then MilenixExternalDataSets.Tables.Add(dtList)

        ' ItemGroups and ItemMasters both rebuild this relation, so it is restored whichever of
        ' the two is reloaded last.
        ED_CreateTableRelationships(environmentPrefix & "ItemGroups_ItemMasters", environmentPrefix & "ItemGroups", "GroupID", environmentPrefix & "ItemMasters", "GroupID")

        MilenixExternalDataSets.EnforceConstraints = True
    End Sub

    ''' <summary>
    ''' Reloads ItemMasters, the parent of ItemLocations and of both AssociatedItemMasters
    ''' relations, and the child of ItemGroups. All four relations are detached before the reload
    ''' and rebuilt after it.
    ''' </summary>
    Public Shared Sub ED_LoadTable_ItemMasters(ByVal oLibrary As AVSALibrary, ByVal staleHorizon As DateTime, ByVal connection As SqlConnection, ByVal environmentPrefix As String)
        Dim strTable = environmentPrefix & "ItemMasters"

        MilenixExternalDataSets.EnforceConstraints = False

        'If the table already exists in the dataset, delete all records, otherwise need to create it
        Dim dtList As DataTable
        If MilenixExternalDataSets.Tables.Contains(strTable) Then
            ED_RemoveTableRelationships(environmentPrefix & "ItemGroups_ItemMasters", environmentPrefix & "ItemGroups", environmentPrefix & "ItemMasters")
            ED_RemoveTableRelationships(environmentPrefix & "ItemMasters_ItemLocations", environmentPrefix & "ItemMasters", environmentPrefix & "ItemLocations")
            ED_RemoveTableRelationships(environmentPrefix & "ItemMasters_AssociatedItemMasters_Primary", environmentPrefix & "ItemMasters", environmentPrefix & "AssociatedItemMasters")
            ED_RemoveTableRelationships(environmentPrefix & "ItemMasters_AssociatedItemMasters_Secondary", environmentPrefix & "ItemMasters", environmentPrefix & "AssociatedItemMasters")
            MilenixExternalDataSets.Tables(strTable).Reset()
            dtList = MilenixExternalDataSets.Tables(strTable)
        Else
            dtList = New DataTable(strTable)
        End If

        Dim dAdapter As SqlDataAdapter
        Dim dCommand As SqlCommand

        Dim ItemMastersSQL As String = String.Empty
        'Load data into the dataset
        If Not ED_UseCustomTable_FENMERO() Then
            ' MilenixInventoryMethod is derived by a CASE where the first true branch wins, with
            ' NULL flags counted as 0. For example, Purchase 1 with SpecialOrder NULL gives 'PTS'.
            ' Manufactured 1 with ManufacturedType 1 gives 'MTO'. Purchase is tested first, so an
            ' item flagged both Purchase and Manufactured gets PTS or PTO. ManufacturedType 2
            ' matches no branch and gives ''.
            ItemMastersSQL = "SELECT ID, Code, Category, Description, Length, Planner, Field1, Field2, MultiLevelBOM, GroupID, ObsoleteDate, IsDeleted, Purchase, Manufactured, " & _
                                "SpecialOrder, ManufacturedType, Perpetual, UOM, ItemType, WasteFactor, Internal, " & _
                                "CASE " & _
                                    "WHEN ISNULL(IM.Purchase, 0) = 1 AND ISNULL(IM.SpecialOrder, 0) <> 1 THEN 'PTS' " & _
                                    "WHEN ISNULL(IM.Purchase, 0) = 1 AND ISNULL(IM.SpecialOrder, 0) = 1 THEN 'PTO' " & _
                                    "WHEN ISNULL(IM.Manufactured, 0) = 1 AND ISNULL(IM.ManufacturedType, 0) = 0 THEN 'MTS' " & _
                                    "WHEN ISNULL(IM.Manufactured, 0) = 1 AND ISNULL(IM.ManufacturedType, 0) = 1 THEN 'MTO' " & _
                                    "ELSE '' " & _
                                "END AS MilenixInventoryMethod " & _
                                "FROM ItemMasters IM (NOLOCK)"
            dCommand = New SqlCommand(ItemMastersSQL, connection)
            dAdapter = New SqlDataAdapter(dCommand)
            dAdapter.Fill(dtList)
        Else
            ' The custom table must already hold MilenixInventoryMethod, because it is not derived
            ' here.
            ItemMastersSQL = "SELECT ID, Code, Category, Description, Length, Planner, Field1, Field2, MultiLevelBOM, GroupID, ObsoleteDate, IsDeleted, Purchase, Manufactured, " & _
                                "SpecialOrder, ManufacturedType, Perpetual, UOM, ItemType, WasteFactor, Internal, " & _
                                "MilenixInventoryMethod " & _
                                "FROM Milenix_ItemMasters IM"
            Dim da As New PKDataAccess(oLibrary)
            Dim r As DataSet = da.ExecuteQuery(ItemMastersSQL)
            If Not r Is Nothing AndAlso r.Tables.Count > 0 Then dtList.Merge(r.Tables(0))
        End If

        'If data is coming from the custom table, the primary key is already set
        If dtList.PrimaryKey.Count = 0 Then dtList.PrimaryKey = New DataColumn() {dtList.Columns("ID")}

        'Set the expiration 
        dtList.ExtendedProperties("StaleHorizon") = staleHorizon

        'Add the table back to the dataset
        If Not MilenixExternalDataSets.Tables.Contains(strTable) Then MilenixExternalDataSets.Tables.Add(dtList)

        ' The ID key here is the parent side of three of these relations and the GroupID column is
        ' the child side of the first.
        ED_CreateTableRelationships(environmentPrefix & "ItemGroups_ItemMasters", environmentPrefix & "ItemGroups", "GroupID", environmentPrefix & "ItemMasters", "GroupID")
        ED_CreateTableRelationships(environmentPrefix & "ItemMasters_ItemLocations", environmentPrefix & "ItemMasters", "ID", environmentPrefix & "ItemLocations", "ItemMasterID")
        ED_CreateTableRelationships(environmentPrefix & "ItemMasters_AssociatedItemMasters_Primary", environmentPrefix & "ItemMasters", "ID", environmentPrefix & "AssociatedItemMasters", "PrimaryItemMasterID")
        ED_CreateTableRelationships(environmentPrefix & "ItemMasters_AssociatedItemMasters_Secondary", environmentPrefix & "ItemMasters", "ID", environmentPrefix & "AssociatedItemMasters", "SecondaryItemMasterID")

        MilenixExternalDataSets.EnforceConstraints = True
    End Sub

    ''' <summary>
    ''' Reloads AssociatedItemMasters, whose rows each link two ItemMasters rows by ID through two
    ''' separate relations.
    ''' </summary>
    Public Shared Sub ED_LoadTable_AssociatedItemMasters(ByVal oLibrary As AVSALibrary, ByVal staleHorizon As DateTime, ByVal connection As SqlConnection, ByVal environmentPrefix As String)
        Dim strTable = environmentPrefix & "AssociatedItemMasters"

        MilenixExternalDataSets.EnforceConstraints = False

        'If the table already exists in the dataset, delete all records, otherwise need to create it
        Dim dtList As DataTable
        If MilenixExternalDataSets.Tables.Contains(strTable) Then
            ED_RemoveTableRelationships(environmentPrefix & "ItemMasters_AssociatedItemMasters_Primary", environmentPrefix & "ItemMasters", environmentPrefix & "AssociatedItemMasters")
            ED_RemoveTableRelationships(environmentPrefix & "ItemMasters_AssociatedItemMasters_Secondary", environmentPrefix & "ItemMasters", environmentPrefix & "AssociatedItemMasters")
            MilenixExternalDataSets.Tables(strTable).Reset()
            dtList = MilenixExternalDataSets.Tables(strTable)
        Else
            dtList = New DataTable(strTable)
        End If

        Dim dAdapter As SqlDataAdapter
        Dim dCommand As SqlCommand

        Dim AssociatedItemMastersSQL As String = String.Empty
        'Load data into the dataset
        If Not ED_UseCustomTable_FENMERO() Then
            ' Each row pairs two item IDs and an AssociationType.
            AssociatedItemMastersSQL = "SELECT PrimaryItemMasterID, SecondaryItemMasterID, AssociationType FROM AssociatedItemMasters AIM (NOLOCK)"
            dCommand = New SqlCommand(AssociatedItemMastersSQL, connection)
            dAdapter = New SqlDataAdapter(dCommand)
            dAdapter.Fill(dtList)
        Else
            AssociatedItemMastersSQL = "SELECT PrimaryItemMasterID, SecondaryItemMasterID, AssociationType FROM Milenix_AssociatedItemMasters AIM"
            Dim da As New PKDataAccess(oLibrary)
            Dim r As DataSet = da.ExecuteQuery(AssociatedItemMastersSQL)
            If Not r Is Nothing AndAlso r.Tables.Count > 0 Then dtList.Merge(r.Tables(0))
        End If

        'If data is coming from the custom table, the primary key is already set
        If dtList.PrimaryKey.Count = 0 Then dtList.PrimaryKey = New DataColumn() {dtList.Columns("PrimaryItemMasterID"), dtList.Columns("SecondaryItemMasterID"), dtList.Columns("AssociationType")}

        'Set the expiration 
        dtList.ExtendedProperties("StaleHorizon") = staleHorizon

        'Add the table back to the dataset
        If Not MilenixExternalDataSets.Tables.Contains(strTable) Then MilenixExternalDataSets.Tables.Add(dtList)

        ' Both relations use ItemMasters.ID as parent, so each row's PrimaryItemMasterID and
        ' SecondaryItemMasterID must each match an ItemMasters ID once checking is turned back on.
        ED_CreateTableRelationships(environmentPrefix & "ItemMasters_AssociatedItemMasters_Primary", environmentPrefix & "ItemMasters", "ID", environmentPrefix & "AssociatedItemMasters", "PrimaryItemMasterID")
        ED_CreateTableRelationships(environmentPrefix & "ItemMasters_AssociatedItemMasters_Secondary", environmentPrefix & "ItemMasters", "ID", environmentPrefix & "AssociatedItemMasters", "SecondaryItemMasterID")

        MilenixExternalDataSets.EnforceConstraints = True
    End Sub

    ''' <summary>
    ''' Reloads ItemLocations, which is a child of both ItemMasters and Branches, so both relations
    ''' are detached before the reload and rebuilt after it.
    ''' </summary>
    Public Shared Sub ED_LoadTable_ItemLocations(ByVal oLibrary As AVSALibrary, ByVal staleHorizon As DateTime, ByVal connection As SqlConnection, ByVal environmentPrefix As String)
        Dim strTable = environmentPrefix & "ItemLocations"

        MilenixExternalDataSets.EnforceConstraints = False

        'If the table already exists in the dataset, delete all records, otherwise need to create it
        Dim dtList As DataTable
        If MilenixExternalDataSets.Tables.Contains(strTable) Then
            ED_RemoveTableRelationships(environmentPrefix & "ItemMasters_ItemLocations", environmentPrefix & "ItemMasters", environmentPrefix & "ItemLocations")
            ED_RemoveTableRelationships(environmentPrefix & "Branches_ItemLocations", environmentPrefix & "Branches", environmentPrefix & "ItemLocations")
            MilenixExternalDataSets.Tables(strTable).Reset()
            dtList = MilenixExternalDataSets.Tables(strTable)
        Else
            dtList = New DataTable(strTable)
        End If

        Dim dAdapter As SqlDataAdapter
        Dim dCommand As SqlCommand

        Dim ItemLocationsSQL As String = String.Empty
        'Load data into the dataset
        If Not ED_UseCustomTable_FENMERO() Then
            ' Each row places one item at one branch, with a DefaultLocation value.
            ItemLocationsSQL = "SELECT ItemMasterID, BranchID, DefaultLocation FROM ItemLocations IL (NOLOCK)"
            dCommand = New SqlCommand(ItemLocationsSQL, connection)
            dAdapter = New SqlDataAdapter(dCommand)
            dAdapter.Fill(dtList)
        Else
            ItemLocationsSQL = "SELECT ItemMasterID, BranchID, DefaultLocation FROM Milenix_ItemLocations IL"
            Dim da As New PKDataAccess(oLibrary)
            Dim r As DataSet = da.ExecuteQuery(ItemLocationsSQL)
            If Not r Is Nothing AndAlso r.Tables.Count > 0 Then dtList.Merge(r.Tables(0))
        End If

        'If data is coming from the custom table, the primary key is already set
        If dtList.PrimaryKey.Count = 0 Then dtList.PrimaryKey = New DataColumn() {dtList.Columns("ItemMasterID"), dtList.Columns("BranchID")}

        'Set the expiration 
        dtList.ExtendedProperties("StaleHorizon") = staleHorizon

        'Add the table back to the dataset
        If Not MilenixExternalDataSets.Tables.Contains(strTable) Then MilenixExternalDataSets.Tables.Add(dtList)

        ED_CreateTableRelationships(environmentPrefix & "ItemMasters_ItemLocations", environmentPrefix & "ItemMasters", "ID", environmentPrefix & "ItemLocations", "ItemMasterID")
        ' This relation is rebuilt here and again in ED_LoadTable_Branches, so it is restored
        ' whichever of the two tables is reloaded last.
        ED_CreateTableRelationships(environmentPrefix & "Branches_ItemLocations", environmentPrefix & "Branches", "BranchID", environmentPrefix & "ItemLocations", "BranchID")

        MilenixExternalDataSets.EnforceConstraints = True
    End Sub

    ''' <summary>
    ''' Reloads Branches, whose BranchID is the parent of ItemLocations.BranchID.
    ''' </summary>
    Public Shared Sub ED_LoadTable_Branches(ByVal oLibrary As AVSALibrary, ByVal staleHorizon As DateTime, ByVal connection As SqlConnection, ByVal environmentPrefix As String)
        Dim strTable = environmentPrefix & "Branches"

        MilenixExternalDataSets.EnforceConstraints = False

        'If the table already exists in the dataset, delete all records, otherwise need to create it
        Dim dtList As DataTable
        If MilenixExternalDataSets.Tables.Contains(strTable) Then
            ED_RemoveTableRelationships(environmentPrefix & "Branches_ItemLocations", environmentPrefix & "Branches", environmentPrefix & "ItemLocations")
            MilenixExternalDataSets.Tables(strTable).Reset()
            dtList = MilenixExternalDataSets.Tables(strTable)
        Else
            dtList = New DataTable(strTable)
        End If

        Dim dAdapter As SqlDataAdapter
        Dim dCommand As SqlCommand

        Dim BranchesSQL As String = String.Empty
        'Load data into the dataset
        If Not ED_UseCustomTable_FENMERO() Then
            ' BranchID is the column that ItemLocations refers to, and it becomes the key below.
            BranchesSQL = "SELECT BranchID, Name, BranchCode, LocationType FROM Branches B (NOLOCK)"
            dCommand = New SqlCommand(BranchesSQL, connection)
            dAdapter = New SqlDataAdapter(dCommand)
            dAdapter.Fill(dtList)
        Else
            BranchesSQL = "SELECT BranchID, Name, BranchCode, LocationType FROM Milenix_Branches B"
            Dim da As New PKDataAccess(oLibrary)
            Dim r As DataSet = da.ExecuteQuery(BranchesSQL)
            If Not r Is Nothing AndAlso r.Tables.Count > 0 Then dtList.Merge(r.Tables(0))
        End If

        'If data is coming from the custom table, the primary key is already set
        If dtList.PrimaryKey.Count = 0 Then dtList.PrimaryKey = New DataColumn() {dtList.Columns("BranchID")}

        'Set the expiration 
        dtList.ExtendedProperties("StaleHorizon") = staleHorizon

        'Add the table back to the dataset
        If Not MilenixExternalDataSets.Tables.Contains(strTable) Then MilenixExternalDataSets.Tables.Add(dtList)

        ED_CreateTableRelationships(environmentPrefix & "Branches_ItemLocations", environmentPrefix & "Branches", "BranchID", environmentPrefix & "ItemLocations", "BranchID")

        MilenixExternalDataSets.EnforceConstraints = True
    End Sub

    ''' <summary>
    ''' Reloads PurchaseDescriptions. This table takes part in no relation, so it neither detaches
    ''' nor rebuilds any relation and leaves EnforceConstraints unchanged. Its own primary key is
    ''' still checked as rows arrive whenever checking is on for the dataset.
    ''' </summary>
    Public Shared Sub ED_LoadTable_PurchaseDescriptions(ByVal oLibrary As AVSALibrary, ByVal staleHorizon As DateTime, ByVal connection As SqlConnection, ByVal environmentPrefix As String)
        Dim strTable = environmentPrefix & "PurchaseDescriptions"

        'If the table already exists in the dataset, delete all records, otherwise need to create it
        Dim dtList As DataTable
        If MilenixExternalDataSets.Tables.Contains(strTable) Then
            MilenixExternalDataSets.Tables(strTable).Reset()
            dtList = MilenixExternalDataSets.Tables(strTable)
        Else
            dtList = New DataTable(strTable)
        End If

        Dim dAdapter As SqlDataAdapter
        Dim dCommand As SqlCommand

        Dim PurchaseDescriptionsSQL As String = String.Empty
        'Load data into the dataset
        If Not ED_UseCustomTable_FENMERO() Then
            ' Column names are bracketed in both queries, so names such as Name, Value and
            ' Sequence are read as plain identifiers.
            PurchaseDescriptionsSQL = "SELECT [ParentBranchName], [ItemCode], [Name], [Value], [InstructionType], [Suppress], [Sequence], [Expression] FROM PurchaseDescriptions PD (NOLOCK)"
            dCommand = New SqlCommand(PurchaseDescriptionsSQL, connection)
            dAdapter = New SqlDataAdapter(dCommand)
            dAdapter.Fill(dtList)
        Else
            PurchaseDescriptionsSQL = "SELECT [ParentBranchName], [ItemCode], [Name], [Value], [InstructionType], [Suppress], [Sequence], [Expression] FROM Milenix_PurchaseDescriptions PD"
            Dim da As New PKDataAccess(oLibrary)
            Dim r As DataSet = da.ExecuteQuery(PurchaseDescriptionsSQL)
            If Not r Is Nothing AndAlso r.Tables.Count > 0 Then dtList.Merge(r.Tables(0))
        End If

        'If data is coming from the custom table, the primary key is already set
        If dtList.PrimaryKey.Count = 0 Then dtList.PrimaryKey = New DataColumn() {dtList.Columns("ParentBranchName"), dtList.Columns("ItemCode"), dtList.Columns("Name"), dtList.Columns("Value"), dtList.Columns("InstructionType")}

        'Set the expiration 
        dtList.ExtendedProperties("StaleHorizon") = staleHorizon

        'Add the table back to the dataset
        If Not MilenixExternalDataSets.Tables.Contains(strTable) Then MilenixExternalDataSets.Tables.Add(dtList)
    End Sub
#End Region


End Class
