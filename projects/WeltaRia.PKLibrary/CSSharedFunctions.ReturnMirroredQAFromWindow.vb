' Builds one-line text summaries of part attributes, and reads answers from window questions. Each
' public ByPartNumberVS function queries one part table for all rows with the given part number.
' It then folds each column across those rows into a single value, or "Various" when the rows
' disagree. Finally it joins the columns that have values after a heading, as in "DOOR STRIKES
' with Unit Operation->SWING, Strike Type->LATCH". The functions share no state: each uses only
' its own locals and the window's LibraryObject, which goes to FillAttributeDataset with the
' query. The private shared helper looks up one question by group and question name, rewrites two
' bronze floor sill answers in place, and returns the answer.
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Hidden Functions"


    ''' <summary>
    ''' Returns the current answer of the named question in the named group of oWindow, or an empty
    ''' string when the window, the group or the question is Nothing. For the Unit group's Mirrored
    ''' Floor Sill question, the rewrite is stored back into the question itself. Anything that
    ''' reads that question afterwards sees the shortened answer, not only this caller.
    ''' </summary>
    Private Shared Function ReturnMirroredQAFromWindow(ByVal oWindow As AWindow, ByVal strWindowQG As String, ByVal strWindowQ As String) As String
        ' A Nothing window skips all lookups and falls through to the empty-string return at the
        ' end instead of raising.
        If Not oWindow Is Nothing Then
            Dim oWindowQNg As QuestionGroup = Nothing
            Dim oWindowQ As Question = Nothing
            Dim strWindowQValue As String

            ' The group is found by its name; if the lookup gives Nothing, nothing further is read
            ' and the empty string is returned.
            oWindowQNg = oWindow.QuestionGroups.Item(strWindowQG)
            If Not oWindowQNg Is Nothing Then
                ' The question is found by name inside the group just found, so the same question
                ' name under a different group is a different question.
                oWindowQ = oWindowQNg.Questions.Item(strWindowQ)
                If Not oWindowQ Is Nothing Then
                    ' Only this one group and question pair is ever rewritten; every other
                    ' question's answer is returned as stored. VB's And evaluates both
                    ' comparisons, which does no harm here because neither has side effects.
                    If strWindowQG = "Unit" And strWindowQ = "Mirrored Floor Sill" Then
                        strWindowQValue = oWindowQ.CurrentStringValue
                        ' Example: a stored "Bronze Weep Sill" becomes "Weep Sill", and "Bronze w/
                        ' Adjustable Wood Cap" becomes "Adjustable Wood Cap". Any other answer,
                        ' including one already shortened, is left unchanged, so a second call
                        ' changes nothing more.
                        If strWindowQValue = "Bronze Weep Sill" Then
                            oWindowQ.CurrentStringValue = "Weep Sill"
                        ElseIf strWindowQValue = "Bronze w/ Adjustable Wood Cap" Then
                            oWindowQ.CurrentStringValue = "Adjustable Wood Cap"
                        End If
                    End If
                    ' The value is read again after any rewrite, so the caller gets the shortened
                    ' text rather than the bronze one.
                    Return oWindowQ.CurrentStringValue
                End If
            End If
        End If
        ' Reached when any of the three lookups gives Nothing; a caller can't tell a missing
        ' question from one whose answer is empty.
        Return ""
    End Function


    ''' <summary>
    ''' Summarizes all rows of the window operating hardware table that carry strPartNumber as a
    ''' single line starting "WINDOW OPERATING/LOCKING HARDWARE with", naming each of six columns at
    ''' most once. The other ByPartNumberVS functions below follow the same three steps (query, fold
    ''' per column, format) against their own tables and columns.
    ''' </summary>
    Public Function ByPartNumberVSWindowHardware(ByVal owindow As Window, ByVal strPartNumber As String) As String
        ' Stays empty unless the query returns at least one row, so an unknown part number gives
        ' the caller an empty string.
        Dim strVariations As String = ""
        Dim dt As DataTable = Nothing
        Dim strSQL As String = ""
        ' Each accumulator is "" until a row gives a non-empty value for its column. It then holds
        ' that value, and becomes "Various" once a different value turns up.
        Dim strCompProduct As String = ""
        Dim strModel As String = ""
        Dim strHardwareType As String = ""
        Dim strAttachedTo As String = ""
        Dim strHardwareComponentPart As String = ""
        Dim strIndPart As String = ""
        ' Set only when rows come back. A part whose rows are all blank still gets the heading
        ' text, while a part with no rows gets "".
        Dim boolHasData As Boolean = False

        'get data for hardware
        strSQL = "SELECT [Component Product], [Model], [Hardware Type], [This Part is Attached To or Associated With], [Hardware Component Part], [Individual Part] FROM [Milenix_CompParts_WindowOperatingHardware]"
        ' Single quotes in the part number are doubled so the value stays inside the quoted SQL
        ' literal. For example, 12'A is sent as '12''A' and still matches the text 12'A.
        strSQL = strSQL & " WHERE [Part Number] = '" & Replace(strPartNumber, "'", "''") & "'"
        ' dt is passed in as Nothing and is expected to come back holding the query result; the
        ' checks below handle it still being Nothing after the call.
        FillAttributeDataset(strSQL, dt, owindow.LibraryObject)

        If Not dt Is Nothing Then
            ' Zero rows leave boolHasData False, so the function returns "" rather than a bare
            ' heading.
            If dt.Rows.Count > 0 Then
                boolHasData = True
                ' Each column is folded on its own across all rows, so one row can supply Model
                ' while another supplies Hardware Type.
                For Each dr As DataRow In dt.Rows
                    'only add or modify variation count if field contains data
                    If Not dr.Item("Component Product") Is Nothing Then
                        ' DataRow.Item returns DBNull rather than Nothing for a database null, and
                        ' DBNull's ToString is empty. This length test is therefore what skips
                        ' null and blank cells, so they never turn a value into Various.
                        If dr.Item("Component Product").ToString.Length > 0 Then
                            ' The first non-empty value found is kept as it is.
                            If strCompProduct = "" Then
                                strCompProduct = dr.Item("Component Product").ToString
                            Else
                                ' Example: Component Product values "Casement", "", "Casement",
                                ' "Awning" give "Casement" after rows one to three and "Various"
                                ' after row four. A fifth "Casement" keeps "Various", because it
                                ' differs from the text "Various".
                                If strCompProduct <> dr.Item("Component Product").ToString Then
                                    strCompProduct = "Various"
                                End If
                            End If
                        End If
                    End If
                    ' Model and each later column follow the same keep-first, else-Various rule as
                    ' Component Product.
                    If Not dr.Item("Model") Is Nothing Then
                        If dr.Item("Model").ToString.Length > 0 Then
                            If strModel = "" Then
                                strModel = dr.Item("Model").ToString
                            Else
                                If strModel <> dr.Item("Model").ToString Then
                                    strModel = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Hardware Type") Is Nothing Then
                        If dr.Item("Hardware Type").ToString.Length > 0 Then
                            If strHardwareType = "" Then
                                strHardwareType = dr.Item("Hardware Type").ToString
                            Else
                                If strHardwareType <> dr.Item("Hardware Type").ToString Then
                                    strHardwareType = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("This Part is Attached To or Associated With") Is Nothing Then
                        If dr.Item("This Part is Attached To or Associated With").ToString.Length > 0 Then
                            If strAttachedTo = "" Then
                                strAttachedTo = dr.Item("This Part is Attached To or Associated With").ToString
                            Else
                                If strAttachedTo <> dr.Item("This Part is Attached To or Associated With").ToString Then
                                    strAttachedTo = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Hardware Component Part") Is Nothing Then
                        If dr.Item("Hardware Component Part").ToString.Length > 0 Then
                            If strHardwareComponentPart = "" Then
                                strHardwareComponentPart = dr.Item("Hardware Component Part").ToString
                            Else
                                If strHardwareComponentPart <> dr.Item("Hardware Component Part").ToString Then
                                    strHardwareComponentPart = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Individual Part") Is Nothing Then
                        If dr.Item("Individual Part").ToString.Length > 0 Then
                            If strIndPart = "" Then
                                strIndPart = dr.Item("Individual Part").ToString
                            Else
                                If strIndPart <> dr.Item("Individual Part").ToString Then
                                    strIndPart = "Various"
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End If

        ' Formatting happens only when rows were found. Each column with a value adds one "
        ' Label->VALUE," segment in a fixed order; the value is upper-cased, so "Various" shows as
        ' VARIOUS, and the label stays as written.
        If boolHasData Then
            ' The Component Product column appears under the label "Sub Category". Every other
            ' column here appears under its own column name.
            strVariations = "WINDOW OPERATING/LOCKING HARDWARE with"
            If strCompProduct <> "" Then
                strVariations = strVariations & " Sub Category->" & strCompProduct.ToUpper & ","
            End If
            If strModel <> "" Then
                strVariations = strVariations & " Model->" & strModel.ToUpper & ","
            End If
            If strHardwareType <> "" Then
                strVariations = strVariations & " Hardware Type->" & strHardwareType.ToUpper & ","
            End If
            If strAttachedTo <> "" Then
                strVariations = strVariations & " This Part is Attached To or Associated With->" & strAttachedTo.ToUpper & ","
            End If
            If strHardwareComponentPart <> "" Then
                strVariations = strVariations & " Hardware Component Part->" & strHardwareComponentPart.ToUpper & ","
            End If
            If strIndPart <> "" Then
                strVariations = strVariations & " Individual Part->" & strIndPart.ToUpper & ","
            End If
            ' If no column had a value, no comma was added, and the bare heading "WINDOW
            ' OPERATING/LOCKING HARDWARE with" is returned as it is.
            If strVariations.EndsWith(",") Then
                ' The text starts with the fixed heading and ends with the comma, so Trim leaves
                ' its length unchanged and index Length - 1 is that comma. Example: "... with
                ' Model->X100," becomes "... with Model->X100".
                strVariations = strVariations.Trim.Remove(strVariations.Length - 1)
            End If
        End If

        ' Empty when no rows were found; otherwise the heading followed by zero or more segments.
        Return strVariations
    End Function
    ''' <summary>
    ''' Summarizes the door handle sets rows for strPartNumber after the heading "DOOR HANDLE SETS
    ''' with", folding eight columns with the same keep-first, else-Various rule. Returns "" when no
    ''' rows are found.
    ''' </summary>
    Public Function ByPartNumberVSDoorHandleSets(ByVal owindow As Window, ByVal strPartNumber As String) As String
        Dim strVariations As String = ""
        Dim dt As DataTable = Nothing
        Dim strSQL As String = ""
        Dim stroperation As String = ""
        Dim strHardwareType As String = ""
        Dim strHWCompPart As String = ""
        Dim strIndPart As String = ""
        Dim strActivePanel As String = ""
        Dim strPanelThick As String = ""
        Dim strPanelHinge As String = ""
        Dim strDHType As String = ""
        Dim boolHasData As Boolean = False

        'get data for handle sets
        strSQL = "SELECT [Unit Operation], [Hardware Type], [Handle Set Component Part], [Individual Part], [Active Panel], [Panel Thickness], [Panel Hinging], [Door Handle Type] FROM [Milenix_CompParts_DoorHandleSets]"
        ' Single quotes in the part number are doubled so the WHERE literal stays closed around
        ' the whole value.
        strSQL = strSQL & " WHERE [Part Number] = '" & Replace(strPartNumber, "'", "''") & "'"
        ' The query goes through the window's LibraryObject, so owindow must not be Nothing here;
        ' dt may still come back as Nothing.
        FillAttributeDataset(strSQL, dt, owindow.LibraryObject)

        If Not dt Is Nothing Then
            ' Without rows, boolHasData stays False and the caller gets "", not the heading.
            If dt.Rows.Count > 0 Then
                boolHasData = True
                ' Example for Panel Thickness: rows holding "1-3/4", a null and "1-3/4" give
                ' "1-3/4". If a third row held "2-1/4" instead, the result would be "Various".
                For Each dr As DataRow In dt.Rows
                    'only add or modify variation count if field contains data
                    If Not dr.Item("Unit Operation") Is Nothing Then
                        ' Blank and DBNull cells have an empty ToString and are skipped, so they
                        ' neither set nor change the accumulated value.
                        If dr.Item("Unit Operation").ToString.Length > 0 Then
                            If stroperation = "" Then
                                stroperation = dr.Item("Unit Operation").ToString
                            Else
                                If stroperation <> dr.Item("Unit Operation").ToString Then
                                    stroperation = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Hardware Type") Is Nothing Then
                        If dr.Item("Hardware Type").ToString.Length > 0 Then
                            If strHardwareType = "" Then
                                strHardwareType = dr.Item("Hardware Type").ToString
                            Else
                                If strHardwareType <> dr.Item("Hardware Type").ToString Then
                                    strHardwareType = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Handle Set Component Part") Is Nothing Then
                        If dr.Item("Handle Set Component Part").ToString.Length > 0 Then
                            If strHWCompPart = "" Then
                                strHWCompPart = dr.Item("Handle Set Component Part").ToString
                            Else
                                If strHWCompPart <> dr.Item("Handle Set Component Part").ToString Then
                                    strHWCompPart = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Individual Part") Is Nothing Then
                        If dr.Item("Individual Part").ToString.Length > 0 Then
                            If strIndPart = "" Then
                                strIndPart = dr.Item("Individual Part").ToString
                            Else
                                If strIndPart <> dr.Item("Individual Part").ToString Then
                                    strIndPart = "Various"
                                End If
                            End If
                        End If
                    End If
                    ' Active Panel, Panel Thickness, Panel Hinging and Door Handle Type are
                    ' compared as their ToString text, so two spellings of the same value count as
                    ' different and give Various.
                    If Not dr.Item("Active Panel") Is Nothing Then
                        If dr.Item("Active Panel").ToString.Length > 0 Then
                            If strActivePanel = "" Then
                                strActivePanel = dr.Item("Active Panel").ToString
                            Else
                                If strActivePanel <> dr.Item("Active Panel").ToString Then
                                    strActivePanel = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Panel Thickness") Is Nothing Then
                        If dr.Item("Panel Thickness").ToString.Length > 0 Then
                            If strPanelThick = "" Then
                                strPanelThick = dr.Item("Panel Thickness").ToString
                            Else
                                If strPanelThick <> dr.Item("Panel Thickness").ToString Then
                                    strPanelThick = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Panel Hinging") Is Nothing Then
                        If dr.Item("Panel Hinging").ToString.Length > 0 Then
                            If strPanelHinge = "" Then
                                strPanelHinge = dr.Item("Panel Hinging").ToString
                            Else
                                If strPanelHinge <> dr.Item("Panel Hinging").ToString Then
                                    strPanelHinge = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Door Handle Type") Is Nothing Then
                        If dr.Item("Door Handle Type").ToString.Length > 0 Then
                            If strDHType = "" Then
                                strDHType = dr.Item("Door Handle Type").ToString
                            Else
                                If strDHType <> dr.Item("Door Handle Type").ToString Then
                                    strDHType = "Various"
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End If

        If boolHasData Then
            ' Segments follow the SELECT column order, each under its column name. For example,
            ' one row with only Unit Operation "Swing" and Hardware Type "Lever" gives "DOOR
            ' HANDLE SETS with Unit Operation->SWING, Hardware Type->LEVER".
            strVariations = "DOOR HANDLE SETS with"
            If stroperation <> "" Then
                strVariations = strVariations & " Unit Operation->" & stroperation.ToUpper & ","
            End If
            If strHardwareType <> "" Then
                strVariations = strVariations & " Hardware Type->" & strHardwareType.ToUpper & ","
            End If
            If strHWCompPart <> "" Then
                strVariations = strVariations & " Handle Set Component Part->" & strHWCompPart.ToUpper & ","
            End If
            If strIndPart <> "" Then
                strVariations = strVariations & " Individual Part->" & strIndPart.ToUpper & ","
            End If
            If strActivePanel <> "" Then
                strVariations = strVariations & " Active Panel->" & strActivePanel.ToUpper & ","
            End If
            If strPanelThick <> "" Then
                strVariations = strVariations & " Panel Thickness->" & strPanelThick.ToUpper & ","
            End If
            If strPanelHinge <> "" Then
                strVariations = strVariations & " Panel Hinging->" & strPanelHinge.ToUpper & ","
            End If
            If strDHType <> "" Then
                strVariations = strVariations & " Door Handle Type->" & strDHType.ToUpper & ","
            End If
            ' When no column had data, the heading has no trailing comma and is returned
            ' unchanged.
            If strVariations.EndsWith(",") Then
                ' Trim doesn't shorten text that begins with the heading and ends with a comma, so
                ' the index from the untrimmed length still points at the final comma.
                strVariations = strVariations.Trim.Remove(strVariations.Length - 1)
            End If
        End If

        Return strVariations
    End Function
    ''' <summary>
    ''' Summarizes the door locking hardware rows for strPartNumber after "DOOR HARDWARE with",
    ''' covering five columns. Returns "" when the query gives no table or no rows.
    ''' </summary>
    Public Function ByPartNumberVSDoorHardware(ByVal owindow As Window, ByVal strPartNumber As String) As String
        Dim strVariations As String = ""
        Dim dt As DataTable = Nothing
        Dim strSQL As String = ""
        Dim strOPeration As String = ""
        Dim strHWCompPart As String = ""
        Dim strDoorHW As String = ""
        Dim strIndPart As String = ""
        Dim strHeight As String = ""
        Dim boolHasData As Boolean = False

        'get data for door hw
        strSQL = "SELECT [Unit Operation], [Hardware Component Part], [Door Hardware], [Individual Part], [Door Height] FROM [Milenix_CompParts_DoorLockingHardware]"
        ' Doubling single quotes keeps a part number containing an apostrophe inside the SQL
        ' string literal.
        strSQL = strSQL & " WHERE [Part Number] = '" & Replace(strPartNumber, "'", "''") & "'"
        ' dt starts as Nothing and is checked again below, so a call that leaves it unset just
        ' gives an empty result.
        FillAttributeDataset(strSQL, dt, owindow.LibraryObject)

        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                ' Rows exist, so at least the heading will be returned even if every cell turns
                ' out blank.
                boolHasData = True
                ' Each of the five columns is folded independently across the rows in the order
                ' the table returns them.
                For Each dr As DataRow In dt.Rows
                    'only add or modify variation count if field contains data
                    If Not dr.Item("Unit Operation") Is Nothing Then
                        ' Empty and DBNull cells are skipped, so a blank row doesn't break
                        ' agreement between the other rows.
                        If dr.Item("Unit Operation").ToString.Length > 0 Then
                            If strOPeration = "" Then
                                strOPeration = dr.Item("Unit Operation").ToString
                            Else
                                If strOPeration <> dr.Item("Unit Operation").ToString Then
                                    strOPeration = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Hardware Component Part") Is Nothing Then
                        If dr.Item("Hardware Component Part").ToString.Length > 0 Then
                            If strHWCompPart = "" Then
                                strHWCompPart = dr.Item("Hardware Component Part").ToString
                            Else
                                If strHWCompPart <> dr.Item("Hardware Component Part").ToString Then
                                    strHWCompPart = "Various"
                                End If
                            End If
                        End If
                    End If
                    ' Door Hardware, like the others, keeps its first value and switches to
                    ' "Various" on the first row that disagrees.
                    If Not dr.Item("Door Hardware") Is Nothing Then
                        If dr.Item("Door Hardware").ToString.Length > 0 Then
                            If strDoorHW = "" Then
                                strDoorHW = dr.Item("Door Hardware").ToString
                            Else
                                If strDoorHW <> dr.Item("Door Hardware").ToString Then
                                    strDoorHW = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Individual Part") Is Nothing Then
                        If dr.Item("Individual Part").ToString.Length > 0 Then
                            If strIndPart = "" Then
                                strIndPart = dr.Item("Individual Part").ToString
                            Else
                                If strIndPart <> dr.Item("Individual Part").ToString Then
                                    strIndPart = "Various"
                                End If
                            End If
                        End If
                    End If
                    ' Door Height is compared through its ToString text, so values that print
                    ' differently count as different and produce Various.
                    If Not dr.Item("Door Height") Is Nothing Then
                        If dr.Item("Door Height").ToString.Length > 0 Then
                            If strHeight = "" Then
                                strHeight = dr.Item("Door Height").ToString
                            Else
                                If strHeight <> dr.Item("Door Height").ToString Then
                                    strHeight = "Various"
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End If

        If boolHasData Then
            ' Segment order is Unit Operation, Hardware Component Part, Door Hardware, Individual
            ' Part, Door Height; a column without any value is left out entirely.
            strVariations = "DOOR HARDWARE with"
            If strOPeration <> "" Then
                strVariations = strVariations & " Unit Operation->" & strOPeration.ToUpper & ","
            End If
            If strHWCompPart <> "" Then
                strVariations = strVariations & " Hardware Component Part->" & strHWCompPart.ToUpper & ","
            End If
            If strDoorHW <> "" Then
                strVariations = strVariations & " Door Hardware->" & strDoorHW.ToUpper & ","
            End If
            If strIndPart <> "" Then
                strVariations = strVariations & " Individual Part->" & strIndPart.ToUpper & ","
            End If
            If strHeight <> "" Then
                strVariations = strVariations & " Door Height->" & strHeight.ToUpper & ","
            End If
            ' The comma check also covers rows that were all blank, where only the heading exists
            ' and nothing is removed.
            If strVariations.EndsWith(",") Then
                ' Drops the single trailing comma; earlier commas stay as separators between
                ' segments.
                strVariations = strVariations.Trim.Remove(strVariations.Length - 1)
            End If
        End If

        Return strVariations
    End Function
    ''' <summary>
    ''' Summarizes the door hinge rows for strPartNumber after "DOOR HINGES with", covering seven
    ''' columns with the same keep-first, else-Various fold. An empty string means no rows.
    ''' </summary>
    Public Function ByPartNumberVSDoorHinges(ByVal owindow As Window, ByVal strPartNumber As String) As String
        Dim strVariations As String = ""
        Dim dt As DataTable = Nothing
        Dim strSQL As String = ""
        Dim stroperation As String = ""
        Dim strHardwareType As String = ""
        Dim strHwCompPart As String = ""
        Dim strIndPart As String = ""
        Dim strPanelThick As String = ""
        Dim strPanelHinge As String = ""
        Dim strHingeType As String = ""
        Dim boolHasData As Boolean = False

        'get data drom hinges
        strSQL = "SELECT [Unit Operation], [Hardware Type], [Hinge Component Part], [Individual Part], [Panel Thickness], [Panel Hinging], [Hinge Type] FROM [Milenix_CompParts_DoorHinge]"
        ' Apostrophes in the part number are doubled so the literal is not cut short.
        strSQL = strSQL & " WHERE [Part Number] = '" & Replace(strPartNumber, "'", "''") & "'"
        ' The query runs through owindow.LibraryObject; the result lands in dt, which may remain
        ' Nothing.
        FillAttributeDataset(strSQL, dt, owindow.LibraryObject)

        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                ' Any returned row, even an all-blank one, makes the result at least "DOOR HINGES
                ' with".
                boolHasData = True
                For Each dr As DataRow In dt.Rows
                    'only add or modify variation count if field contains data
                    If Not dr.Item("Unit Operation") Is Nothing Then
                        If dr.Item("Unit Operation").ToString.Length > 0 Then
                            If stroperation = "" Then
                                stroperation = dr.Item("Unit Operation").ToString
                            Else
                                If stroperation <> dr.Item("Unit Operation").ToString Then
                                    stroperation = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Hardware Type") Is Nothing Then
                        If dr.Item("Hardware Type").ToString.Length > 0 Then
                            If strHardwareType = "" Then
                                strHardwareType = dr.Item("Hardware Type").ToString
                            Else
                                If strHardwareType <> dr.Item("Hardware Type").ToString Then
                                    strHardwareType = "Various"
                                End If
                            End If
                        End If
                    End If
                    ' The Hinge Component Part column feeds strHwCompPart and is shown under the
                    ' label "Hinge Component Part".
                    If Not dr.Item("Hinge Component Part") Is Nothing Then
                        If dr.Item("Hinge Component Part").ToString.Length > 0 Then
                            If strHwCompPart = "" Then
                                strHwCompPart = dr.Item("Hinge Component Part").ToString
                            Else
                                If strHwCompPart <> dr.Item("Hinge Component Part").ToString Then
                                    strHwCompPart = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Individual Part") Is Nothing Then
                        If dr.Item("Individual Part").ToString.Length > 0 Then
                            If strIndPart = "" Then
                                strIndPart = dr.Item("Individual Part").ToString
                            Else
                                If strIndPart <> dr.Item("Individual Part").ToString Then
                                    strIndPart = "Various"
                                End If
                            End If
                        End If
                    End If
                    ' Panel Thickness and Panel Hinging use the same names as in the handle set
                    ' summary, but here they are read from the hinge table.
                    If Not dr.Item("Panel Thickness") Is Nothing Then
                        If dr.Item("Panel Thickness").ToString.Length > 0 Then
                            If strPanelThick = "" Then
                                strPanelThick = dr.Item("Panel Thickness").ToString
                            Else
                                If strPanelThick <> dr.Item("Panel Thickness").ToString Then
                                    strPanelThick = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Panel Hinging") Is Nothing Then
                        If dr.Item("Panel Hinging").ToString.Length > 0 Then
                            If strPanelHinge = "" Then
                                strPanelHinge = dr.Item("Panel Hinging").ToString
                            Else
                                If strPanelHinge <> dr.Item("Panel Hinging").ToString Then
                                    strPanelHinge = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Hinge Type") Is Nothing Then
                        If dr.Item("Hinge Type").ToString.Length > 0 Then
                            If strHingeType = "" Then
                                strHingeType = dr.Item("Hinge Type").ToString
                            Else
                                If strHingeType <> dr.Item("Hinge Type").ToString Then
                                    strHingeType = "Various"
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End If

        If boolHasData Then
            ' Example: two rows with Hinge Type "Butt" and "Spring" and nothing else filled give
            ' "DOOR HINGES with Hinge Type->VARIOUS".
            strVariations = "DOOR HINGES with"
            If stroperation <> "" Then
                strVariations = strVariations & " Unit Operation->" & stroperation.ToUpper & ","
            End If
            If strHardwareType <> "" Then
                strVariations = strVariations & " Hardware Type->" & strHardwareType.ToUpper & ","
            End If
            If strHwCompPart <> "" Then
                strVariations = strVariations & " Hinge Component Part->" & strHwCompPart.ToUpper & ","
            End If
            If strIndPart <> "" Then
                strVariations = strVariations & " Individual Part->" & strIndPart.ToUpper & ","
            End If
            If strPanelThick <> "" Then
                strVariations = strVariations & " Panel Thickness->" & strPanelThick.ToUpper & ","
            End If
            If strPanelHinge <> "" Then
                strVariations = strVariations & " Panel Hinging->" & strPanelHinge.ToUpper & ","
            End If
            If strHingeType <> "" Then
                strVariations = strVariations & " Hinge Type->" & strHingeType.ToUpper & ","
            End If
            ' With no data columns there is no trailing comma and the heading is returned as it
            ' is.
            If strVariations.EndsWith(",") Then
                ' Only the last character, the final comma, is removed; the length is taken before
                ' Trim, which holds because Trim doesn't shorten this text.
                strVariations = strVariations.Trim.Remove(strVariations.Length - 1)
            End If
        End If

        Return strVariations
    End Function
    ''' <summary>
    ''' Summarizes the door strike rows for strPartNumber after "DOOR STRIKES with" from three
    ''' columns. Returns "" when the query gives no table or no rows.
    ''' </summary>
    Public Function ByPartNumberVSDoorStrikes(ByVal owindow As Window, ByVal strPartNumber As String) As String
        Dim strVariations As String = ""
        Dim dt As DataTable = Nothing
        Dim strSQL As String = ""
        Dim stroperation As String = ""
        Dim strStrikeType As String = ""
        Dim strIndPart As String = ""
        Dim boolHasData As Boolean = False

        'get data drom strikes
        strSQL = "SELECT [Unit Operation], [Strike Type], [Individual Part] FROM [Milenix_CompParts_DoorStrike]"
        ' Single quotes are doubled so the part number stays one SQL string literal.
        strSQL = strSQL & " WHERE [Part Number] = '" & Replace(strPartNumber, "'", "''") & "'"
        ' Results come back into dt through FillAttributeDataset; a Nothing dt is treated like an
        ' empty result.
        FillAttributeDataset(strSQL, dt, owindow.LibraryObject)

        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                ' The presence of rows alone decides that the heading is produced.
                boolHasData = True
                ' Example: rows (Swing, Deadbolt, blank) and (Swing, Latch, blank) leave Unit
                ' Operation "Swing", Strike Type "Various" and Individual Part empty.
                For Each dr As DataRow In dt.Rows
                    'only add or modify variation count if field contains data
                    If Not dr.Item("Unit Operation") Is Nothing Then
                        If dr.Item("Unit Operation").ToString.Length > 0 Then
                            If stroperation = "" Then
                                stroperation = dr.Item("Unit Operation").ToString
                            Else
                                If stroperation <> dr.Item("Unit Operation").ToString Then
                                    stroperation = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Strike Type") Is Nothing Then
                        If dr.Item("Strike Type").ToString.Length > 0 Then
                            If strStrikeType = "" Then
                                strStrikeType = dr.Item("Strike Type").ToString
                            Else
                                If strStrikeType <> dr.Item("Strike Type").ToString Then
                                    strStrikeType = "Various"
                                End If
                            End If
                        End If
                    End If
                    If Not dr.Item("Individual Part") Is Nothing Then
                        If dr.Item("Individual Part").ToString.Length > 0 Then
                            If strIndPart = "" Then
                                strIndPart = dr.Item("Individual Part").ToString
                            Else
                                If strIndPart <> dr.Item("Individual Part").ToString Then
                                    strIndPart = "Various"
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End If

        If boolHasData Then
            ' The example rows above produce "DOOR STRIKES with Unit Operation->SWING, Strike
            ' Type->VARIOUS". Individual Part is omitted because none of its cells had data.
            strVariations = "DOOR STRIKES with"
            If stroperation <> "" Then
                strVariations = strVariations & " Unit Operation->" & stroperation.ToUpper & ","
            End If
            If strStrikeType <> "" Then
                strVariations = strVariations & " Strike Type->" & strStrikeType.ToUpper & ","
            End If
            If strIndPart <> "" Then
                strVariations = strVariations & " Individual Part->" & strIndPart.ToUpper & ","
            End If
            If strVariations.EndsWith(",") Then
                ' Removes the final comma using the pre-Trim length, which matches because the
                ' text has no outer whitespace.
                strVariations = strVariations.Trim.Remove(strVariations.Length - 1)
            End If
        End If

        Return strVariations
    End Function
    ''' <summary>
    ''' Summarizes the paint and stain rows for strPartNumber after "PAINT/STAIN with" from Finish
    ''' Type, Color and Size. Returns "" when nothing matches.
    ''' </summary>
    Public Function ByPartNumberVSPaintStain(ByVal owindow As Window, ByVal strPartNumber As String) As String
        Dim strVariations As String = ""
        Dim dt As DataTable = Nothing
        Dim strSQL As String = ""
        Dim strFinishType As String = ""
        Dim strColor As String = ""
        Dim strSize As String = ""
        Dim boolHasData As Boolean = False

        'get data for paint/stain
        strSQL = "SELECT [Finish Type], [Color], [Size] FROM [Milenix_CompParts_PaintStain]"
        ' Doubling single quotes keeps the part number a single quoted value in the WHERE clause.
        strSQL = strSQL & " WHERE [Part Number] = '" & Replace(strPartNumber, "'", "''") & "'"
        ' A dt still Nothing after this call simply leaves boolHasData False and the result empty.
        FillAttributeDataset(strSQL, dt, owindow.LibraryObject)

        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                boolHasData = True
                ' Each of the three columns is reduced to one value, or "Various", across all
                ' returned rows.
                For Each dr As DataRow In dt.Rows
                    'only add or modify variation count if field contains data
                    If Not dr.Item("Finish Type") Is Nothing Then
                        If dr.Item("Finish Type").ToString.Length > 0 Then
                            If strFinishType = "" Then
                                strFinishType = dr.Item("Finish Type").ToString
                            Else
                                If strFinishType <> dr.Item("Finish Type").ToString Then
                                    strFinishType = "Various"
                                End If
                            End If
                        End If
                    End If
                    ' Colors are compared as exact text, so "White" and "white" differ here even
                    ' though both print as WHITE below.
                    If Not dr.Item("Color") Is Nothing Then
                        If dr.Item("Color").ToString.Length > 0 Then
                            If strColor = "" Then
                                strColor = dr.Item("Color").ToString
                            Else
                                If strColor <> dr.Item("Color").ToString Then
                                    strColor = "Various"
                                End If
                            End If
                        End If
                    End If
                    ' Size follows the same rule; blank or null sizes never change the accumulated
                    ' value.
                    If Not dr.Item("Size") Is Nothing Then
                        If dr.Item("Size").ToString.Length > 0 Then
                            If strSize = "" Then
                                strSize = dr.Item("Size").ToString
                            Else
                                If strSize <> dr.Item("Size").ToString Then
                                    strSize = "Various"
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End If

        If boolHasData Then
            ' Example: rows with Finish Type "Stain" and Colors "Oak" and "Walnut" give
            ' "PAINT/STAIN with Finish Type->STAIN, Color->VARIOUS".
            strVariations = "PAINT/STAIN with"
            If strFinishType <> "" Then
                strVariations = strVariations & " Finish Type->" & strFinishType.ToUpper & ","
            End If
            If strColor <> "" Then
                strVariations = strVariations & " Color->" & strColor.ToUpper & ","
            End If
            If strSize <> "" Then
                strVariations = strVariations & " Size->" & strSize.ToUpper & ","
            End If
            ' When only the heading was built, no comma is present and nothing is trimmed.
            If strVariations.EndsWith(",") Then
                ' Strips the trailing comma so the last segment ends without punctuation.
                strVariations = strVariations.Trim.Remove(strVariations.Length - 1)
            End If
        End If

        Return strVariations
    End Function

#End Region

End Class
