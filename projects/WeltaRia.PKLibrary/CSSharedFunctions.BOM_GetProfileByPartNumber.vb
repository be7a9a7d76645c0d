' Looks up item-master records and reshapes them into report-ready DataTables for
' bill-of-materials work. Each lookup builds SQL text with apostrophes doubled and picks SQLite or
' non-SQLite date syntax so that only items that are not obsolete or deleted are read through
' FillAttributeDataset. Most lookups then parse each row's MultiLevelBOM XML into added columns. A
' DataView applies the caller's criteria as a RowFilter formatted with the invariant culture,
' sorts, and projects a "Results" table with a fixed column list. The mill and purchased-part
' lookups are thin overloads over the six-argument BOM_GetPaintedExtrusionPartNumber, and errors
' that reach a function's outer handler are rethrown through GenerateStandardPKError.
Option Explicit On

Imports System.Xml
Imports WeltaRia
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.Data

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary
#Region "Public Functions - BOM"
    ''' <summary>
    ''' Returns the item-group name of every item master whose Code equals the given code, in a
    ''' single column renamed to "Profile". No match yields an empty table. Several matches yield
    ''' one row each.
    ''' </summary>
    Public Shared Function BOM_GetProfileByPartNumber(ByVal oLibrary As AVSALibrary, ByVal code As String) As DataTable
        Try
            Dim DBFields As String()
            Dim MyDataView As DataView
            Dim RowFilter As String
            Dim ProfileTable As DataTable
            Dim SQL As System.Text.StringBuilder
            Dim SortKey As String
            Dim uniqueValues As DataTable

            SQL = New System.Text.StringBuilder
            SQL.Append(" SELECT IG.Name FROM Milenix_ItemMasters IM")

            SQL.Append(" JOIN Milenix_ItemGroups IG")
            SQL.Append(" ON IM.GroupID = IG.GroupID")

            ' Apostrophes in the code are doubled so the value stays one SQL string literal, e.g.
            ' A'1 becomes 'A''1'.
            SQL.Append(" WHERE Code = '" & Replace(code, "'", "''") & "'")

            ProfileTable = Nothing
            FillAttributeDataset(SQL.ToString(), ProfileTable, oLibrary)

            ' The rename below is done on a copy, so the column in ProfileTable keeps the name
            ' Name.
            uniqueValues = ProfileTable.Copy()

            ' The rename must come before the projection, because ToTable looks columns up by the
            ' names listed in DBFields.
            uniqueValues.Columns("Name").ColumnName = "Profile"

            DBFields = New String() {"Profile"}
            RowFilter = ""
            SortKey = ""
            ' With an empty filter and sort the view passes every current row in its existing
            ' order.
            MyDataView = New DataView(uniqueValues, RowFilter, SortKey, DataViewRowState.CurrentRows)
            ' Distinct is False, so repeated group names are all kept in the result.
            BOM_GetProfileByPartNumber = MyDataView.ToTable("Results", False, DBFields)
        Catch ex As Exception
            ' Any failure in the query or the column handling is rethrown wrapped with the current
            ' method's reflection info.
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)
        End Try
    End Function

    ''' <summary>
    ''' Reads all active Cutstock items and pulls Class, Grade, Part Length, Profile, Species,
    ''' Thickness and Width out of each row's BOM XML. It then keeps rows matching the species and
    ''' class exactly and meeting the size bounds. minGrade works as a ceiling: a row passes only
    ''' when its Grade is less than or equal to it.
    ''' </summary>
    Public Shared Function BOM_GetCutstockParts(ByVal oLibrary As AVSALibrary, ByVal className As String, ByVal species As String, ByVal minGrade As Double, ByVal minLength As Double, ByVal minWidth As Double, ByVal minThickness As Double, ByVal maxWidth As Double, ByVal maxThickness As Double) As DataTable
        ' A negative minimum is raised to 0, so the filter becomes [Part Length] >= 0; for
        ' example, -5 lets through any part whose length is 0 or more.
        If minLength < 0 Then
            minLength = 0 'All length values are considered valid
        End If

        Dim DBFields As String()
        Dim MyDataView As DataView
        Dim RowFilter As String
        Dim SortKey As String
        Dim Attributes As DataTable
        Dim SQL As System.Text.StringBuilder
        Dim sortedItemMastersTable As DataTable

        Try
            SQL = New System.Text.StringBuilder
            SQL.Append(" SELECT Code, MultiLevelBOM")
            SQL.Append(" FROM Milenix_ItemMasters")
            SQL.Append(" WHERE")
            ' A null ObsoleteDate is replaced by tomorrow's date, so items without one always
            ' compare later than today and are kept. Items with a past or current ObsoleteDate are
            ' excluded, along with deleted rows and ItemType 3 or 4.
            If (oLibrary.DataAccess.DataAccessSQLConnectionType = SQLConnectionType.SQLite) Then
                SQL.Append(" Category = 'Cutstock' AND IFNULL(ObsoleteDate, DATE('now', '+1 days')) > DATE('now') AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4")
            Else
                SQL.Append(" Category = 'Cutstock' AND ISNULL(ObsoleteDate, DATEADD(d, 1, CURRENT_TIMESTAMP)) > CURRENT_TIMESTAMP AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4")
            End If

            Attributes = Nothing
            FillAttributeDataset(SQL.ToString(), Attributes, oLibrary)

            DBFields = New String() {"Code", "MultiLevelBOM"}
            RowFilter = ""
            SortKey = ""
            MyDataView = New DataView(Attributes, RowFilter, SortKey, DataViewRowState.CurrentRows)
            ' Only Code and the BOM XML are carried forward; all other attributes come from the
            ' XML below.
            sortedItemMastersTable = MyDataView.ToTable("Temp", False, DBFields)

            'Column containers for turning multi-level bom data into properly formned data to past into a report
            sortedItemMastersTable.Columns.Add("Class", GetType(String))
            ' Grade, Part Length, Thickness and Width are typed Double so the RowFilter compares
            ' them numerically rather than as text.
            sortedItemMastersTable.Columns.Add("Grade", GetType(Double))
            sortedItemMastersTable.Columns.Add("Part Length", GetType(Double))
            sortedItemMastersTable.Columns.Add("Profile", GetType(String))
            sortedItemMastersTable.Columns.Add("Species", GetType(String))
            sortedItemMastersTable.Columns.Add("Thickness", GetType(Double))
            sortedItemMastersTable.Columns.Add("Width", GetType(Double))
            sortedItemMastersTable.Columns.Add("Resaw In Cutting", GetType(String))
            sortedItemMastersTable.Columns.Add("Allocate Percentage", GetType(String))

            ' Rows are walked from last to first so RemoveAt(I) never shifts a row that has not
            ' been visited yet; removing index 2 of three rows leaves indices 0 and 1 in place.
            For I = sortedItemMastersTable.Rows.Count - 1 To 0 Step -1

                Try
                    Dim multilevelDoc As New XmlDocument
                    Dim MLNode As XmlNode

                    'Populating the container columns with the correct data from the multi-level bom
                    If IsDBNull(sortedItemMastersTable.Rows(I).Item("MultiLevelBOM")) OrElse sortedItemMastersTable.Rows(I).Item("MultiLevelBOM").ToString = "" Then
                        ' Rows with no BOM XML cannot supply the required attributes and are
                        ' dropped.
                        sortedItemMastersTable.Rows.RemoveAt(I)
                        Continue For
                    End If

                    ' Malformed XML makes LoadXml throw, and the Catch below then removes the row.
                    multilevelDoc.LoadXml(sortedItemMastersTable.Rows(I).Item("MultiLevelBOM").ToString)

                    MLNode = Nothing
                    ' Each of the seven required instructions must exist, or the row is removed
                    ' and the loop moves on. SelectSingleNode returns the first match in document
                    ' order, so if the XML has several BOMs, only the first instruction with that
                    ' name is read.
                    MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Class']/value") : If MLNode Is Nothing Then sortedItemMastersTable.Rows.RemoveAt(I) : Continue For Else sortedItemMastersTable.Rows(I).Item("Class") = MLNode.InnerText
                    ' Double.Parse throws on non-numeric text, which sends the row to the Catch
                    ' and removes it.
                    MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Grade']/value") : If MLNode Is Nothing Then sortedItemMastersTable.Rows.RemoveAt(I) : Continue For Else sortedItemMastersTable.Rows(I).Item("Grade") = Double.Parse(MLNode.InnerText)
                    MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Part Length']/value") : If MLNode Is Nothing Then sortedItemMastersTable.Rows.RemoveAt(I) : Continue For Else sortedItemMastersTable.Rows(I).Item("Part Length") = Double.Parse(MLNode.InnerText)
                    MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Profile']/value") : If MLNode Is Nothing Then sortedItemMastersTable.Rows.RemoveAt(I) : Continue For Else sortedItemMastersTable.Rows(I).Item("Profile") = MLNode.InnerText
                    MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Species']/value") : If MLNode Is Nothing Then sortedItemMastersTable.Rows.RemoveAt(I) : Continue For Else sortedItemMastersTable.Rows(I).Item("Species") = MLNode.InnerText
                    MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Thickness']/value") : If MLNode Is Nothing Then sortedItemMastersTable.Rows.RemoveAt(I) : Continue For Else sortedItemMastersTable.Rows(I).Item("Thickness") = Double.Parse(MLNode.InnerText)
                    MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Width']/value") : If MLNode Is Nothing Then sortedItemMastersTable.Rows.RemoveAt(I) : Continue For Else sortedItemMastersTable.Rows(I).Item("Width") = Double.Parse(MLNode.InnerText)

                    ' Allocate Percentage is optional here. When it is missing the cell stays
                    ' DBNull and the row is kept.
                    MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Allocate Percentage']/value")
                    If MLNode IsNot Nothing Then sortedItemMastersTable.Rows(I).Item("Allocate Percentage") = MLNode.InnerText
                Catch ex As Exception
                    ' Any error while loading or reading a row's XML drops that row, even if some
                    ' columns were already filled.
                    sortedItemMastersTable.Rows.RemoveAt(I)
                End Try
            Next

            ' These names set both which columns the result keeps and their order.
            DBFields = New String() {"Code", "Part Length", "Width", "Grade", "Thickness", "Profile", "Resaw In Cutting", "Allocate Percentage"}

            ' Upper bounds apply only when both maxThickness and maxWidth are positive. With
            ' maxThickness = 2 and maxWidth = 0, the second filter is used and neither ceiling
            ' applies.
            If maxThickness > 0 And maxWidth > 0 Then
                ' InvariantCulture makes numbers print with a period, as DataView expressions
                ' require; 1.5 stays "1.5" under any culture. Quotes in species and class are
                ' doubled for the expression literal, and [Part Length] is bracketed because of
                ' its space.
                RowFilter = String.Format(System.Globalization.CultureInfo.InvariantCulture, "Species = '{0}' AND Class = '{1}' AND [Part Length] >= {2} AND Width >= {3} AND Width <= {4} AND Grade <= {5} AND Thickness >= {6} AND Thickness <= {7}", Replace(species, "'", "''"), Replace(className, "'", "''"), minLength, minWidth, maxWidth, minGrade, minThickness, maxThickness)
            Else
                RowFilter = String.Format(System.Globalization.CultureInfo.InvariantCulture, "Species = '{0}' AND Class = '{1}' AND [Part Length] >= {2} AND Width >= {3} AND Grade <= {4} AND Thickness >= {5}", Replace(species, "'", "''"), Replace(className, "'", "''"), minLength, minWidth, minGrade, minThickness)
            End If

            ' Results list the thinnest first, then the narrowest and the shortest; among equal
            ' sizes the highest grade comes first.
            SortKey = "[Thickness] ASC, [Width] ASC, [Part Length] ASC, [Grade] DESC"
            MyDataView = New DataView(sortedItemMastersTable, RowFilter, SortKey, DataViewRowState.CurrentRows)
            BOM_GetCutstockParts = MyDataView.ToTable("Results", False, DBFields)
        Catch ex As Exception
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)
        End Try
    End Function

    ''' <summary>
    ''' Reads all active Wood Part Blank items and pulls six required instructions from each row's
    ''' BOM XML. It turns the stored purchase and manufacture flags into report text. It then keeps
    ''' rows whose template and both species match exactly and whose length and width meet the
    ''' minimums.
    ''' </summary>
    Public Shared Function BOM_GetWoodPartBlank(ByVal oLibrary As AVSALibrary, ByVal cutstockTemplate As String, ByVal intSpecies As String, ByVal extSpecies As String, ByVal minLength As Double, ByVal minWidth As Double) As DataTable
        ' A negative minimum is raised to 0, so every non-negative part length passes the length
        ' test.
        If minLength < 0 Then
            minLength = 0 'All length values are considered valid
        End If

        Dim DBFields As String()
        Dim MyDataView As DataView
        Dim RowFilter As String
        Dim SortKey As String
        Dim Attributes As DataTable
        Dim SQL As System.Text.StringBuilder
        Dim constantItemMastersTable As DataTable

        Try
            SQL = New System.Text.StringBuilder
            SQL.Append(" SELECT ID, Code, Manufactured, ManufacturedType, Purchase, MultiLevelBOM, SpecialOrder, MilenixInventoryMethod")
            SQL.Append(" FROM Milenix_ItemMasters")
            SQL.Append(" WHERE")
            If (oLibrary.DataAccess.DataAccessSQLConnectionType = SQLConnectionType.SQLite) Then
                SQL.Append(" Category = 'Wood Part Blank' AND IFNULL(ObsoleteDate, DATE('now', '+1 days')) > DATE('now') AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4")
            Else
                SQL.Append(" Category = 'Wood Part Blank' AND ISNULL(ObsoleteDate, DATEADD(d, 1, CURRENT_TIMESTAMP)) > CURRENT_TIMESTAMP AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4")
            End If

            Attributes = Nothing
            FillAttributeDataset(SQL.ToString(), Attributes, oLibrary)

            DBFields = New String() {"ID", "Code", "Manufactured", "ManufacturedType", "Purchase", "MultiLevelBOM", "SpecialOrder", "MilenixInventoryMethod"}
            RowFilter = ""
            SortKey = ""
            MyDataView = New DataView(Attributes, RowFilter, SortKey, DataViewRowState.CurrentRows)
            ' The projection keeps the flag columns so they can be turned into report text below.
            constantItemMastersTable = MyDataView.ToTable("Temp", False, DBFields)

            ' The stored flag columns are renamed first so the names Manufactured and Purchase can
            ' be reused for the string columns added next. Adding a column under a name that
            ' already exists would throw.
            constantItemMastersTable.Columns("Manufactured").ColumnName = "dbManufactured"
            constantItemMastersTable.Columns("Purchase").ColumnName = "dbPurchase"

            'Column containers for turning multi-level bom data into properly formned data to past into a report
            constantItemMastersTable.Columns.Add("Manufactured", GetType(String))
            constantItemMastersTable.Columns.Add("Purchase", GetType(String))
            constantItemMastersTable.Columns.Add("Allocate Percentage", GetType(String))
            'Reference columns used to compare against the design values for cutstock kits
            constantItemMastersTable.Columns.Add("Cutstock Template", GetType(String))
            constantItemMastersTable.Columns.Add("Exterior Species", GetType(String))
            constantItemMastersTable.Columns.Add("Interior Species", GetType(String))
            constantItemMastersTable.Columns.Add("Part Length", GetType(Double))
            constantItemMastersTable.Columns.Add("Part Width", GetType(Double))

            ' Rows are walked backward so RemoveAt(I) does not shift rows that are still to be
            ' processed.
            For I = constantItemMastersTable.Rows.Count - 1 To 0 Step -1
                Try
                    Dim multilevelDoc As New XmlDocument
                    Dim MLNode As XmlNode
                    Dim Manufactured As Boolean
                    Dim ManufacturedType As Boolean
                    Dim Purchase As Boolean
                    Dim IsSpecialOrder As Boolean

                    'Populating the container columns with the correct data from the multi-level bom
                    If IsDBNull(constantItemMastersTable.Rows(I).Item("MultiLevelBOM")) OrElse constantItemMastersTable.Rows(I).Item("MultiLevelBOM").ToString = "" Then
                        ' Without BOM XML none of the required instructions can be read, so the
                        ' row is dropped.
                        constantItemMastersTable.Rows.RemoveAt(I)
                        Continue For
                    End If

                    multilevelDoc.LoadXml(constantItemMastersTable.Rows(I).Item("MultiLevelBOM").ToString)
                    MLNode = Nothing

                    ' Unlike the cutstock lookup, Allocate Percentage is required here; all six
                    ' instructions must be present or the row is removed.
                    MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Allocate Percentage']/value") : If MLNode Is Nothing Then constantItemMastersTable.Rows.RemoveAt(I) : Continue For Else constantItemMastersTable.Rows(I).Item("Allocate Percentage") = MLNode.InnerText
                    MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Cutstock Template']/value") : If MLNode Is Nothing Then constantItemMastersTable.Rows.RemoveAt(I) : Continue For Else constantItemMastersTable.Rows(I).Item("Cutstock Template") = MLNode.InnerText
                    MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Exterior Species']/value") : If MLNode Is Nothing Then constantItemMastersTable.Rows.RemoveAt(I) : Continue For Else constantItemMastersTable.Rows(I).Item("Exterior Species") = MLNode.InnerText
                    MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Interior Species']/value") : If MLNode Is Nothing Then constantItemMastersTable.Rows.RemoveAt(I) : Continue For Else constantItemMastersTable.Rows(I).Item("Interior Species") = MLNode.InnerText
                    ' Part Length and Part Width must parse as numbers; text that does not throws
                    ' and the row is dropped in the Catch.
                    MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Part Length']/value") : If MLNode Is Nothing Then constantItemMastersTable.Rows.RemoveAt(I) : Continue For Else constantItemMastersTable.Rows(I).Item("Part Length") = Double.Parse(MLNode.InnerText)
                    MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Part Width']/value") : If MLNode Is Nothing Then constantItemMastersTable.Rows.RemoveAt(I) : Continue For Else constantItemMastersTable.Rows(I).Item("Part Width") = Double.Parse(MLNode.InnerText)

                    'Working values for purchase values
                    Manufactured = CBool(If(IsDBNull(constantItemMastersTable.Rows(I).Item("dbManufactured")), False, constantItemMastersTable.Rows(I).Item("dbManufactured")))
                    ' DBNull flags count as False. A value CBool cannot convert throws and removes
                    ' the row through the Catch below.
                    ManufacturedType = CBool(If(IsDBNull(constantItemMastersTable.Rows(I).Item("ManufacturedType")), False, constantItemMastersTable.Rows(I).Item("ManufacturedType")))
                    Purchase = CBool(If(IsDBNull(constantItemMastersTable.Rows(I).Item("dbPurchase")), False, constantItemMastersTable.Rows(I).Item("dbPurchase")))
                    IsSpecialOrder = CBool(If(IsDBNull(constantItemMastersTable.Rows(I).Item("SpecialOrder")), False, constantItemMastersTable.Rows(I).Item("SpecialOrder")))

                    'Rework purchase values to match report standards
                    If Purchase And Not IsSpecialOrder Then
                        ' Purchased and not special order gives "Purchased", and purchased and
                        ' special order gives "Special Order". Neither purchased nor manufactured
                        ' gives "Not Purchased", and manufactured without purchase gives an empty
                        ' string.
                        constantItemMastersTable.Rows(I).Item("Purchase") = "Purchased"
                    ElseIf Purchase And IsSpecialOrder Then
                        constantItemMastersTable.Rows(I).Item("Purchase") = "Special Order"
                    ElseIf Not Purchase And Not Manufactured Then
                        constantItemMastersTable.Rows(I).Item("Purchase") = "Not Purchased"
                    Else
                        constantItemMastersTable.Rows(I).Item("Purchase") = ""
                    End If

                    'Rework manufauctured values to match report standards
                    If Manufactured And Not ManufacturedType Then
                        ' Manufactured with ManufacturedType False gives "MTS", and with
                        ' ManufacturedType True gives "MTO"; items that are not manufactured get
                        ' an empty string.
                        constantItemMastersTable.Rows(I).Item("Manufactured") = "MTS"
                    ElseIf Manufactured And ManufacturedType Then
                        constantItemMastersTable.Rows(I).Item("Manufactured") = "MTO"
                    Else
                        constantItemMastersTable.Rows(I).Item("Manufactured") = ""
                    End If
                Catch ex As Exception
                    ' A failure at any step for this row, including a flag conversion, drops only
                    ' that row.
                    constantItemMastersTable.Rows.RemoveAt(I)
                    Continue For
                End Try
            Next

            ' The template and species columns are used only for filtering and are left out of the
            ' result.
            DBFields = New String() {"Code", "Purchase", "Manufactured", "Part Length", "Allocate Percentage", "Part Width", "MilenixInventoryMethod"}

            ' Template and both species must match exactly; length and width are minimums. For
            ' example, minLength 24 and minWidth 3 keep a 30 by 3 part and drop a 30 by 2.5 part.
            RowFilter = String.Format(System.Globalization.CultureInfo.InvariantCulture, "[Cutstock Template] = '{0}' AND [Interior Species] = '{1}' AND [Exterior Species] = '{2}' AND [Part Length] >= {3} AND [Part Width] >= {4}", Replace(cutstockTemplate, "'", "''"), Replace(intSpecies, "'", "''"), Replace(extSpecies, "'", "''"), minLength, minWidth)
            ' With no sort key the rows keep the order the query returned them in.
            SortKey = ""
            MyDataView = New DataView(constantItemMastersTable, RowFilter, SortKey, DataViewRowState.CurrentRows)
            BOM_GetWoodPartBlank = MyDataView.ToTable("Results", False, DBFields)
        Catch ex As Exception
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)
        End Try
    End Function

    ''' <summary>
    ''' Mill lookup: Field2 must match "Mill", there is no maximum length and no branch restriction.
    ''' </summary>
    Public Shared Function BOM_GetMillExtrusionPart(oLibrary As AVSALibrary, profile As String, minLength As Double) As DataTable
        Return BOM_GetPaintedExtrusionPartNumber(oLibrary, profile, "Mill", minLength, 0, Nothing)
    End Function

    ''' <summary>
    ''' Same as above, but a positive maxLength also caps the length.
    ''' </summary>
    Public Shared Function BOM_GetMillExtrusionPart(oLibrary As AVSALibrary, profile As String, minLength As Double, maxLength As Double) As DataTable
        Return BOM_GetPaintedExtrusionPartNumber(oLibrary, profile, "Mill", minLength, maxLength, Nothing)
    End Function

    ''' <summary>
    ''' Passing Nothing for Field2 leaves out the Field2 condition, so any finish matches the
    ''' profile.
    ''' </summary>
    Public Shared Function BOM_GetPurchasedPartNumberByLength(oLibrary As AVSALibrary, profile As String, minLength As Double) As DataTable
        Return BOM_GetPaintedExtrusionPartNumber(oLibrary, profile, Nothing, minLength, 0, Nothing)
    End Function

    Public Shared Function BOM_GetPurchasedPartNumberByLength(oLibrary As AVSALibrary, profile As String, minLength As Double, maxLength As Double) As DataTable
        Return BOM_GetPaintedExtrusionPartNumber(oLibrary, profile, Nothing, minLength, maxLength, Nothing)
    End Function

    ''' <summary>
    ''' A maxLength of 0 disables the upper length bound, and no branch codes means no branch join.
    ''' </summary>
    Public Shared Function BOM_GetPaintedExtrusionPartNumber(oLibrary As AVSALibrary, profile As String, strField2 As String, minLength As Double) As DataTable
        Return BOM_GetPaintedExtrusionPartNumber(oLibrary, profile, strField2, minLength, 0, Nothing)
    End Function

    Public Shared Function BOM_GetPaintedExtrusionPartNumber(oLibrary As AVSALibrary, profile As String, strField2 As String, minLength As Double, maxLength As Double) As DataTable
        Return BOM_GetPaintedExtrusionPartNumber(oLibrary, profile, strField2, minLength, maxLength, Nothing)
    End Function

    ''' <summary>
    ''' Finds active items whose item-group name maps to the profile, optionally limited by Field2
    ''' and by branch. Each row gets its BOM attributes, a unit of measure and its first associated
    ''' item's code. Rows are then filtered by length with a small tolerance and sorted by length.
    ''' Rows with missing or unreadable BOM XML are kept, not dropped.
    ''' </summary>
    Public Shared Function BOM_GetPaintedExtrusionPartNumber(oLibrary As AVSALibrary, profile As String, strField2 As String, minLength As Double, maxLength As Double, BranchCodes As List(Of String)) As DataTable
        ' A negative minimum becomes 0, so the lower bound becomes 0 minus the tolerance below.
        If minLength < 0 Then minLength = 0 'All length values are considered valid

        Dim DBFields() As String
        Dim MyDataView As DataView
        Dim RowFilter As String
        Dim Attributes As DataTable

        Dim SQL As System.Text.StringBuilder
        Dim QOH As Single
        Dim OrderByClause As String
        Dim tmpBranchCodesForSQL As String
        Dim unfilteredMillParts As DataTable
        Dim associatedItemMasters As DataTable
        Dim associatedItemMastersTable As DataTable

        Try
            tmpBranchCodesForSQL = ""
            ' Builds a quoted, comma-separated list and skips empty codes; {"A", "", "B'C"}
            ' becomes 'A', 'B''C'. A Nothing list or one with only empty codes leaves the text
            ' empty, and no branch join is added.
            If BranchCodes IsNot Nothing Then
                For Each branchCode In BranchCodes
                    If branchCode <> "" Then
                        If tmpBranchCodesForSQL <> "" Then tmpBranchCodesForSQL = tmpBranchCodesForSQL & ", "
                        tmpBranchCodesForSQL = tmpBranchCodesForSQL & "'" & Replace(branchCode, "'", "''") & "'"
                    End If
                Next
            End If

            SQL = New System.Text.StringBuilder
            SQL.Append(" SELECT ID, Code, Length, Purchase, MilenixInventoryMethod, UOM, Planner, Field1, SpecialOrder, MultiLevelBOM")
            SQL.Append(" FROM Milenix_ItemMasters IM")
            ' Keeps items whose default parent branch is the parent of a branch whose code is in
            ' the list.
            If tmpBranchCodesForSQL <> "" Then
                SQL.Append(" JOIN Milenix_ParentBranches PB")
                SQL.Append(" ON IM.DefaultParentBranchID = PB.BranchID")
                SQL.Append(" JOIN Milenix_Branches B")
                SQL.Append(" ON PB.BranchID = B.ParentBranchID")
                SQL.Append(" JOIN Milenix_ItemGroups IG")
                SQL.Append(" ON IM.GroupID = IG.GroupID")
                SQL.Append(" WHERE")
                SQL.Append(" B.BranchCode IN (" & tmpBranchCodesForSQL & ") AND")
            Else
                SQL.Append(" JOIN Milenix_ItemGroups IG")
                SQL.Append(" ON IM.GroupID = IG.GroupID")
                SQL.Append(" WHERE")
            End If
            ' In Visual Basic a string compared with Nothing treats Nothing as "", so both Nothing
            ' and an empty strField2 skip the Field2 condition.
            If strField2 <> Nothing Then
                SQL.Append(String.Format(" Field2 LIKE '{0}' AND", EscapeForSQL(strField2)))
            End If
            If (oLibrary.DataAccess.DataAccessSQLConnectionType = SQLConnectionType.SQLite) Then
                ' The profile is matched against the group name's first five characters with
                ' hyphens removed and trailing spaces trimmed. A group name "12-3 X" gives "12-3
                ' ", then "123 ", then "123", so it matches profile "123".
                SQL.Append(" RTRIM(REPLACE(SUBSTR(IG.Name, 1, 5),'-','')) = '" & Replace(profile, "'", "''") & "' AND")
                SQL.Append(" IFNULL(ObsoleteDate, DATE('now', '+1 days')) > DATE('now') AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4")
            Else
                SQL.Append(" RTRIM(REPLACE(LEFT(IG.Name, 5),'-','')) = '" & Replace(profile, "'", "''") & "' AND")
                SQL.Append(" ISNULL(ObsoleteDate, DATEADD(d, 1, CURRENT_TIMESTAMP)) > CURRENT_TIMESTAMP AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4")
            End If

            Attributes = Nothing
            FillAttributeDataset(SQL.ToString(), Attributes, oLibrary)

            'Column containers for turning multi-level bom data into properly formned data to past into a report
            unfilteredMillParts = Attributes.Copy()
            unfilteredMillParts.Columns.Add("UnitOfMeasure", GetType(String))
            unfilteredMillParts.Columns.Add("FirstAssociatedItemMastersCode", GetType(String))

            unfilteredMillParts.Columns.Add("Tenon Type", GetType(String))
            unfilteredMillParts.Columns.Add("Allocate Percentage", GetType(String))
            unfilteredMillParts.Columns.Add("Actual Allocation Method", GetType(String))
            ' No row is removed in this loop, so every queried row reaches the length filter
            ' below.
            For I = unfilteredMillParts.Rows.Count - 1 To 0 Step -1

                Try
                    Dim multilevelDoc As New XmlDocument
                    ' A missing BOM or a missing instruction leaves that column DBNull, and XML
                    ' errors are swallowed by the empty Catch; the row is kept either way.
                    If Not IsDBNull(unfilteredMillParts.Rows(I).Item("MultiLevelBOM")) AndAlso unfilteredMillParts.Rows(I).Item("MultiLevelBOM").ToString <> "" Then
                        Dim MLNode As XmlNode

                        'Populating the container columns with the correct data from the multi-level bom
                        multilevelDoc.LoadXml(unfilteredMillParts.Rows(I).Item("MultiLevelBOM").ToString)
                        MLNode = Nothing
                        MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Tenon Type']/value") : If MLNode IsNot Nothing Then unfilteredMillParts.Rows(I).Item("Tenon Type") = MLNode.InnerText
                        MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Allocate Percentage']/value") : If MLNode IsNot Nothing Then unfilteredMillParts.Rows(I).Item("Allocate Percentage") = MLNode.InnerText
                        MLNode = multilevelDoc.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Actual Allocation Method']/value") : If MLNode IsNot Nothing Then unfilteredMillParts.Rows(I).Item("Actual Allocation Method") = MLNode.InnerText
                    End If
                Catch

                End Try

                ' This call sits outside the per-row Try, so a failure here ends the whole lookup
                ' through the outer handler.
                unfilteredMillParts.Rows(I).Item("UnitOfMeasure") = BOM_Convert_UOM_To_UnitOfMeasure(unfilteredMillParts.Rows(I).Item("UOM"))

                'Fill in the first associated part
                SQL = New System.Text.StringBuilder
                ' A separate query runs for each row, so N parts cost N + 1 database round trips
                ' in all.
                SQL.Append(" SELECT SIM.Code")
                SQL.Append(" FROM Milenix_ItemMasters SIM")

                SQL.Append(" JOIN Milenix_AssociatedItemMasters AIM")
                SQL.Append(" ON SIM.ID = AIM.SecondaryItemMasterID")

                SQL.Append(" JOIN Milenix_ItemMasters PIM")
                SQL.Append(" ON AIM.PrimaryItemMasterID = PIM.ID")

                SQL.Append(" WHERE")
                ' The primary item is the current row's ID, and the associated item must itself be
                ' active under the same obsolete, deleted and item-type rules.
                SQL.Append(String.Format(" PIM.ID = '{0}' AND ", unfilteredMillParts.Rows(I).Item("ID")))
                If (oLibrary.DataAccess.DataAccessSQLConnectionType = SQLConnectionType.SQLite) Then
                    SQL.Append(" IFNULL(SIM.ObsoleteDate, DATE('now', '+1 days')) > DATE('now') AND SIM.IsDeleted = 0 AND SIM.ItemType <> 3 AND SIM.ItemType <> 4")
                Else
                    SQL.Append(" ISNULL(SIM.ObsoleteDate, DATEADD(d, 1, CURRENT_TIMESTAMP)) > CURRENT_TIMESTAMP AND SIM.IsDeleted = 0 AND SIM.ItemType <> 3 AND SIM.ItemType <> 4")
                End If

                associatedItemMasters = Nothing
                FillAttributeDataset(SQL.ToString(), associatedItemMasters, oLibrary)
                associatedItemMastersTable = associatedItemMasters.Copy()

                If associatedItemMastersTable.Rows.Count > 0 Then
                    ' Only the first returned row is used. The query has no ORDER BY, so which
                    ' associated code counts as first depends on the order the database returns
                    ' rows in.
                    unfilteredMillParts.Rows(I).Item("FirstAssociatedItemMastersCode") = associatedItemMastersTable.Rows(0).Item("Code")
                End If
            Next

            ' The tolerance widens both bounds: minLength 36 becomes Length >= 35.991.
            QOH = 0.009 'Allow for up to 3 decimal places (.11 + .11 + .139 = .359)
            DBFields = New String() {"Code", "Length", "Purchase", "MilenixInventoryMethod", "UnitOfMeasure", "Planner", "Field1", "SpecialOrder", "FirstAssociatedItemMastersCode", "Tenon Type", "Allocate Percentage", "Actual Allocation Method"}
            ' A maxLength of 0 or less means no upper bound. Otherwise min 36 and max 48 give
            ' Length >= 35.991 AND Length <= 48.009.
            If maxLength > 0 Then
                RowFilter = String.Format(System.Globalization.CultureInfo.InvariantCulture, "Length >= {0} AND Length <= {1}", minLength - QOH, maxLength + QOH)
            Else
                RowFilter = String.Format(System.Globalization.CultureInfo.InvariantCulture, "Length >= {0}", minLength - QOH)
            End If
            ' Rows come back in ascending length, so the shortest stock that qualifies is first.
            OrderByClause = "Length"
            MyDataView = New DataView(unfilteredMillParts, RowFilter, OrderByClause, DataViewRowState.CurrentRows)
            ' The result keeps only the listed columns in this order and drops ID, UOM and the raw
            ' BOM XML.
            BOM_GetPaintedExtrusionPartNumber = MyDataView.ToTable("Results", False, DBFields)
        Catch ex As Exception
            Throw SharedLibrary.GenerateStandardPKError(System.Reflection.MethodBase.GetCurrentMethod, ex)
        End Try
    End Function

#End Region
End Class
