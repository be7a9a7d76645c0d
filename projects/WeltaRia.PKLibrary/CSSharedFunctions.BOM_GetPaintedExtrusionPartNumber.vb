' Looks up bill-of-materials data for items, workstations, branches, sub-locations and vendor
' parts. Each lookup builds one SQL string, hands it with the library to FillAttributeDataset,
' then projects the filled table through a DataView into a new table named "Results" with a fixed
' column list. Queries switch syntax on oLibrary.DataAccess.DataAccessSQLConnectionType: the value
' 1 gets IFNULL, DATE('now'), COLLATE NOCASE and LIMIT, and any other value gets ISNULL, DATEADD,
' CURRENT_TIMESTAMP and TOP. The methods share no state; BOM_GetPaintedExtrusionPartNumber calls
' BOM_Convert_UOM_To_UnitOfMeasure and runs one extra query for each row it loads.
Imports WeltaRia
Imports WeltaRia.Data

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "BOM Code "

    ''' <summary>
    ''' Returns one row per non-deleted, non-obsolete item whose Code matches the Code pattern and
    ''' whose ItemType is neither 3 nor 4. Each row carries a two-letter unit, the first associated
    ''' secondary item code and three instruction values read from the item's MultiLevelBOM XML.
    ''' Code goes into a LIKE, so % and _ in it act as wildcards, and the join to Milenix_ItemGroups
    ''' drops items without a matching group.
    ''' </summary>
    Public Shared Function BOM_GetPaintedExtrusionPartNumber(ByVal oLibrary As AVSALibrary, ByVal Code As String) As DataTable
        Dim oColumns() As String
        Dim lview As DataView
        Dim strFiterBy As String
        Dim dtAttributeCodes As DataTable
        Dim strAttributeCodes As String
        Try
            Dim strSQL As System.Text.StringBuilder = New System.Text.StringBuilder
            strSQL.Append(" SELECT ID, Code, Length, Purchase, MilenixInventoryMethod, UOM, Planner, Field1, SpecialOrder, MultiLevelBOM")
            strSQL.Append(" FROM Milenix_ItemMasters IM")
            strSQL.Append(" JOIN Milenix_ItemGroups IG")
            strSQL.Append(" ON IM.GroupID = IG.GroupID")
            strSQL.Append(" WHERE")
            ' Doubling single quotes keeps a code such as O'Neil inside the literal as O''Neil.
            strSQL.Append(" Code LIKE '" & Replace(Code, "'", "''") & "' AND")
            If oLibrary.DataAccess.DataAccessSQLConnectionType = 1 Then
                ' A null ObsoleteDate is replaced by tomorrow's date, so it always passes; an item
                ' whose ObsoleteDate is today or earlier is dropped.
                strSQL.Append(" IFNULL(ObsoleteDate, DATE('now', '+1 days')) > DATE('now') AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4")
            Else
                ' Same rule in the other dialect, but compared against the current timestamp
                ' instead of today's date.
                strSQL.Append(" ISNULL(ObsoleteDate, DATEADD(d, 1, CURRENT_TIMESTAMP)) > CURRENT_TIMESTAMP AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4")
            End If
            ' The table starts as Nothing and is read right after the call, so
            ' FillAttributeDataset must leave it set, or the Copy below throws and the outer Catch
            ' rethrows.
            dtAttributeCodes = Nothing
            Call FillAttributeDataset(strSQL.ToString(), dtAttributeCodes, oLibrary)
            ' Working on a copy leaves the filled table untouched while five string columns are
            ' added for values computed per row; each starts as DBNull and stays so when nothing
            ' is found for it.
            Dim dtAttributeCodes_with_UnitOfMeasures As DataTable = dtAttributeCodes.Copy
            dtAttributeCodes_with_UnitOfMeasures.Columns.Add("UnitOfMeasure", GetType(System.String))
            dtAttributeCodes_with_UnitOfMeasures.Columns.Add("FirstAssociatedItemMastersCode", GetType(System.String))
            dtAttributeCodes_with_UnitOfMeasures.Columns.Add("Tenon Type", GetType(System.String))
            dtAttributeCodes_with_UnitOfMeasures.Columns.Add("Allocate Percentage", GetType(System.String))
            dtAttributeCodes_with_UnitOfMeasures.Columns.Add("Actual Allocation Method", GetType(System.String))
            ' Walks every row from last to first; no rows are added or removed, so the direction
            ' does not change the result.
            For idx As Integer = dtAttributeCodes_with_UnitOfMeasures.Rows.Count - 1 To 0 Step -1

                ' Any failure while loading or searching this row's XML is swallowed, so
                ' unreadable XML leaves only the three instruction columns DBNull and the row
                ' still gets its unit and associated code below.
                Try
                    Dim MultiLevelBOMXML As New System.Xml.XmlDocument
                    ' The XML step is skipped when MultiLevelBOM is DBNull or empty text, since
                    ' LoadXml cannot parse an empty string.
                    If Not IsDBNull(dtAttributeCodes_with_UnitOfMeasures.Rows(idx)("MultiLevelBOM")) AndAlso dtAttributeCodes_with_UnitOfMeasures.Rows(idx)("MultiLevelBOM").ToString <> "" Then
                        MultiLevelBOMXML.LoadXml(dtAttributeCodes_with_UnitOfMeasures.Rows(idx)("MultiLevelBOM").ToString)
                        Dim objNode As System.Xml.XmlNode = Nothing
                        ' The leading // lets MultiLevelBillOfMaterials sit at any depth.
                        ' SelectSingleNode returns the first instruction in document order whose
                        ' name child equals 'Tenon Type' exactly, so a BOM with several windows
                        ' contributes only its first match; the two lookups below follow the same
                        ' rule.
                        objNode = MultiLevelBOMXML.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Tenon Type']/value")
                        If Not objNode Is Nothing Then dtAttributeCodes_with_UnitOfMeasures.Rows(idx)("Tenon Type") = objNode.InnerText
                        objNode = MultiLevelBOMXML.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Allocate Percentage']/value")
                        If Not objNode Is Nothing Then dtAttributeCodes_with_UnitOfMeasures.Rows(idx)("Allocate Percentage") = objNode.InnerText
                        objNode = MultiLevelBOMXML.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Actual Allocation Method']/value")
                        If Not objNode Is Nothing Then dtAttributeCodes_with_UnitOfMeasures.Rows(idx)("Actual Allocation Method") = objNode.InnerText
                    End If
                Catch

                End Try

                ' The raw UOM cell may be DBNull; the converter turns that into "" and anything
                ' else into its first two characters, upper-cased and trimmed.
                dtAttributeCodes_with_UnitOfMeasures.Rows(idx)("UnitOfMeasure") = BOM_Convert_UOM_To_UnitOfMeasure(dtAttributeCodes_with_UnitOfMeasures.Rows(idx)("UOM"))

                ' One extra query per item row finds the secondary item masters linked to it
                ' through Milenix_AssociatedItemMasters, applying the same obsolete, deleted and
                ' ItemType rules to the secondary item.
                strSQL = New System.Text.StringBuilder
                strSQL.Append(" SELECT SIM.Code")
                strSQL.Append(" FROM Milenix_ItemMasters SIM")
                strSQL.Append(" JOIN Milenix_AssociatedItemMasters AIM")
                strSQL.Append(" ON SIM.ID = AIM.SecondaryItemMasterID")
                strSQL.Append(" JOIN Milenix_ItemMasters PIM")
                strSQL.Append(" ON AIM.PrimaryItemMasterID = PIM.ID")
                strSQL.Append(" WHERE")
                ' The parent item's ID is formatted into the text as a quoted literal.
                strSQL.Append(String.Format(" PIM.ID = '{0}' AND ", dtAttributeCodes_with_UnitOfMeasures.Rows(idx)("ID")))
                If oLibrary.DataAccess.DataAccessSQLConnectionType = 1 Then
                    strSQL.Append(" IFNULL(SIM.ObsoleteDate, DATE('now', '+1 days')) > DATE('now') AND SIM.IsDeleted = 0 AND SIM.ItemType <> 3 AND SIM.ItemType <> 4")
                Else
                    strSQL.Append(" ISNULL(SIM.ObsoleteDate, DATEADD(d, 1, CURRENT_TIMESTAMP)) > CURRENT_TIMESTAMP AND SIM.IsDeleted = 0 AND SIM.ItemType <> 3 AND SIM.ItemType <> 4")
                End If
                Dim tbl_AssociatedItemMasterCode As DataTable = Nothing
                Call FillAttributeDataset(strSQL.ToString(), tbl_AssociatedItemMasterCode, oLibrary)
                Dim tbl_AssociatedItemMasterCode_with_UnitOfMeasures As DataTable = tbl_AssociatedItemMasterCode.Copy
                ' With no ORDER BY, which associated code comes first is up to the database; with
                ' none found, the column stays DBNull.
                If tbl_AssociatedItemMasterCode_with_UnitOfMeasures.Rows.Count > 0 Then
                    dtAttributeCodes_with_UnitOfMeasures.Rows(idx)("FirstAssociatedItemMastersCode") = tbl_AssociatedItemMasterCode_with_UnitOfMeasures.Rows(0).Item("Code")
                End If
            Next


            ' ID, UOM and MultiLevelBOM are left out of the result, and UnitOfMeasure stands in
            ' place of UOM.
            oColumns = New String() {"Code", "Length", "Purchase", "MilenixInventoryMethod", "UnitOfMeasure", "Planner", "Field1", "SpecialOrder", "FirstAssociatedItemMastersCode", "Tenon Type", "Allocate Percentage", "Actual Allocation Method"}


            strFiterBy = ""
            strAttributeCodes = ""
            ' Empty filter and sort keep all current rows in table order; ToTable with False keeps
            ' duplicate rows and copies only the listed columns, in the listed order.
            lview = New DataView(dtAttributeCodes_with_UnitOfMeasures, strFiterBy, strAttributeCodes, DataViewRowState.CurrentRows)

            BOM_GetPaintedExtrusionPartNumber = lview.ToTable("Results", False, oColumns)

        Catch ex As Exception
            ' Any failure, including one from FillAttributeDataset or a missing column, leaves
            ' through GenerateStandardPKError, which is given this method and the caught
            ' exception.
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)

        End Try
        ' Returns the table assigned to the function name inside the Try; this line is reached
        ' only when no exception was thrown.
        Return BOM_GetPaintedExtrusionPartNumber
    End Function


    ''' <summary>
    ''' Only Nothing is checked, but DBNull.Value converts through ToString to "", so it also yields
    ''' "". Left does not fail on text shorter than two characters. Example: "each" gives "EA", and
    ''' " f" gives " F", which trims to "F".
    ''' </summary>
    Public Shared Function BOM_Convert_UOM_To_UnitOfMeasure(ByRef oObject As Object) As String
        Dim strReturnValue As String = ""

        If Not oObject Is Nothing Then
            strReturnValue = Trim(Left(oObject.ToString.ToUpper, 2))
        End If


        Return strReturnValue
    End Function


    ''' <summary>
    ''' Returns the purchase description instructions stored for one item code under one parent
    ''' branch name, both matched exactly, ordered by Sequence ascending; Sequence drives the order
    ''' but is not a result column.
    ''' </summary>
    Public Shared Function BOM_GetPurchaseDescriptions(ByVal oLibrary As AVSALibrary, ByVal parentBranch As String, ByVal code As String) As DataTable
        Dim oColumns() As String
        Dim lview As DataView
        Dim strFiterBy As String
        Dim strAttributeCodes As String
        Dim dtAttributeCodes As DataTable
        Try
            Dim strSQL As System.Text.StringBuilder = New System.Text.StringBuilder
            strSQL.Append(" SELECT Name, Value, InstructionType, Suppress, Expression, Sequence FROM Milenix_PurchaseDescriptions")
            strSQL.Append(" WHERE ParentBranchName = '" & Replace(parentBranch, "'", "''") & "'" _
                          & " AND ItemCode = '" & Replace(code, "'", "''") & "'")
            dtAttributeCodes = Nothing
            Call FillAttributeDataset(strSQL.ToString(), dtAttributeCodes, oLibrary)
            oColumns = New String() {"Name", "Value", "InstructionType", "Suppress", "Expression"}
            strFiterBy = ""
            strAttributeCodes = "Sequence"
            lview = New DataView(dtAttributeCodes, strFiterBy, strAttributeCodes, DataViewRowState.CurrentRows)
            BOM_GetPurchaseDescriptions = lview.ToTable("Results", False, oColumns)
        Catch ex As Exception
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)
        End Try
        Return BOM_GetPurchaseDescriptions
    End Function


    ''' <summary>
    ''' Returns the ID of each workstation whose Name equals WorkstationName exactly, so a repeated
    ''' name gives several rows and no match gives none. The table reaches the caller through the
    ''' assignment to the function name.
    ''' </summary>
    Public Shared Function BOM_GetWorkstationIDByName(ByVal oLibrary As AVSALibrary, ByVal WorkstationName As String) As DataTable

        Dim oColumns() As String
        Dim lview As DataView
        Dim strFiterBy As String
        Dim strAttributeCodes As String
        Dim dtAttributeCodes As DataTable

        Try
            Dim strSQL As System.Text.StringBuilder = New System.Text.StringBuilder
            strSQL.Append(" SELECT ID FROM Milenix_Workstations")
            strSQL.Append(String.Format(" WHERE Name = '{0}'", Replace(WorkstationName, "'", "''")))

            dtAttributeCodes = Nothing
            Call FillAttributeDataset(strSQL.ToString(), dtAttributeCodes, oLibrary)

            oColumns = New String() {"ID"}

            strFiterBy = ""
            strAttributeCodes = ""
            lview = New DataView(dtAttributeCodes, strFiterBy, strAttributeCodes, DataViewRowState.CurrentRows)

            BOM_GetWorkstationIDByName = lview.ToTable("Results", False, oColumns)

        Catch ex As Exception
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)

        End Try

    End Function


    ''' <summary>
    ''' Loads every workstation that joins to a department, branch and master schedule, one row per
    ''' workstation and schedule pair, and filters in memory afterwards. Null Name, LocationType and
    ''' SequenceNumber are replaced in SQL by '' or 0, so the DataView filter never meets a null.
    ''' </summary>
    Public Shared Function BOM_GetWorkstationDepartmentLocations(ByVal oLibrary As AVSALibrary, ByVal SuppressNonManufacturing As Boolean, ByVal SequenceNumber As Integer) As DataTable

        Dim oColumns() As String
        Dim lview As DataView
        Dim strFiterBy As String
        Dim strAttributeCodes As String
        Dim dtAttributeCodes As DataTable

        Try
            Dim strSQL As System.Text.StringBuilder = New System.Text.StringBuilder
            If oLibrary.DataAccess.DataAccessSQLConnectionType = 1 Then
                strSQL.Append(" SELECT W.ID, IFNULL(W.Name,'') AS Name, D.BranchID, B.BranchCode, B.ParentBranchID, IFNULL(B.LocationType,0) AS LocationType, IFNULL(MS.SequenceNumber,0) AS SequenceNumber")
            Else
                strSQL.Append(" SELECT W.ID, ISNULL(W.Name,'') AS Name, D.BranchID, B.BranchCode, B.ParentBranchID, ISNULL(B.LocationType,0) AS LocationType, ISNULL(MS.SequenceNumber,0) AS SequenceNumber")
            End If
            strSQL.Append(" FROM Milenix_Workstations W")
            strSQL.Append(" JOIN Milenix_Departments D")
            strSQL.Append(" ON W.DeptID = D.DepartmentID")
            strSQL.Append(" JOIN Milenix_Branches B")
            strSQL.Append(" ON D.BranchID = B.BranchID")
            strSQL.Append(" JOIN Milenix_MasterScheduleWorkstations MSW")
            strSQL.Append(" ON W.ID = MSW.WorkstationID")
            strSQL.Append(" JOIN Milenix_MasterSchedules MS")
            strSQL.Append(" ON MSW.MasterScheduleID = MS.MasterScheduleID")

            dtAttributeCodes = Nothing
            Call FillAttributeDataset(strSQL.ToString(), dtAttributeCodes, oLibrary)

            oColumns = New String() {"ID", "Name", "BranchID", "BranchCode", "ParentBranchID", "LocationType", "SequenceNumber"}

            strFiterBy = ""
            ' Example: SuppressNonManufacturing True with SequenceNumber 5 builds "LocationType <
            ' 2 AND SequenceNumber = 5"; False with 0 builds an empty filter that keeps every row.
            If SuppressNonManufacturing = True Then
                strFiterBy = "LocationType < 2"
            End If

            ' A SequenceNumber of 0 means no sequence filter, so rows whose sequence is 0 or null
            ' cannot be selected by themselves.
            If SequenceNumber <> 0 Then
                If strFiterBy <> "" Then strFiterBy &= " AND "
                strFiterBy &= "SequenceNumber = " & SequenceNumber.ToString
            End If

            ' Rows come back sorted by workstation Name ascending.
            strAttributeCodes = "Name"
            lview = New DataView(dtAttributeCodes, strFiterBy, strAttributeCodes, DataViewRowState.CurrentRows)

            BOM_GetWorkstationDepartmentLocations = lview.ToTable("Results", False, oColumns)

        Catch ex As Exception
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)

        End Try

    End Function


    ''' <summary>
    ''' Same joins limited to one workstation, giving one row per master schedule it belongs to.
    ''' Here nulls come back as DBNull, so the in-memory filter wraps LocationType in ISNULL to
    ''' count a null type as 0 and keep that row.
    ''' </summary>
    Public Shared Function BOM_GetWorkstationDepartmentLocations(ByVal oLibrary As AVSALibrary, ByVal WorkstationID As Integer, ByVal SuppressNonManufacturing As Boolean) As DataTable

        Dim oColumns() As String
        Dim lview As DataView
        Dim strFiterBy As String
        Dim strAttributeCodes As String
        Dim dtAttributeCodes As DataTable

        Try
            Dim strSQL As System.Text.StringBuilder = New System.Text.StringBuilder
            strSQL.Append(" SELECT W.ID, W.Name, D.BranchID, B.BranchCode, B.ParentBranchID, B.LocationType, MS.SequenceNumber")
            strSQL.Append(" FROM Milenix_Workstations W")
            strSQL.Append(" JOIN Milenix_Departments D")
            strSQL.Append(" ON W.DeptID = D.DepartmentID")
            strSQL.Append(" JOIN Milenix_Branches B")
            strSQL.Append(" ON D.BranchID = B.BranchID")
            strSQL.Append(" JOIN Milenix_MasterScheduleWorkstations MSW")
            strSQL.Append(" ON W.ID = MSW.WorkstationID")
            strSQL.Append(" JOIN Milenix_MasterSchedules MS")
            strSQL.Append(" ON MSW.MasterScheduleID = MS.MasterScheduleID")
            strSQL.Append(String.Format(" WHERE W.ID = '{0}'", WorkstationID))

            dtAttributeCodes = Nothing
            Call FillAttributeDataset(strSQL.ToString(), dtAttributeCodes, oLibrary)

            oColumns = New String() {"ID", "Name", "BranchID", "BranchCode", "ParentBranchID", "LocationType", "SequenceNumber"}

            strFiterBy = ""
            If SuppressNonManufacturing = True Then
                strFiterBy = "ISNULL(LocationType, 0) < 2"
            End If

            ' Highest SequenceNumber first, so a workstation in schedules with sequence 3 and 7
            ' returns the sequence-7 row first.
            strAttributeCodes = "SequenceNumber DESC"
            lview = New DataView(dtAttributeCodes, strFiterBy, strAttributeCodes, DataViewRowState.CurrentRows)

            BOM_GetWorkstationDepartmentLocations = lview.ToTable("Results", False, oColumns)

        Catch ex As Exception
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)

        End Try

    End Function


    ''' <summary>
    ''' Returns branches whose IntegrationID contains the given text anywhere. Empty text matches
    ''' every branch with a non-null IntegrationID. Only branches whose parent exists in
    ''' Milenix_ParentBranches are returned.
    ''' </summary>
    Public Shared Function BOM_GetBranchesByIntegrationID(ByVal oLibrary As AVSALibrary, ByVal strIntegrationID As String, ByVal lParentBranchIDs As List(Of Integer)) As DataTable

        'Function to retrieve Branch information from Milenix_Branches Table

        Dim oColumns() As String
        Dim lview As DataView
        Dim strFiterBy As String
        Dim strAttributeCodes As String
        Dim dtAttributeCodes As DataTable

        Try

            ' Example: a list holding 4 and 9 becomes "'4', '9'". Nothing or an empty list leaves
            ' the string empty, the IN clause below is skipped, and every parent branch qualifies.
            Dim strParentBranchIDs As String = ""
            If Not lParentBranchIDs Is Nothing Then
                For Each TempParentBranchID As Integer In lParentBranchIDs
                    If strParentBranchIDs <> "" Then strParentBranchIDs &= ", "
                    strParentBranchIDs &= "'" & CStr(TempParentBranchID) & "'"
                Next
            End If

            Dim strSQL As System.Text.StringBuilder = New System.Text.StringBuilder
            strSQL.Append(" SELECT B.BranchID, B.BranchCode, B.Name, B.LocationType, B.IsActive, B.ParentBranchID, B.IntegrationID")
            strSQL.Append(" FROM Milenix_Branches B")
            strSQL.Append(" JOIN Milenix_ParentBranches PB")
            strSQL.Append(" ON B.ParentBranchID = PB.BranchID")
            ' The text sits between % wildcards, so any % or _ inside it also acts as a wildcard.
            strSQL.Append(String.Format(" WHERE B.IntegrationID LIKE '%{0}%'", Replace(strIntegrationID, "'", "''")))
            If strParentBranchIDs <> "" Then
                strSQL.Append(" AND B.ParentBranchID IN (" & strParentBranchIDs & ")")
            End If

            dtAttributeCodes = Nothing
            Call FillAttributeDataset(strSQL.ToString(), dtAttributeCodes, oLibrary)

            oColumns = New String() {"BranchID", "BranchCode", "Name", "LocationType", "IsActive", "ParentBranchID", "IntegrationID"}

            strFiterBy = ""
            strAttributeCodes = ""
            lview = New DataView(dtAttributeCodes, strFiterBy, strAttributeCodes, DataViewRowState.CurrentRows)

            BOM_GetBranchesByIntegrationID = lview.ToTable("Results", False, oColumns)

        Catch ex As Exception
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)

        End Try

    End Function


    Public Shared Function BOM_GetBranchInfoByBranchCode(ByVal oLibrary As AVSALibrary, ByVal strBranchCode As String) As DataTable

        'Function to retrieve Branch information from Milenix_Branches Table

        Dim oColumns() As String
        Dim lview As DataView
        Dim strFiterBy As String
        Dim strAttributeCodes As String
        Dim dtAttributeCodes As DataTable

        Try
            Dim strSQL As System.Text.StringBuilder = New System.Text.StringBuilder
            ' Exact BranchCode match with no parent join, so unlike BOM_GetBranchesByIntegrationID
            ' a branch is returned even when its parent is missing from Milenix_ParentBranches.
            strSQL.Append(" SELECT BranchID, BranchCode, Name, LocationType, IsActive, ParentBranchID, IntegrationID FROM Milenix_Branches")
            strSQL.Append(String.Format(" WHERE BranchCode = '{0}'", Replace(strBranchCode, "'", "''")))

            dtAttributeCodes = Nothing
            Call FillAttributeDataset(strSQL.ToString(), dtAttributeCodes, oLibrary)

            oColumns = New String() {"BranchID", "BranchCode", "Name", "LocationType", "IsActive", "ParentBranchID", "IntegrationID"}

            strFiterBy = ""
            strAttributeCodes = ""
            lview = New DataView(dtAttributeCodes, strFiterBy, strAttributeCodes, DataViewRowState.CurrentRows)

            BOM_GetBranchInfoByBranchCode = lview.ToTable("Results", False, oColumns)

        Catch ex As Exception
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)

        End Try

    End Function


    ''' <summary>
    ''' Reads parent branches limited to the listed IDs, which are quoted the same way as in
    ''' BOM_GetBranchesByIntegrationID; Nothing or an empty list returns every parent branch.
    ''' </summary>
    Public Shared Function BOM_GetParentBranchInfo(ByVal oLibrary As AVSALibrary, ByVal lParentBranchIDs As List(Of Integer)) As DataTable
        Dim oColumns() As String
        Dim lview As DataView
        Dim strFiterBy As String
        Dim strAttributeCodes As String
        Dim dtAttributeCodes As DataTable

        Try
            Dim strParentBranchIDs As String = ""
            If Not lParentBranchIDs Is Nothing Then
                For Each TempParentBranchID As Integer In lParentBranchIDs
                    If strParentBranchIDs <> "" Then strParentBranchIDs &= ", "
                    strParentBranchIDs &= "'" & CStr(TempParentBranchID) & "'"
                Next
            End If

            Dim strSQL As System.Text.StringBuilder = New System.Text.StringBuilder
            strSQL.Append(" SELECT BranchID, BranchCode, Name, IsActive, IntegrationID FROM Milenix_ParentBranches")

            If strParentBranchIDs <> "" Then
                strSQL.Append(" WHERE BranchID IN (" & strParentBranchIDs & ")")
            End If

            dtAttributeCodes = Nothing
            Call FillAttributeDataset(strSQL.ToString(), dtAttributeCodes, oLibrary)

            oColumns = New String() {"BranchID", "BranchCode", "Name", "IsActive", "IntegrationID"}

            strFiterBy = ""
            strAttributeCodes = ""
            lview = New DataView(dtAttributeCodes, strFiterBy, strAttributeCodes, DataViewRowState.CurrentRows)

            BOM_GetParentBranchInfo = lview.ToTable("Results", False, oColumns)

        Catch ex As Exception
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)

        End Try

    End Function


    Public Shared Function BOM_GetParentBranchInfoByName(ByVal oLibrary As AVSALibrary, ByVal strParentBranchName As String) As DataTable
        Dim oColumns() As String
        Dim lview As DataView
        Dim strFiterBy As String
        Dim strAttributeCodes As String
        Dim dtAttributeCodes As DataTable

        Try
            Dim strSQL As System.Text.StringBuilder = New System.Text.StringBuilder
            strSQL.Append(" SELECT BranchID, BranchCode, Name, IsActive, IntegrationID FROM Milenix_ParentBranches")
            ' LIKE with no added wildcards matches the whole name, but a % or _ in the argument
            ' widens the match.
            strSQL.Append(" WHERE Name LIKE '" & Replace(strParentBranchName, "'", "''") & "'")
            dtAttributeCodes = Nothing
            Call FillAttributeDataset(strSQL.ToString(), dtAttributeCodes, oLibrary)

            oColumns = New String() {"BranchID", "BranchCode", "Name", "IsActive", "IntegrationID"}

            strFiterBy = ""
            strAttributeCodes = ""
            lview = New DataView(dtAttributeCodes, strFiterBy, strAttributeCodes, DataViewRowState.CurrentRows)

            BOM_GetParentBranchInfoByName = lview.ToTable("Results", False, oColumns)

        Catch ex As Exception
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)

        End Try

    End Function


    Public Shared Function BOM_GetSubLocationsByBinLocation(ByVal oLibrary As AVSALibrary, ByVal strBinLocationFromIM As String) As DataTable

        Dim oColumns() As String
        Dim lview As DataView
        Dim strFiterBy As String
        Dim strAttributeCodes As String
        Dim dtAttributeCodes As DataTable

        Try
            'first, setup the list of BranchSubLocations to search for
            Dim lstSearchFor As List(Of String) = New List(Of String)

            If Not (strBinLocationFromIM Is Nothing) Then
                ' Example: entries that come out of escaping and trimming as "A1", "*B2", "" and
                ' "A1" give the search list A1, *B2, B2. A starred entry is searched both with and
                ' without its leading star, blanks are dropped, and repeats are kept once by a
                ' case-sensitive Contains.
                For Each strItem As String In strBinLocationFromIM.Split(New Char() {";"c})
                    Dim strItemText As String = Trim(EscapeForSQL(strItem))
                    If strItemText <> "" Then
                        If Not lstSearchFor.Contains(strItemText) Then lstSearchFor.Add(strItemText)
                    End If
                    If strItemText.StartsWith("*") = True Then
                        strItemText = Right(strItemText, (strItemText.Length - 1))
                        If strItemText <> "" Then
                            If Not lstSearchFor.Contains(strItemText) Then lstSearchFor.Add(strItemText)
                        End If
                    End If
                Next
            End If

            Dim strSearchFor As String = ""
            For Each strItem As String In lstSearchFor
                If strSearchFor <> "" Then strSearchFor &= ", "
                ' Items are already escaped by EscapeForSQL and are only wrapped in quotes here.
                strSearchFor &= "'" & strItem & "'"
            Next

            ' An empty list becomes IN (''), which keeps the statement valid and matches only a
            ' sub-location whose name is empty.
            If strSearchFor = "" Then strSearchFor = "''"

            'Now, do the search...
            Dim strSQLbldr As New System.Text.StringBuilder
            ' Deleted sub-locations are not excluded; IsDeleted is returned so the caller can tell
            ' them apart.
            strSQLbldr.Append(" SELECT BSL.Name, BSL.Code, BSL.IsDeleted, B.BranchID, B.IntegrationID, B.ParentBranchID, PB.Name AS [ParentBranchName], PB.BranchCode AS [ParentBranchCode]")
            strSQLbldr.Append(" FROM Milenix_BranchSubLocations BSL")
            strSQLbldr.Append(" JOIN Milenix_Branches B")
            strSQLbldr.Append(" ON BSL.BranchID = B.BranchID")
            strSQLbldr.Append(" JOIN Milenix_ParentBranches PB")
            strSQLbldr.Append(" ON B.ParentBranchID = PB.BranchID")
            strSQLbldr.Append(" WHERE BSL.Name")
            If oLibrary.DataAccess.DataAccessSQLConnectionType = 1 Then
                ' In the first dialect NOCASE makes the name match case-insensitive; otherwise
                ' case handling follows the database's own collation.
                strSQLbldr.Append(" COLLATE NOCASE")
            End If
            strSQLbldr.Append(" IN (" & strSearchFor & ")")

            dtAttributeCodes = Nothing
            Call FillAttributeDataset(strSQLbldr.ToString(), dtAttributeCodes, oLibrary)

            oColumns = New String() {"Name", "Code", "IsDeleted", "BranchID", "IntegrationID", "ParentBranchID", "ParentBranchName", "ParentBranchCode"}

            strFiterBy = ""
            strAttributeCodes = ""
            lview = New DataView(dtAttributeCodes, strFiterBy, strAttributeCodes, DataViewRowState.CurrentRows)

            BOM_GetSubLocationsByBinLocation = lview.ToTable("Results", False, oColumns)

        Catch ex As Exception
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)

        End Try

    End Function


    ''' <summary>
    ''' Returns one row per item location of the item whose Code equals code exactly, with its
    ''' branch and parent branch; a location whose branch or parent branch is missing drops out of
    ''' the joins.
    ''' </summary>
    Public Shared Function BOM_GetItemLocationsFromItemMasters(ByVal oLibrary As AVSALibrary, ByVal code As String, ByVal ReturnDefaultOnly As Boolean) As DataTable
        ' This function used to collect inofmation about the available
        ' item locations so they can be displayed to the users or
        ' Scheduled if required to the correct location.
        Dim oColumns() As String
        Dim lview As DataView
        Dim strFiterBy As String
        Dim strAttributeCodes As String
        Dim dtAttributeCodes As DataTable

        Try
            Dim strSQLbldr As New System.Text.StringBuilder
            strSQLbldr.Append(" SELECT B.BranchID, B.Name, B.BranchCode, B.LocationType, IL.DefaultLocation, B.ParentBranchID, PB.Name AS [ParentBranchName], PB.BranchCode AS [ParentBranchCode]")
            strSQLbldr.Append(" FROM Milenix_Branches B")
            strSQLbldr.Append(" JOIN Milenix_ParentBranches PB")
            strSQLbldr.Append(" ON B.ParentBranchID = PB.BranchID")
            strSQLbldr.Append(" JOIN Milenix_ItemLocations IL")
            strSQLbldr.Append(" ON B.BranchID = IL.BranchID")
            strSQLbldr.Append(" JOIN Milenix_ItemMasters IM")
            strSQLbldr.Append(" ON IL.ItemMasterID = IM.ID")
            strSQLbldr.Append(String.Format(" WHERE Code = '{0}'", Replace(code, "'", "''")))

            dtAttributeCodes = Nothing
            Call FillAttributeDataset(strSQLbldr.ToString(), dtAttributeCodes, oLibrary)

            oColumns = New String() {"BranchID", "Name", "BranchCode", "LocationType", "DefaultLocation", "ParentBranchID", "ParentBranchName", "ParentBranchCode"}

            strFiterBy = ""
            ' The filter keeps only rows whose DefaultLocation compares equal to 1, so an item
            ' with no flagged location gives an empty table.
            If ReturnDefaultOnly = True Then
                'just return the default location
                strFiterBy = "DefaultLocation = 1"
            End If

            strAttributeCodes = ""
            lview = New DataView(dtAttributeCodes, strFiterBy, strAttributeCodes, DataViewRowState.CurrentRows)

            BOM_GetItemLocationsFromItemMasters = lview.ToTable("Results", False, oColumns)


        Catch ex As Exception
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)

        End Try

    End Function


    ''' <summary>
    ''' Picks at most one vendor part row for the item's default location, using TOP 1 in the SQL
    ''' Server style and LIMIT 1 in the first dialect.
    ''' </summary>
    Public Shared Function BOM_GetDefaultVedorPartLocationFromItemMasters(ByVal oLibrary As AVSALibrary, ByVal code As String) As DataTable

        ' This function used to collect inofmation about the default vendor part location.
        Dim oColumns() As String
        Dim lview As DataView
        Dim strFiterBy As String
        Dim strAttributeCodes As String
        Dim dtAttributeCodes As DataTable

        Try
            Dim strSQLbldr As New System.Text.StringBuilder
            strSQLbldr.Append(" SELECT")

            If oLibrary.DataAccess.DataAccessSQLConnectionType <> 1 Then
                strSQLbldr.Append(" TOP 1")
            End If

            strSQLbldr.Append(" VPL.ItemMasterID, VPL.BranchID, VPL.VendorID, VPL.BaseCost, VPL.WarehouseID, VPL.VendorPartNumber, VPL.LeadTime")
            strSQLbldr.Append(" FROM Milenix_ItemMasters IM")
            strSQLbldr.Append(" JOIN Milenix_ItemLocations IL")
            strSQLbldr.Append(" ON IM.ID = IL.ItemMasterID")
            strSQLbldr.Append(" JOIN Milenix_VendorPartLocations VPL")
            ' Vendor part rows are joined on the item and on the location's branch, so VPL.BranchID
            ' is the default location's branch.
            strSQLbldr.Append(" ON VPL.ItemMasterID = IM.ID AND VPL.BranchID = IL.BranchID")
            strSQLbldr.Append(String.Format(" WHERE IM.Code = '{0}'", Replace(code, "'", "''")))

            If oLibrary.DataAccess.DataAccessSQLConnectionType = 1 Then
                ' A null DefaultLocation counts as 0, so only locations flagged 1 qualify. Each
                ' flagged location pairs with every vendor row at its branch before TOP or LIMIT
                ' keeps one.
                strSQLbldr.Append(" AND IFNULL(IL.DefaultLocation, 0) = 1")

            Else
                strSQLbldr.Append(" AND ISNULL(IL.DefaultLocation, 0) = 1")

            End If


            ' Rows from the location's default vendor sort first, then longer LeadTime first.
            ' Example: vendors A with lead time 5 and B with lead time 10, where the default
            ' vendor is A, give A; if neither is the default, B wins, as a null DefaultVendorID
            ' never equals a vendor.
            strSQLbldr.Append(" ORDER BY CASE WHEN IL.DefaultVendorID = VPL.VendorID THEN 0 ELSE 1 END, VPL.LeadTime DESC")

            If oLibrary.DataAccess.DataAccessSQLConnectionType = 1 Then
                strSQLbldr.Append(" LIMIT 1")
            End If

            dtAttributeCodes = Nothing
            Call FillAttributeDataset(strSQLbldr.ToString(), dtAttributeCodes, oLibrary)

            ' An item with no default location, or with no vendor row at that location's branch,
            ' yields no rows.
            oColumns = New String() {"ItemMasterID", "BranchID", "VendorID", "BaseCost", "WarehouseID", "VendorPartNumber", "LeadTime"}

            strFiterBy = ""

            strAttributeCodes = ""
            lview = New DataView(dtAttributeCodes, strFiterBy, strAttributeCodes, DataViewRowState.CurrentRows)

            BOM_GetDefaultVedorPartLocationFromItemMasters = lview.ToTable("Results", False, oColumns)


        Catch ex As Exception
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)

        End Try

    End Function

#End Region 'BOM

End Class
