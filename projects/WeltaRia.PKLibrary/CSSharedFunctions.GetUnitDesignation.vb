' Shared helpers that read part, profile and vendor data from the item tables and return it as
' plain or pipe-delimited strings, plus a private parser that splits a window's unit designation.
' Each public method builds its own SQL text and hands it, with the window's LibraryObject, to
' FillAttributeDataset. It then reads the filled DataTable only after checking it is not Nothing
' and has rows. Most methods start from a placeholder such as "UNKNOWN" or
' "CustomSpecialOrderPart" and overwrite it row by row, so the last matching row wins and no match
' leaves the placeholder. The only state kept is local; a few methods chain two or three queries,
' each feeding a key found by the previous one into the next.
Imports WeltaRia

Imports System.Text
Imports WeltaRia.NKDProductDB

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    'If FunctionName = ReturnUnitDesignation then it returns the unit designation (Ex: 1.01C) 
    'If FunctionName = ReturnUnitDesignation_Short then it returns the unit designation without the letter designation (Ex: 1.01)

    Private Shared Function GetUnitDesignation(ByVal oWindow As AWindow, ByVal FunctionName As String) As String
        ' Stays empty unless every check below passes: a window is given, its parent has a
        ' VisualIndicator, and that indicator contains a dot. An unrecognised FunctionName also
        ' yields an empty string.
        Dim ReturnValue As String = ""
        If Not oWindow Is Nothing Then
            ' The designation is read from the parent window's VisualIndicator, not from the
            ' window passed in.
            Dim ParentWindow As AWindow = GetParentWindow(oWindow, SubUnitTypes.None)

            If Not ParentWindow.VisualIndicator Is Nothing Then
                Dim strUnitNumberForHardware As String = ParentWindow.VisualIndicator

                ' An indicator without a dot returns empty even for ReturnUnitDesignation, so
                ' callers cannot tell "no designation" from "undotted designation".
                If strUnitNumberForHardware.Contains(".") = True Then
                    'Do a loop through each character
                    If FunctionName = "ReturnUnitDesignation" Then
                        ' The full form needs no parsing and returns the indicator unchanged, e.g.
                        ' "1.01C".
                        ReturnValue = strUnitNumberForHardware
                    Else
                        ' The buckets below split the indicator by position relative to the dot.
                        ' Digits before the dot go to strMainNumber and digits after it to
                        ' strAfterLetter. Letters before the dot go to strAfterDot. Letters after
                        ' the dot go to strAlphaOnly until the first digit after the dot, and to
                        ' strCommonFrame after it.
                        Dim strMainNumber As String = ""
                        Dim strAfterDot As String = ""
                        Dim strDot As String = ""
                        Dim strAfterLetter As String = ""
                        Dim strAlphaOnly As String = ""
                        Dim strCommonFrame As String = ""
                        ' Trace of "1.01C": '1' goes to strMainNumber, '.' sets strDot, '0' and
                        ' '1' give strAfterLetter "01", and 'C' goes to strCommonFrame because
                        ' strAfterLetter is already non-empty. Trace of "2.A5": 'A' goes to
                        ' strAlphaOnly because no digit has followed the dot yet, and '5' goes to
                        ' strAfterLetter.
                        For Each c As Char In strUnitNumberForHardware
                            If IsNumeric(c) = True Then
                                If strDot = "" Then
                                    strMainNumber += c
                                Else
                                    strAfterLetter += c
                                End If
                            Else
                                ' A second dot only reassigns strDot to ".", so digits after it
                                ' keep appending to strAfterLetter and the extra dot is dropped
                                ' from the short form.
                                If CStr(c) = "." Then
                                    strDot = c
                                Else
                                    If strDot = "" Then
                                        strAfterDot += c
                                    Else
                                        If strAfterLetter = "" Then
                                            strAlphaOnly += c
                                        Else
                                            strCommonFrame += c
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        Select Case FunctionName
                            Case "ReturnUnitDesignation_Short"
                                ' Joins only the digit buckets around the dot, dropping every
                                ' letter: "1.01C" gives "1.01" and "2.A5" gives "2.5".
                                ReturnValue = strMainNumber + strDot + strAfterLetter
                            Case "ReturnUnitDesignation_CommonFrame"
                                ' Returns only the letters that follow the first digit after the
                                ' dot: "1.01C" gives "C", while "2.A5" gives an empty string.
                                ReturnValue = strCommonFrame
                        End Select
                    End If
                End If
            End If
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Selects item codes whose GroupName begins with 2802. Each CODE is read into a local, but the
    ''' function returns the empty string it starts with whatever the query finds.
    ''' </summary>
    Public Shared Function PKPartsDatabaseTest(ByVal oWindow As Window) As String

        Dim strFuncTionReturnValue As String = ""

        Dim strPartDescription As String
        Dim strPartSO As String
        Dim strUOM As String

        Dim oStringBuilder As New System.Text.StringBuilder
        Dim tempDataTable As DataTable = Nothing
        Dim tempDataRow As DataRow

        oStringBuilder.Append("SELECT CODE FROM Milenix_ItemMasters WHERE GroupName Like '2802%'")

        FillAttributeDataset(oStringBuilder.ToString, tempDataTable, oWindow.LibraryObject)

        'Open Part Table
        If Not tempDataTable Is Nothing Then
            If tempDataTable.Rows.Count > 0 Then
                'Locates Part Table
                For Each tempDataRow In tempDataTable.Rows
                    strPartSO = tempDataRow("CODE").ToString

                Next

            End If
        End If

        Return strFuncTionReturnValue

    End Function

    ''' <summary>
    ''' Returns the stock lengths of the first item group whose name starts with the profile, each
    ''' followed by "|", e.g. "144|192|". If no length exists for the requested colour, it repeats
    ''' the search with the colour "Mill". If neither search finds a row, the result is an empty
    ''' string.
    ''' </summary>
    Public Shared Function PKPartsReturnDefaultLengths(ByVal oWindow As Window, ByVal strProfile As String, ByVal strColor As String) As String

        Dim strFuncTionReturnValueBuf As String = ""
        Dim strGroupID As String = ""

        Dim oStringBuilder As New System.Text.StringBuilder
        Dim oStringBuilder2 As New System.Text.StringBuilder
        Dim oStringBuilder3 As New System.Text.StringBuilder
        Dim tempDataTable As DataTable = Nothing
        Dim tempDataRow As DataRow
        Dim tempDataTable2 As DataTable = Nothing
        Dim tempDataRow2 As DataRow
        Dim tempDataTable3 As DataTable = Nothing
        Dim tempDataRow3 As DataRow

        ' Asterisks are removed before the prefix match, so a profile of "*2802" searches for
        ' names starting with "2802".
        strProfile = Replace(strProfile, "*", "")

        oStringBuilder.Append("SELECT GroupID FROM Milenix_ItemGroups WHERE Name Like '" & EscapeForSQL(strProfile) & "%'")
        FillAttributeDataset(oStringBuilder.ToString, tempDataTable, oWindow.LibraryObject)

        If Not tempDataTable Is Nothing Then
            If tempDataTable.Rows.Count > 0 Then
                ' Exit For keeps only the first matching group; when several group names share the
                ' prefix, which one is first depends on the row order the query returns.
                For Each tempDataRow In tempDataTable.Rows
                    strGroupID = tempDataRow("GroupID").ToString
                    Exit For
                Next

            End If
        End If

        '--------------
        oStringBuilder2.Append("SELECT Length FROM Milenix_ItemMasters WHERE GroupID = '" & EscapeForSQL(strGroupID) & "' and Field2 = '" & EscapeForSQL(strColor) & "'")
        FillAttributeDataset(oStringBuilder2.ToString, tempDataTable2, oWindow.LibraryObject)

        If Not tempDataTable2 Is Nothing Then
            If tempDataTable2.Rows.Count > 0 Then
                For Each tempDataRow2 In tempDataTable2.Rows

                    strFuncTionReturnValueBuf = strFuncTionReturnValueBuf & tempDataRow2("Length").ToString & "|"


                Next

            End If

        End If
        '--------------
        If strFuncTionReturnValueBuf = "" Then
            oStringBuilder3.Append("SELECT Length FROM Milenix_ItemMasters WHERE GroupID = '" & EscapeForSQL(strGroupID) & "' and Field2 = '" & "Mill" & "'")
            FillAttributeDataset(oStringBuilder3.ToString, tempDataTable3, oWindow.LibraryObject)

            If Not tempDataTable3 Is Nothing Then
                If tempDataTable3.Rows.Count > 0 Then
                    For Each tempDataRow3 In tempDataTable3.Rows

                        strFuncTionReturnValueBuf = strFuncTionReturnValueBuf & tempDataRow3("Length").ToString & "|"


                    Next

                End If

            End If
        End If

        Return strFuncTionReturnValueBuf
    End Function

    ''' <summary>
    ''' Prefix match on Code, so a short part number can collect the lengths of several parts, each
    ''' followed by "|". No match returns "". The ByRef argument is only read.
    ''' </summary>
    Public Shared Function PKPartsReturnPartLength(ByVal oWindow As Window, ByRef strPartNumber As String) As String

        Dim strFuncTionReturnValue As String = ""

        Dim oStringBuilder As New System.Text.StringBuilder
        Dim tempDataTable As DataTable = Nothing
        Dim tempDataRow As DataRow

        oStringBuilder.Append("SELECT Length FROM Milenix_ItemMasters WHERE Code Like '" & EscapeForSQL(strPartNumber) & "%'")
        FillAttributeDataset(oStringBuilder.ToString, tempDataTable, oWindow.LibraryObject)

        If Not tempDataTable Is Nothing Then
            If tempDataTable.Rows.Count > 0 Then
                For Each tempDataRow In tempDataTable.Rows

                    strFuncTionReturnValue = strFuncTionReturnValue & tempDataRow("Length").ToString & "|"

                Next

            End If

        End If

        Return strFuncTionReturnValue

    End Function

    ''' <summary>
    ''' The cost and price functions that follow share one pattern: exact Code match, then the last
    ''' row with a non-empty value is converted to Single, and CStr turns the result back into text.
    ''' No match or an empty column returns "0". A column value that cannot convert to Single raises
    ''' a conversion error at runtime.
    ''' </summary>
    Public Shared Function PKPartsReturnOverheadCost(ByVal oWindow As Window, ByRef strPartNumber As String) As String

        Dim sngOverheadCost As Single = 0

        Dim oSQLStatementBuilder As New System.Text.StringBuilder
        Dim tempDataTable As DataTable = Nothing
        Dim tempDataRow As DataRow

        oSQLStatementBuilder.Append("SELECT OverheadCost FROM Milenix_ItemMasters WHERE Code = '" & EscapeForSQL(strPartNumber) & "'")
        FillAttributeDataset(oSQLStatementBuilder.ToString, tempDataTable, oWindow.LibraryObject)

        If Not tempDataTable Is Nothing Then
            If tempDataTable.Rows.Count > 0 Then

                For Each tempDataRow In tempDataTable.Rows

                    ' The string is converted implicitly to Single, so precision is limited to
                    ' about seven significant digits and the text form of the result follows the
                    ' current culture.
                    If tempDataRow("OverheadCost").ToString <> "" Then sngOverheadCost = tempDataRow("OverheadCost").ToString

                Next

            End If

        End If

        Return CStr(sngOverheadCost)

    End Function

    ''' <summary>
    ''' Same pattern as the overhead cost lookup, reading MaterialCost; an unmatched part returns
    ''' "0".
    ''' </summary>
    Public Shared Function PKPartsReturnMaterialCost(ByVal oWindow As Window, ByRef strPartNumber As String) As String

        Dim sngMaterialCost As Single = 0

        Dim oSQLStatementBuilder As New System.Text.StringBuilder
        Dim tempDataTable As DataTable = Nothing
        Dim tempDataRow As DataRow

        oSQLStatementBuilder.Append("SELECT MaterialCost FROM Milenix_ItemMasters WHERE Code = '" & EscapeForSQL(strPartNumber) & "'")
        FillAttributeDataset(oSQLStatementBuilder.ToString, tempDataTable, oWindow.LibraryObject)

        If Not tempDataTable Is Nothing Then
            If tempDataTable.Rows.Count > 0 Then

                For Each tempDataRow In tempDataTable.Rows

                    If tempDataRow("MaterialCost").ToString <> "" Then sngMaterialCost = tempDataRow("MaterialCost").ToString

                Next

            End If

        End If

        Return CStr(sngMaterialCost)

    End Function

    ''' <summary>
    ''' Same pattern, reading LaborCost; an unmatched part returns "0".
    ''' </summary>
    Public Shared Function PKPartsReturnLaborCost(ByVal oWindow As Window, ByRef strPartNumber As String) As String

        Dim sngLaborCost As Single = 0

        Dim oSQLStatementBuilder As New System.Text.StringBuilder
        Dim tempDataTable As DataTable = Nothing
        Dim tempDataRow As DataRow

        oSQLStatementBuilder.Append("SELECT LaborCost FROM Milenix_ItemMasters WHERE Code = '" & EscapeForSQL(strPartNumber) & "'")
        FillAttributeDataset(oSQLStatementBuilder.ToString, tempDataTable, oWindow.LibraryObject)

        If Not tempDataTable Is Nothing Then
            If tempDataTable.Rows.Count > 0 Then

                For Each tempDataRow In tempDataTable.Rows

                    If tempDataRow("LaborCost").ToString <> "" Then sngLaborCost = tempDataRow("LaborCost").ToString

                Next

            End If

        End If

        Return CStr(sngLaborCost)

    End Function

    ''' <summary>
    ''' Same pattern, reading ResellPrice; an unmatched part returns "0".
    ''' </summary>
    Public Shared Function PKPartsReturnResellPrice(ByVal oWindow As Window, ByRef strPartNumber As String) As String

        Dim sngResellPrice As Single = 0

        Dim oSQLStatementBuilder As New System.Text.StringBuilder
        Dim tempDataTable As DataTable = Nothing
        Dim tempDataRow As DataRow

        oSQLStatementBuilder.Append("SELECT ResellPrice FROM Milenix_ItemMasters WHERE Code = '" & EscapeForSQL(strPartNumber) & "'")
        FillAttributeDataset(oSQLStatementBuilder.ToString, tempDataTable, oWindow.LibraryObject)

        If Not tempDataTable Is Nothing Then
            If tempDataTable.Rows.Count > 0 Then

                For Each tempDataRow In tempDataTable.Rows

                    If tempDataRow("ResellPrice").ToString <> "" Then sngResellPrice = tempDataRow("ResellPrice").ToString

                Next

            End If

        End If

        Return CStr(sngResellPrice)

    End Function

    ''' <summary>
    ''' Same pattern, reading the Resell column; an unmatched part returns "0".
    ''' </summary>
    Public Shared Function PKPartsReturnResell(ByVal oWindow As Window, ByRef strPartNumber As String) As String

        Dim sngResell As Single = 0

        Dim oSQLStatementBuilder As New System.Text.StringBuilder
        Dim tempDataTable As DataTable = Nothing
        Dim tempDataRow As DataRow

        oSQLStatementBuilder.Append("SELECT Resell FROM Milenix_ItemMasters WHERE Code = '" & EscapeForSQL(strPartNumber) & "'")
        FillAttributeDataset(oSQLStatementBuilder.ToString, tempDataTable, oWindow.LibraryObject)

        If Not tempDataTable Is Nothing Then
            If tempDataTable.Rows.Count > 0 Then

                For Each tempDataRow In tempDataTable.Rows

                    If tempDataRow("Resell").ToString <> "" Then sngResell = tempDataRow("Resell").ToString

                Next

            End If

        End If

        Return CStr(sngResell)

    End Function

    ''' <summary>
    ''' Searches special-order hardware for any vendor part number containing the given text, and
    ''' returns four fields: "description|vendor|price|lead time". With no match the result is
    ''' "CustomSpecialOrderPart|CustomSpecialOrderPart|0|0". With several matches the last row's
    ''' values are returned.
    ''' </summary>
    Public Shared Function PKOtherPartSpecialOrderHardwareData(ByVal oWindow As Window, ByRef strPartNumber As String) As String

        Dim strFuncTionReturnValue As String = ""

        Dim strPartDescription As String = "CustomSpecialOrderPart"
        Dim strPartSO As String = "CustomSpecialOrderPart"
        Dim strVendor As String = "CustomSpecialOrderPart"
        Dim strFamily As String = "CustomSpecialOrderPart"
        Dim dblPrice As String = "0"
        Dim strVendorLeadTime As String = "0"

        Dim oStringBuilder As New System.Text.StringBuilder
        Dim tempDataTable As DataTable = Nothing
        Dim tempDataRow As DataRow

        ' The part number is wrapped in % on both sides, so "123" also matches "A1234".
        oStringBuilder.Append("SELECT VendorPartDescription, Vendor, FamilyID, Price, VendorLeadTime FROM Milenix_SP_Purchasing_SpecialOrderHardware WHERE VendorPartNumber like '%" & EscapeForSQL(strPartNumber) & "%'")

        FillAttributeDataset(oStringBuilder.ToString, tempDataTable, oWindow.LibraryObject)

        If Not tempDataTable Is Nothing Then

            If tempDataTable.Rows.Count > 0 Then

                For Each tempDataRow In tempDataTable.Rows

                    strPartDescription = tempDataRow("VendorPartDescription").ToString
                    strVendor = tempDataRow("Vendor").ToString
                    strFamily = tempDataRow("FamilyID").ToString
                    dblPrice = tempDataRow("Price").ToString
                    strVendorLeadTime = tempDataRow("VendorLeadTime").ToString

                Next


            End If

        End If

        ' The field order here is what callers split on; FamilyID is read into strFamily but is
        ' not part of the returned string.
        strFuncTionReturnValue = strPartDescription & "|" & strVendor & "|" & dblPrice & "|" & strVendorLeadTime

        Return strFuncTionReturnValue

    End Function

    'strTempVendorNameNumber = "Vendor Name" Then use VendorNumber to retrieve Vendor Name

    Public Shared Function PKOtherPartByVendorNumberData(ByVal oWindow As Window, ByRef strTempVendorNameNumber As String) As String

        Dim strFuncTionReturnValue As String = ""

        Dim strQuestionVendorName As String
        Dim strVendorName As String = "CustomSpecialOrderPart"
        Dim strPartSO As String = "CustomSpecialOrderPart"
        Dim strVendorNumber As String

        Dim oStringBuilder As New System.Text.StringBuilder
        Dim tempDataTable As DataTable = Nothing
        Dim tempDataRow As DataRow
        Dim tempDataRow2 As DataRow

        ' The vendor name answer is read but not used by either branch.
        strQuestionVendorName = GetQuestionCurrentBackEndValue(oWindow, "Part", "Vendor Name", True, "")
        strVendorNumber = GetQuestionCurrentBackEndValue(oWindow, "Part", "Vendor Number", True, "")

        ' This branch leaves the argument unchanged, so the "Vendor Number" test below cannot also
        ' pass and the shared oStringBuilder only ever holds one query.
        If strTempVendorNameNumber = "Vendor Name" Then
            oStringBuilder.Append("SELECT Name FROM Milenix_Vendors WHERE VendorNumber = '" & EscapeForSQL(strVendorNumber) & "'")
            FillAttributeDataset(oStringBuilder.ToString, tempDataTable, oWindow.LibraryObject)

            If Not tempDataTable Is Nothing Then

                If tempDataTable.Rows.Count > 0 Then

                    For Each tempDataRow In tempDataTable.Rows

                        strVendorName = tempDataRow("Name").ToString

                    Next


                End If

            End If

            strFuncTionReturnValue = strVendorName
        End If

        If strTempVendorNameNumber = "Vendor Number" Then
            ' The caller's variable is overwritten here with the vendor number, even if the lookup
            ' below finds no vendor.
            strTempVendorNameNumber = strVendorNumber

            oStringBuilder.Append("SELECT Name FROM Milenix_Vendors WHERE VendorNumber = '" & EscapeForSQL(strVendorNumber) & "'")
            FillAttributeDataset(oStringBuilder.ToString, tempDataTable, oWindow.LibraryObject)

            If Not tempDataTable Is Nothing Then

                If tempDataTable.Rows.Count > 0 Then

                    For Each tempDataRow2 In tempDataTable.Rows

                        strVendorName = tempDataRow2("Name").ToString

                    Next


                End If

            End If

            ' Both modes return the vendor name, or "CustomSpecialOrderPart" when no vendor row
            ' matches.
            strFuncTionReturnValue = strVendorName
        End If

        Return strFuncTionReturnValue

    End Function

    'Fill in default Vendor Name if strVendorNumber does not exist in Milenix_Vendorslist
    Public Shared Function PKOtherPartByVendorNameFromNumber(ByVal oWindow As Window, ByRef strVendorNumber As String) As String

        Dim strFuncTionReturnValue As String = ""

        Dim strVendorName As String = "CustomSpecialOrderPart"
        Dim strPartSO As String = "CustomSpecialOrderPart"

        Dim oStringBuilder As New System.Text.StringBuilder
        Dim tempDataTable As DataTable = Nothing
        Dim tempDataRow As DataRow

        oStringBuilder.Append("SELECT Name FROM Milenix_Vendors WHERE VendorNumber = '" & EscapeForSQL(strVendorNumber) & "'")
        FillAttributeDataset(oStringBuilder.ToString, tempDataTable, oWindow.LibraryObject)

        If Not tempDataTable Is Nothing Then

            If tempDataTable.Rows.Count > 0 Then

                For Each tempDataRow In tempDataTable.Rows

                    strVendorName = tempDataRow("Name").ToString

                Next

            End If

        End If

        ' Detects "no match" by the placeholder still being in place, since the loop only
        ' overwrites it when rows exist.
        If strVendorName = "CustomSpecialOrderPart" Then

            strVendorName = "Invalid Vendor Number"
        End If

        strFuncTionReturnValue = strVendorName

        Return strFuncTionReturnValue

    End Function

    'Fill in default Vendor Number if strVendorName does not exist in Milenix_Vendorslist
    Public Shared Function PKOtherPartByVendorNumberFromName(ByVal oWindow As Window, ByRef strVendorName As String) As String

        Dim strFuncTionReturnValue As String = ""

        Dim strPartSO As String = "CustomSpecialOrderPart"
        Dim strVendorNumber As String = "CustomSpecialOrderPart"

        Dim oStringBuilder As New System.Text.StringBuilder
        Dim tempDataTable As DataTable = Nothing
        Dim tempDataRow As DataRow

        oStringBuilder.Append("SELECT VendorNumber FROM Milenix_Vendors WHERE Name = '" & EscapeForSQL(strVendorName) & "'")
        FillAttributeDataset(oStringBuilder.ToString, tempDataTable, oWindow.LibraryObject)

        If Not tempDataTable Is Nothing Then

            If tempDataTable.Rows.Count > 0 Then

                For Each tempDataRow In tempDataTable.Rows

                    strVendorNumber = tempDataRow("VendorNumber").ToString

                Next

            End If

        End If

        strFuncTionReturnValue = strVendorNumber
        Return strFuncTionReturnValue

    End Function

    ''' <summary>
    ''' Chains three lookups from a vendor part number: the VendorPartLocations table gives VendorID
    ''' and ItemMasterID, the item master gives the part Code, and the vendors table gives the Name.
    ''' Returns "vendor name|item code". With no match at all the result is
    ''' "|CustomSpecialOrderPart".
    ''' </summary>
    Public Shared Function PKOtherPartVendorData(ByVal oWindow As Window, ByRef strPartNumber As String) As String

        Dim strFuncTionReturnValue As String = ""

        Dim strVendor As String = "CustomSpecialOrderPart"
        Dim strVendorNumber As String = "CustomSpecialOrderPart"
        Dim strProfile As String = "CustomSpecialOrderPart"
        Dim strPartSO As String = ""
        Dim strVendorName As String = ""
        Dim strPartDescription As String = ""

        Dim oStringBuilder As New System.Text.StringBuilder
        Dim tempDataTable As DataTable = Nothing
        Dim tempDataRow As DataRow
        'Get VendorNumber From VendorPartLocations Table
        oStringBuilder.Append("SELECT VendorID,ItemMasterID FROM Milenix_VendorPartLocations WHERE VendorPartNumber = '" & EscapeForSQL(strPartNumber) & "'")
        FillAttributeDataset(oStringBuilder.ToString, tempDataTable, oWindow.LibraryObject)

        If Not tempDataTable Is Nothing Then
            If tempDataTable.Rows.Count > 0 Then
                For Each tempDataRow In tempDataTable.Rows
                    ' With several location rows the last one supplies both IDs, so the vendor and
                    ' item below always come from the same row.
                    strVendorNumber = tempDataRow("VendorID").ToString
                    strProfile = tempDataRow("ItemMasterID").ToString
                Next

            End If

        End If

        Dim oStringBuilder2 As New System.Text.StringBuilder
        Dim tempDataTable2 As DataTable = Nothing
        Dim tempDataRow2 As DataRow

        ' Skips the item query when no location row was found, or when the row's ItemMasterID is
        ' the text "UNKNOWN".
        If strProfile <> "UNKNOWN" And strProfile <> "CustomSpecialOrderPart" Then
            oStringBuilder2.Append("SELECT Code FROM Milenix_ItemMasters WHERE ID = '" & EscapeForSQL(strProfile) & "'")
            FillAttributeDataset(oStringBuilder2.ToString, tempDataTable2, oWindow.LibraryObject)
            If Not tempDataTable2 Is Nothing Then
                If tempDataTable2.Rows.Count > 0 Then
                    For Each tempDataRow2 In tempDataTable2.Rows
                        strPartSO = tempDataRow2("Code").ToString
                    Next
                    If strPartSO <> "" Then
                        ' strVendor, despite its name, carries the item Code into the second
                        ' returned field; an empty Code keeps the placeholder.
                        strVendor = strPartSO
                    End If

                End If
            End If
        End If
        'Get VendorName From vendorlist table
        Dim oStringBuilder3 As New System.Text.StringBuilder
        Dim tempDataTable3 As DataTable = Nothing
        Dim tempDataRow3 As DataRow

        ' The vendor query runs only for a real VendorID, excluding empty values, "UNKNOWN" and
        ' the untouched placeholder.
        If strVendorNumber <> "" And strVendorNumber <> "UNKNOWN" And strVendorNumber <> "CustomSpecialOrderPart" Then
            ' This lookup filters vendors by VendorID, whereas the other vendor lookups in this
            ' class filter by VendorNumber.
            oStringBuilder3.Append("SELECT Name FROM Milenix_Vendors WHERE VendorID = '" & EscapeForSQL(strVendorNumber) & "'")
            FillAttributeDataset(oStringBuilder3.ToString, tempDataTable3, oWindow.LibraryObject)
            If Not tempDataTable3 Is Nothing Then
                If tempDataTable3.Rows.Count > 0 Then
                    For Each tempDataRow3 In tempDataTable3.Rows
                        strVendorName = tempDataRow3("Name").ToString
                    Next
                    If strVendorName <> "" Then
                        ' strPartDescription carries the vendor name into the first field and
                        ' stays "" if no vendor was found.
                        strPartDescription = strVendorName
                    End If

                End If
            End If
        End If

        strFuncTionReturnValue = strPartDescription & "|" & strVendor

        Return strFuncTionReturnValue

    End Function

    ''' <summary>
    ''' Reads one item by exact Code and returns six fields: "description|UOM|resell price|lead
    ''' time|resell|group ID". Unmatched parts give "Unknown" and "UNKNOWN" defaults. The lead time,
    ''' however, always comes from the window-based lead-time helper.
    ''' </summary>
    Public Shared Function PKOtherPartData(ByVal oWindow As Window, ByRef strPartNumber As String) As String

        Dim strFuncTionReturnValue As String = ""

        Dim strPartDescription As String = "Unknown"
        Dim strUOM As String = "UNKNOWN"
        Dim strPartLeadTime As String = "UNKNOWN"
        Dim strResellPrice As String = "UNKNOWN"
        Dim strResell As String = "UNKNOWN"
        Dim strProfile As String = "UNKNOWN"

        Dim oStringBuilder As New System.Text.StringBuilder
        Dim tempDataTable As DataTable = Nothing
        Dim tempDataRow As DataRow

        oStringBuilder.Append("SELECT Description, UOM, Resell, ResellPrice, ResellLeadTime, GroupID FROM Milenix_ItemMasters WHERE Code = '" & EscapeForSQL(strPartNumber) & "'")

        FillAttributeDataset(oStringBuilder.ToString, tempDataTable, oWindow.LibraryObject)

        If Not tempDataTable Is Nothing Then

            If tempDataTable.Rows.Count > 0 Then

                For Each tempDataRow In tempDataTable.Rows

                    strPartDescription = tempDataRow("Description").ToString
                    strUOM = tempDataRow("UOM").ToString
                    strResell = tempDataRow("Resell").ToString
                    strResellPrice = tempDataRow("ResellPrice").ToString
                    ' This value is replaced a few lines below, so the ResellLeadTime column never
                    ' reaches the result.
                    strPartLeadTime = tempDataRow("ResellLeadTime").ToString
                    strProfile = tempDataRow("GroupID").ToString

                Next

            End If

        End If


        ' Lead time depends only on oWindow, not on strPartNumber, so it reflects whatever part
        ' the window currently holds.
        strPartLeadTime = CStr(GetMilenixPartNumberLeadtimeValue(oWindow))

        ' Field order differs from the SELECT list: Resell comes after the lead time, and GroupID
        ' is last.
        strFuncTionReturnValue = strPartDescription & "|" & strUOM & "|" & strResellPrice & "|" & strPartLeadTime & "|" & strResell & "|" & strProfile

        Return strFuncTionReturnValue

    End Function

    ''' <summary>
    ''' Finds item groups whose name contains the given text and returns "GroupID|Name" of the last
    ''' match, or "UNKNOWN|UNKNOWN" when none match.
    ''' </summary>
    Public Shared Function PKProfileData(ByVal oWindow As Window, ByRef strProfileNumberSQL As String) As String

        Dim strFuncTionReturnValue As String = ""

        Dim strGroupID As String = "UNKNOWN"
        Dim strName As String = "UNKNOWN"

        Dim oStringBuilder As New System.Text.StringBuilder
        Dim tempDataTable As DataTable = Nothing
        Dim tempDataRow As DataRow

        ' The search text is wrapped in % on both sides, so a short value can match several groups
        ' and only the last row returned is kept.
        oStringBuilder.Append("SELECT GroupID, Name FROM Milenix_ItemGroups WHERE Name like '%" & EscapeForSQL(strProfileNumberSQL) & "%'")

        FillAttributeDataset(oStringBuilder.ToString, tempDataTable, oWindow.LibraryObject)

        If Not tempDataTable Is Nothing Then

            If tempDataTable.Rows.Count > 0 Then

                For Each tempDataRow In tempDataTable.Rows

                    strGroupID = tempDataRow("GroupID").ToString
                    strName = tempDataRow("Name").ToString

                Next

            End If

        End If
        strFuncTionReturnValue = strGroupID & "|" & strName
        Return strFuncTionReturnValue

    End Function

    ''' <summary>
    ''' Resolves a part's group name in two steps: part Code to GroupID, then GroupID to group Name.
    ''' Both "part not found" and "group not found" return "UNKNOWN".
    ''' </summary>
    Public Shared Function PKProfileByPartNumber(ByVal oWindow As Window, ByRef strPartNumber As String) As String

        Dim strFuncTionReturnValue As String = ""

        Dim strGroupID As String = "UNKNOWN"
        Dim strName As String = "UNKNOWN"

        Dim oStringBuilder As New System.Text.StringBuilder
        Dim tempDataTable As DataTable = Nothing
        Dim tempDataRow As DataRow

        oStringBuilder.Append("SELECT GroupID FROM Milenix_ItemMasters WHERE Code = '" & EscapeForSQL(strPartNumber) & "'")

        FillAttributeDataset(oStringBuilder.ToString, tempDataTable, oWindow.LibraryObject)

        If Not tempDataTable Is Nothing Then

            If tempDataTable.Rows.Count > 0 Then

                For Each tempDataRow In tempDataTable.Rows

                    strGroupID = tempDataRow("GroupID").ToString

                Next

            End If

        End If

        ' Only "UNKNOWN" means no item row. An item row with an empty GroupID still runs the
        ' second query, and that query then looks for GroupID = ''.
        If strGroupID <> "UNKNOWN" Then

            Dim tstDataTable As DataTable = Nothing
            Dim tstStringBuilder As New System.Text.StringBuilder

            tstStringBuilder.Append("SELECT Name FROM Milenix_ItemGroups WHERE GroupID = '" & EscapeForSQL(strGroupID) & "'")

            FillAttributeDataset(tstStringBuilder.ToString, tstDataTable, oWindow.LibraryObject)

            If Not tstDataTable Is Nothing Then

                If tstDataTable.Rows.Count > 0 Then

                    ' tempDataRow is reused for the group rows; it is no longer needed for the
                    ' item rows at this point.
                    For Each tempDataRow In tstDataTable.Rows

                        strName = tempDataRow("Name").ToString

                    Next

                End If

            End If

            ' If the group lookup finds nothing, strName keeps "UNKNOWN", so the result matches
            ' the no-part case.
            strFuncTionReturnValue = strName

        Else

            strFuncTionReturnValue = strGroupID

        End If

        Return strFuncTionReturnValue

    End Function

End Class
