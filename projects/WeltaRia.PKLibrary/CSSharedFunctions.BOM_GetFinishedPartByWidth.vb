' Finds BOM parts in the item master table by reading values out of each item's multi-level BOM
' XML. Each lookup runs a SQL query, worded differently for MySQL and for other connection types,
' to load candidate rows. It copies those rows into a working DataTable and parses named
' instruction values from the XML into new columns. Any row whose XML is missing, malformed or
' lacks a required value is dropped, and a DataView expression then filters and sorts what
' remains. The finished-part lookup also applies a per-profile tolerance read by a second query.
' Errors outside the per-row parsing are rethrown through GenerateStandardPKError.
Imports VB = Microsoft.VisualBasic
Imports WeltaRia
Imports System.Text
Imports System.Windows

Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary

    '---------- PLY200 BOM by Width ------- 

    Public Shared Function BOM_GetFinishedPartByWidth(ByVal oLibrary As WeltaRia.AVSALibrary, ByVal Profile As String, ByVal intSpecies As String, _
                                                     ByVal extSpecies As String, ByVal minLength As Double, ByVal minWidth As Double, ByVal minThickness As Double, ByVal BranchCodes As List(Of String)) As DataTable

        ' Written as Not (>= 0) so that both negative values and NaN become 0; NaN would otherwise
        ' fail every comparison and turn the length filter into garbage.
        If Not (minLength >= 0) Then
            minLength = 0
        End If

        Try
            Dim strBranchList As String = ""

            ' Builds a quoted SQL IN list, skipping empty codes and doubling single quotes. For
            ' example, codes N1, O'K and "" give 'N1', 'O''K'. A Nothing or all-empty list leaves
            ' the string empty, which later drops the branch joins and the branch filter entirely.
            If BranchCodes IsNot Nothing Then
                For Each Branch As String In BranchCodes
                    If Branch <> "" Then

                        If strBranchList <> "" Then
                            strBranchList = strBranchList & ", "
                        End If
                        strBranchList = strBranchList & "'" & Replace(Branch, "'", "''") & "'"

                    End If
                Next
            End If

            Dim sb As New StringBuilder
            sb.Append(" SELECT ID, Code, Description, Manufactured, ManufacturedType, Purchase, MultiLevelBOM, SpecialOrder, MilenixInventoryMethod")
            sb.Append(" FROM Milenix_ItemMasters IM")
            ' With branches, the item is joined through its location rows, so an item with
            ' location rows at two listed branches comes back once per matching location. Both
            ' branches end the text with WHERE or AND so the profile condition below can follow
            ' directly.
            If strBranchList <> "" Then
                sb.Append(" JOIN Milenix_ItemLocations IL")
                sb.Append(" ON IM.ID = IL.ItemMasterID")
                sb.Append(" JOIN Milenix_Branches B")
                sb.Append(" ON IL.BranchID = B.BranchID")
                sb.Append(" JOIN Milenix_ItemGroups IG")
                sb.Append(" ON IM.GroupID = IG.GroupID")
                sb.Append(" WHERE")
                sb.Append(" B.BranchCode IN (" & strBranchList & ") AND")
            Else
                sb.Append(" JOIN Milenix_ItemGroups IG")
                sb.Append(" ON IM.GroupID = IG.GroupID")
                sb.Append(" WHERE")
            End If

            ' Both dialects express the same filter. The first four characters of the group name,
            ' right-trimmed, must equal Profile, so a group name starting "AB  " matches Profile
            ' "AB". Category must contain Wood, and a null ObsoleteDate is treated as tomorrow so
            ' that undated items count as current. Deleted items and item types 3 and 4 are
            ' excluded.
            If oLibrary.DataAccess.DataAccessSQLConnectionType = Data.SQLConnectionType.MySQL Then
                sb.Append(" RTRIM(SUBSTR(IG.Name, 1, 4)) = '" & Replace(Profile, "'", "''") & "' AND")
                sb.Append(" Category LIKE '%Wood%' AND IFNULL(ObsoleteDate, DATE('now', '+1 days')) > DATE('now') AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4")
            Else
                sb.Append(" RTRIM(LEFT(IG.Name, 4)) = '" & Replace(Profile, "'", "''") & "' AND")
                sb.Append(" Category LIKE '%Wood%' AND ISNULL(ObsoleteDate, DATEADD(d, 1, CURRENT_TIMESTAMP)) > CURRENT_TIMESTAMP AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4")
            End If

            Dim tbldbparts As DataTable = Nothing
            ' The SQL text and the still-empty table variable are handed over together, and the
            ' DataView below reads tbldbparts after this call.
            FillAttributeDataset(sb.ToString(), tbldbparts, oLibrary)

            ' Copying into a new table lets columns be renamed and added without altering the
            ' queried table. The empty filter and sort keep every current row in query order.
            Dim FieldNames() As String = {"ID", "Description", "Code", "Manufactured", "ManufacturedType", "Purchase", "MultiLevelBOM", "SpecialOrder", "MilenixInventoryMethod"}
            Dim WhereClause As String = ""
            Dim SortCol As String = ""
            Dim dbView As New DataView(tbldbparts, WhereClause, SortCol, DataViewRowState.CurrentRows)
            Dim dbdtParts As DataTable = dbView.ToTable("Temp", False, FieldNames)
            ' The raw flag columns are renamed so that the names Manufactured and Purchase can be
            ' reused for text labels. The final projection only asks for the text versions.
            dbdtParts.Columns("Manufactured").ColumnName = "dbManufactured"
            dbdtParts.Columns("Purchase").ColumnName = "dbPurchase"
            dbdtParts.Columns.Add("Manufactured", GetType(String))
            dbdtParts.Columns.Add("PartialGroupName", GetType(String))
            dbdtParts.Columns.Add("Purchase", GetType(String))
            dbdtParts.Columns.Add("Allocate Percentage", GetType(String))
            dbdtParts.Columns.Add("Exterior Species", GetType(String))
            dbdtParts.Columns.Add("Interior Species", GetType(String))
            dbdtParts.Columns.Add("Part Length", GetType(Double))
            dbdtParts.Columns.Add("Part Width", GetType(Double))
            dbdtParts.Columns.Add("Part Thickness", GetType(Double))
            dbdtParts.Columns.Add("Tenon Type", GetType(String))
            dbdtParts.Columns.Add("Manufacturing Process", GetType(String))


            ' The loop walks backwards so that RemoveAt(i) only shifts rows that have already been
            ' visited. Every failure path removes the current row and moves on, so the loop never
            ' aborts the whole lookup.
            For i As Integer = dbdtParts.Rows.Count - 1 To 0 Step -1
                Try

                    Dim xd As New Xml.XmlDocument
                    ' Rows without any BOM XML are dropped before parsing. LoadXml throws on
                    ' malformed text, and the catch at the end then removes the row.
                    If IsDBNull(dbdtParts.Rows(i)("MultiLevelBOM")) OrElse dbdtParts.Rows(i)("MultiLevelBOM").ToString = "" Then
                        dbdtParts.Rows.RemoveAt(i)
                        Continue For
                    End If
                    xd.LoadXml(dbdtParts.Rows(i)("MultiLevelBOM").ToString)

                    Dim xnl As Xml.XmlNode = Nothing

                    ' Each XPath takes the first matching value of a named instruction. A missing
                    ' Allocate Percentage, species, length, tenon type or process removes the row,
                    ' so only fully described parts survive.
                    xnl = xd.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Allocate Percentage']/value")
                    If xnl Is Nothing Then dbdtParts.Rows.RemoveAt(i) : Continue For
                    dbdtParts.Rows(i)("Allocate Percentage") = xnl.InnerText

                    xnl = xd.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Exterior Species']/value")
                    If xnl Is Nothing Then dbdtParts.Rows.RemoveAt(i) : Continue For
                    dbdtParts.Rows(i)("Exterior Species") = xnl.InnerText

                    xnl = xd.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Interior Species']/value")
                    If xnl Is Nothing Then dbdtParts.Rows.RemoveAt(i) : Continue For
                    dbdtParts.Rows(i)("Interior Species") = xnl.InnerText

                    xnl = xd.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Part Length']/value")
                    If xnl Is Nothing Then dbdtParts.Rows.RemoveAt(i) : Continue For
                    ' Double.Parse uses the current culture. Text that does not parse throws, and
                    ' the row is removed by the catch.
                    dbdtParts.Rows(i)("Part Length") = Double.Parse(xnl.InnerText)

                    ' Width and thickness are read from the XML only when that dimension is
                    ' requested. Otherwise they are stored as 0, so parts lacking those
                    ' instructions are kept and those columns never filter them out.
                    If minWidth > 0 Then
                        xnl = xd.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Part Width']/value")
                        If xnl Is Nothing Then dbdtParts.Rows.RemoveAt(i) : Continue For
                        dbdtParts.Rows(i)("Part Width") = Double.Parse(xnl.InnerText)
                    Else
                        dbdtParts.Rows(i)("Part Width") = 0
                    End If

                    If minThickness > 0 Then
                        xnl = xd.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Part Thickness']/value")

                        If xnl Is Nothing Then dbdtParts.Rows.RemoveAt(i) : Continue For
                        dbdtParts.Rows(i)("Part Thickness") = Double.Parse(xnl.InnerText)
                    Else
                        dbdtParts.Rows(i)("Part Thickness") = 0
                    End If

                    xnl = xd.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Tenon Type']/value")

                    If xnl Is Nothing Then dbdtParts.Rows.RemoveAt(i) : Continue For
                    dbdtParts.Rows(i)("Tenon Type") = xnl.InnerText

                    xnl = xd.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Manufacturing Process']/value")

                    If xnl Is Nothing Then dbdtParts.Rows.RemoveAt(i) : Continue For
                    dbdtParts.Rows(i)("Manufacturing Process") = xnl.InnerText

                    ' Null flags count as False. A non-null value is converted from the stored
                    ' object to Boolean.
                    Dim manufactured As Boolean = If(IsDBNull(dbdtParts.Rows(i)("dbManufactured")), False, dbdtParts.Rows(i)("dbManufactured"))
                    Dim mfgtype As Boolean = If(IsDBNull(dbdtParts.Rows(i)("ManufacturedType")), False, dbdtParts.Rows(i)("ManufacturedType"))
                    Dim purchased As Boolean = If(IsDBNull(dbdtParts.Rows(i)("dbPurchase")), False, dbdtParts.Rows(i)("dbPurchase"))
                    Dim specialOrder As Boolean = If(IsDBNull(dbdtParts.Rows(i)("SpecialOrder")), False, dbdtParts.Rows(i)("SpecialOrder"))

                    ' Purchase label rules: purchased without special order gives Purchased, and
                    ' purchased with special order gives Special Order. Neither purchased nor
                    ' manufactured gives Not Purchased. Manufactured but not purchased gives an
                    ' empty label.
                    If purchased = True And specialOrder = False Then
                        dbdtParts.Rows(i)("Purchase") = "Purchased"
                    ElseIf purchased = True And specialOrder = True Then
                        dbdtParts.Rows(i)("Purchase") = "Special Order"
                    ElseIf purchased = False And manufactured = False Then
                        dbdtParts.Rows(i)("Purchase") = "Not Purchased"
                    Else
                        dbdtParts.Rows(i)("Purchase") = ""
                    End If

                    ' ManufacturedType False means MTS and True means MTO for manufactured items.
                    ' Unmanufactured items get an empty label.
                    If manufactured = True And mfgtype = False Then
                        dbdtParts.Rows(i)("Manufactured") = "MTS"
                    ElseIf manufactured = True And mfgtype = True Then
                        dbdtParts.Rows(i)("Manufactured") = "MTO"
                    Else
                        dbdtParts.Rows(i)("Manufactured") = ""
                    End If
                Catch ex As Exception
                    dbdtParts.Rows.RemoveAt(i)
                End Try
            Next i
            ' Epsilon widens every range by 0.009 on each side to absorb rounding in the stored
            ' decimal values. Because it is a Single, the bounds come out approximately, not
            ' exactly, that far apart.
            Dim epsilon As Single = 0.009
            ' The tolerance stays 0 unless the profile lookup below finds a row with a numeric
            ' MaximumRemoval.
            Dim widthTolerance As Single = 0
            If minWidth > 0 Or minThickness > 0 Then
                Dim sbThickness As New StringBuilder()
                ' Profile is used directly as the LIKE pattern, and only the first returned row is
                ' consulted.
                sbThickness.Append(" Select MaximumRemoval, MinimumSize FROM Milenix_SP_WoodParts_ProfilesJointedToSize")
                sbThickness.Append(" WHERE Profile LIKE '" & Replace(Profile, "'", "''") & "'")

                Dim dtThickness As DataTable = Nothing
                FillAttributeDataset(sbThickness.ToString(), dtThickness, oLibrary)

                If dtThickness IsNot Nothing AndAlso dtThickness.Rows.Count > 0 Then

                    If IsNumeric(dtThickness.Rows(0)("MaximumRemoval")) Then widthTolerance = CSng(dtThickness.Rows(0)("MaximumRemoval"))
                    If IsNumeric(dtThickness.Rows(0)("MinimumSize")) Then
                        ' A profile's MaximumRemoval tolerance is dropped when a width is requested
                        ' and it is below its MinimumSize. The same widthTolerance widens the thickness
                        ' range, so this reset also tightens the thickness match.
                        If minWidth > 0 AndAlso minWidth < CSng(dtThickness.Rows(0)("MinimumSize")) Then widthTolerance = 0
                    End If
                End If
            End If


            ' Final output columns, in order; the raw flag columns, ID and the XML are left out.
            FieldNames = {"Code", "Description", "Purchase", "Manufactured", "Part Length", "Allocate Percentage", "Part Width", "Part Thickness", "MilenixInventoryMethod", "Tenon Type", "Manufacturing Process"}
            ' With no width or thickness requested, only species and a minimum length are checked,
            ' and the length bound has no epsilon. In every other case the length bound is lowered
            ' by epsilon.
            If minWidth <= 0 And minThickness <= 0 Then
                WhereClause = String.Format(System.Globalization.CultureInfo.InvariantCulture, "[Interior Species] = '{0}' AND [Exterior Species] = '{1}' AND [Part Length] >= {2}", Replace(intSpecies, "'", "''"), Replace(extSpecies, "'", "''"), minLength)
            Else
                ' Each dimension must fall in the range from min - epsilon to min + epsilon +
                ' tolerance. For example, minWidth 2.5 with a tolerance of 0.125 accepts widths
                ' from about 2.491 to 2.634. InvariantCulture keeps the decimal point as "." in
                ' the expression, and quotes in the species names are doubled for the expression
                ' parser.
                If minWidth > 0 And minThickness > 0 Then
                    WhereClause = String.Format(System.Globalization.CultureInfo.InvariantCulture, "[Interior Species] = '{0}' AND [Exterior Species] = '{1}' AND [Part Length] >= {2} AND [Part Width] >= {3} AND [Part Width] <= {4}  AND [Part Thickness] >= {5} AND [Part Thickness] <= {6}", Replace(intSpecies, "'", "''"), Replace(extSpecies, "'", "''"), minLength - epsilon, _
                                               minWidth - epsilon, minWidth + epsilon + widthTolerance, minThickness - epsilon, minThickness + epsilon + widthTolerance)
                ElseIf minWidth > 0 Then
                    WhereClause = String.Format(System.Globalization.CultureInfo.InvariantCulture, "[Interior Species] = '{0}' AND [Exterior Species] = '{1}' AND [Part Length] >= {2} AND [Part Width] >= {3} AND [Part Width] <= {4}", Replace(intSpecies, "'", "''"), Replace(extSpecies, "'", "''"), minLength - epsilon, _
                                               minWidth - epsilon, minWidth + epsilon + widthTolerance)
                ElseIf minThickness > 0 Then
                    ' The thickness-only range also uses widthTolerance, so the profile's
                    ' MaximumRemoval applies to thickness even when no width is requested.
                    WhereClause = String.Format(System.Globalization.CultureInfo.InvariantCulture, "[Interior Species] = '{0}' AND [Exterior Species] = '{1}' AND [Part Length] >= {2} AND [Part Thickness] >= {3} AND [Part Thickness] <= {4}", Replace(intSpecies, "'", "''"), Replace(extSpecies, "'", "''"), minLength - epsilon, _
                                               minThickness - epsilon, minThickness + epsilon + widthTolerance)
                End If
            End If

            ' Sorting ascending puts the smallest matching part first. When neither dimension was
            ' requested, both columns hold 0, so rows are ordered by length alone.
            SortCol = "[Part Thickness] ASC, [Part Width] ASC, [Part Length] ASC"
            dbView = New DataView(dbdtParts, WhereClause, SortCol, DataViewRowState.CurrentRows)
            Dim dt As DataTable = dbView.ToTable("Results", False, FieldNames)

            Return dt

        Catch ex As Exception
            ' Any failure outside the per-row parsing, such as in the queries or the filter
            ' expression, is rethrown as whatever GenerateStandardPKError builds from this method
            ' and the caught exception.
            Throw GenerateStandardPKError(System.Reflection.MethodInfo.GetCurrentMethod, ex)
        End Try

    End Function

    '------- Lumber ---------
    Public Shared Function BOM_GetFieldsFromItemMasters(ByVal oLibrary As WeltaRia.AVSALibrary, ByVal code As String, ByVal ParamArray fields() As String) As DataTable
        ' Returns the rows of the item master whose Code equals the given code, keeping only the
        ' requested columns in the order given. A requested name that is not a column makes
        ' ToTable throw, which surfaces through the catch below. Duplicate codes would all be
        ' returned, since the projection is not distinct.
        Try
            Dim sb As New StringBuilder
            sb.Append(" SELECT * FROM Milenix_ItemMasters WHERE")
            sb.Append(" Code = '" & Replace(code, "'", "''") & "'")

            Dim tbldbparts As DataTable = Nothing
            FillAttributeDataset(sb.ToString(), tbldbparts, oLibrary)

            Dim FieldNames() As String = fields
            Dim WhereClause As String = ""
            Dim SortCol As String = ""
            Dim dbView As New DataView(tbldbparts, WhereClause, SortCol, DataViewRowState.CurrentRows)
            Dim dt As DataTable = dbView.ToTable("Results", False, FieldNames)

            Return dt

        Catch ex As Exception
            Throw GenerateStandardPKError(System.Reflection.MethodInfo.GetCurrentMethod, ex)
        End Try
    End Function
    ''' <summary>
    ''' Finds lumber items for the given species whose BOM XML gives an actual thickness, width and
    ''' grade at least as large as those requested. Results are ordered narrowest first, then
    ''' thinnest.
    ''' </summary>
    Public Shared Function BOM_GetLumberPart(ByVal oLibrary As WeltaRia.AVSALibrary, ByVal minThickness As Double, ByVal minWidth As Double, ByVal minGrade As Double, ByVal species As String) As DataTable
        Try
            Dim sb As New StringBuilder
            sb.Append(" SELECT Code, MultiLevelBOM")
            sb.Append(" FROM Milenix_ItemMasters")
            sb.Append(" WHERE")
            ' Only items in Category Lumber are loaded. Undated items are treated as not obsolete,
            ' and deleted items and item types 3 and 4 are excluded, as in the finished-part
            ' query.
            If oLibrary.DataAccess.DataAccessSQLConnectionType = Data.SQLConnectionType.MySQL Then
                sb.Append(" Category = 'Lumber' AND IFNULL(ObsoleteDate, DATE('now', '+1 days')) > DATE('now') AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4")
            Else
                sb.Append(" Category = 'Lumber' AND ISNULL(ObsoleteDate, DATEADD(d, 1, CURRENT_TIMESTAMP)) > CURRENT_TIMESTAMP AND IsDeleted = 0 AND ItemType <> 3 AND ItemType <> 4")
            End If

            Dim tbldbparts As DataTable = Nothing
            Dim fTimerFunctions As Single = Timer
            FillAttributeDataset(sb.ToString(), tbldbparts, oLibrary)

            Dim FieldNames() As String = {"Code", "MultiLevelBOM"}
            Dim WhereClause As String = ""
            Dim SortCol As String = ""
            Dim dbView As New DataView(tbldbparts, WhereClause, SortCol, DataViewRowState.CurrentRows)
            Dim dbdtParts As DataTable = dbView.ToTable("Temp", False, FieldNames)
            dbdtParts.Columns.Add("Actual Thickness", GetType(Double))
            dbdtParts.Columns.Add("Grade", GetType(Double))
            dbdtParts.Columns.Add("Nominal Thickness", GetType(String))
            dbdtParts.Columns.Add("Species", GetType(String))
            dbdtParts.Columns.Add("Width", GetType(Double))

            ' Same backward walk as the finished-part loop: any missing XML, missing instruction
            ' or unparsable number removes the row. All five values are required here regardless
            ' of the arguments.
            For i As Integer = dbdtParts.Rows.Count - 1 To 0 Step -1
                Try

                    Dim xd As New Xml.XmlDocument
                    If IsDBNull(dbdtParts.Rows(i)("MultiLevelBOM")) OrElse dbdtParts.Rows(i)("MultiLevelBOM").ToString = "" Then
                        dbdtParts.Rows.RemoveAt(i)
                        Continue For
                    End If
                    xd.LoadXml(dbdtParts.Rows(i)("MultiLevelBOM").ToString)

                    Dim xnl As Xml.XmlNode = Nothing

                    xnl = xd.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Actual Thickness']/value")
                    If xnl Is Nothing Then dbdtParts.Rows.RemoveAt(i) : Continue For
                    dbdtParts.Rows(i)("Actual Thickness") = Double.Parse(xnl.InnerText)

                    xnl = xd.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Grade']/value")
                    If xnl Is Nothing Then dbdtParts.Rows.RemoveAt(i) : Continue For
                    dbdtParts.Rows(i)("Grade") = Double.Parse(xnl.InnerText)

                    xnl = xd.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Nominal Thickness']/value")
                    If xnl Is Nothing Then dbdtParts.Rows.RemoveAt(i) : Continue For
                    dbdtParts.Rows(i)("Nominal Thickness") = xnl.InnerText

                    xnl = xd.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Species']/value")
                    If xnl Is Nothing Then dbdtParts.Rows.RemoveAt(i) : Continue For
                    dbdtParts.Rows(i)("Species") = xnl.InnerText

                    xnl = xd.SelectSingleNode("//MultiLevelBillOfMaterials/LineItemBOMs/LineItemBOM/Windows/Window/BOMS/BOM/multilevelbom/instructions/instruction[name='Width']/value")
                    If xnl Is Nothing Then dbdtParts.Rows.RemoveAt(i) : Continue For
                    dbdtParts.Rows(i)("Width") = Double.Parse(xnl.InnerText)

                Catch ex As Exception
                    dbdtParts.Rows.RemoveAt(i)
                End Try
            Next i

            ' The bounds here are plain minimums with no epsilon or tolerance. For example,
            ' minWidth 4 accepts width 4 and above, but not 3.999.
            FieldNames = {"Code", "Nominal Thickness", "Actual Thickness", "Width", "Grade"}
            WhereClause = String.Format(System.Globalization.CultureInfo.InvariantCulture, "Species = '{0}' AND [Actual Thickness] >= {1} AND Width >= {2} AND Grade >= {3}", Replace(species, "'", "''"), minThickness, minWidth, minGrade)
            ' Width is sorted first, so among matching boards the narrowest comes first, and
            ' thickness only breaks ties between equal widths.
            SortCol = "Width, [Actual Thickness]"
            dbView = New DataView(dbdtParts, WhereClause, SortCol, DataViewRowState.CurrentRows)
            Dim dt As DataTable = dbView.ToTable("Results", False, FieldNames)

            Return dt

        Catch ex As Exception
            Throw GenerateStandardPKError(System.Reflection.MethodInfo.GetCurrentMethod, ex)
        End Try
    End Function

End Class
