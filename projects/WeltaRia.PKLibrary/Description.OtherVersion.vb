' Another version of members of Description that its built pieces also hold: those are built, these are not (see README).
Partial Public Class Description

    'function added to help us turn on/off custom description work. It is now deprecated, hard coded to always run custom desc.
    Private Function RunCustomDescription() As Object

        ' Returns True on every call, so each If RunCustomDescription() branch in this class runs.
        ' The result is typed Object and is converted to Boolean where it is tested.
        RunCustomDescription = True

    End Function

    ''' <summary>
    ''' Builds the descriptions for one common. A common with no windows (an additional line item)
    ''' gets its short description from the custom description groups alone and then returns. A
    ''' common with windows goes through the base generator, then ReportRO and SetCommonProperties,
    ''' and finally gets an "OptionLeadTime" extra field that lists lead times by option.
    ''' </summary>
    Public Overrides Sub GenerateDescriptions(ByVal SourceCommon As WeltaRia.AVSACommon)

        'additional line items have no windows - build their description here
        If SourceCommon.Windows.Count = 0 Then

            Dim strLineItemFullDescrip As String
            Dim DescriptionClass As New clsDescription

            ' The list is filled by Desc_AddCustomDescriptionGroups. For a windowless common that
            ' adds the Additional Line Item group and the Q&A groups of all eight print codes, and
            ' the returned list is appended to the description's own group list.
            Dim DescGroupList As New Collections.Generic.List(Of clsDescriptionGroup)()
            DescGroupList = Desc_AddCustomDescriptionGroups(SourceCommon, DescriptionClass, DescGroupList)
            DescriptionClass.DescGroupList.AddRange(DescGroupList)

            'sort it
            DescriptionClass.DescGroupList.Sort(New SortDescGroupByOrder(eSortOrder.Ascending))
            strLineItemFullDescrip = ""
            ' The groups were sorted by Order just before this. The Additional Line Item group
            ' (Order 2) therefore precedes the Q&A groups, whose Order starts at 10100000 for the
            ' default print code. The full line item text built from them becomes the common's
            ' ShortDescription.
            strLineItemFullDescrip = MyBase.Desc_BuildLineItemDescription(SourceCommon, DescriptionClass).FullLineItemDescription
            SourceCommon.ShortDescription = strLineItemFullDescrip
        End If


        ' The window count is tested a second time. A windowless common has already received its
        ' short description above, and everything below works on windows.
        If SourceCommon.Windows.Count = 0 Then
            'exit since all the code below is for windows
            Exit Sub
        End If

        'This client has their own way to handle descriptions. It is
        'easier for them to create custom descriptions than set all the
        'print codes in the database.

        MyBase.GenerateDescriptions(SourceCommon)


        'these were being set in their own classes. Now everything
        'is working out of this one project
        ReportRO(SourceCommon)
        CSSharedFunctions.SetCommonProperties(SourceCommon)

        ' The SortedDictionary is walked in ascending key order, so this ends up holding the
        ' largest positive key that has a non-empty note list, or 0 when there is none.
        Dim iLTWithOptions As Integer = 0

        'now create strings for each leadtime option
        Dim strOptionLeadTime As String = ""

        'calculate the correct leadtime by catching the options on the unit and adding to the baseleadtime
        Dim LeadTimeList As New System.Collections.Generic.SortedDictionary(Of Integer, System.Collections.Generic.List(Of String))
        ' The base lead time from DataAccess.GetBaseLeadTime is handed to
        ' GetLeadTimeCommonWithOptions together with the empty sorted dictionary. The loop below
        ' reads that dictionary as lead time → list of option notes.
        GetLeadTimeCommonWithOptions(SourceCommon, DataAccess.GetBaseLeadTime(), LeadTimeList)

        If LeadTimeList IsNot Nothing Then
            ' Keys come out ascending, so the segments of the field run from the shortest to the
            ' longest lead time. Example: {3: ["Grilles", "Tint"], 5: ["Screen"]} gives "Grilles &
            ' Tint = 3; Screen = 5".
            For Each kvpLT As System.Collections.Generic.KeyValuePair(Of Integer, System.Collections.Generic.List(Of String)) In LeadTimeList
                'comment for each leadtime
                If kvpLT.Key > 0 Then

                    ' Keys of zero or less and keys with an empty list add nothing. A unit without
                    ' any positive option lead time still gets the OptionLeadTime field, with an
                    ' empty value.
                    If kvpLT.Value.Count > 0 Then

                        iLTWithOptions = kvpLT.Key

                        ' "; " separates segments and is inserted only once a segment exists, so
                        ' the text never starts with a separator.
                        If strOptionLeadTime <> "" Then
                            strOptionLeadTime = strOptionLeadTime & "; "
                        End If
                        Dim strLTNotes As String = ""

                        ' Notes that share one lead time are joined with " & " in list order.
                        For Each strOneComment As String In kvpLT.Value
                            If strLTNotes <> "" Then
                                strLTNotes = strLTNotes & " & "
                            End If
                            strLTNotes = strLTNotes & strOneComment
                        Next

                        ' Each segment ends with " = " and the key, which string concatenation
                        ' turns into text.
                        strOptionLeadTime = strOptionLeadTime & strLTNotes & " = " & kvpLT.Key

                    End If

                End If
            Next
        End If

        'add the leadtime strings to the extra fields on the unit

        SourceCommon.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("OptionLeadTime", strOptionLeadTime))

    End Sub

    ''' <summary>
    ''' Lead time for the common. It is 0 when the shipping branch name equals "Not Shipped".
    ''' Otherwise it is whatever GetLeadTimeCommonWithOptions returns when it is given no dictionary
    ''' for per-option notes.
    ''' </summary>
    Public Overrides Function GetLeadTimeCommon(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal BaseLeadTime As Integer) As Integer

        ' The IsNot Nothing test keeps the comparison from running on a missing branch name, which
        ' then falls through to the normal calculation.
        If SourceCommon.ShippingBranchName IsNot Nothing AndAlso SourceCommon.ShippingBranchName = "Not Shipped" Then
            'not shipped = leadtime = null
            Return 0
        End If

        Return GetLeadTimeCommonWithOptions(SourceCommon, BaseLeadTime, Nothing)
    End Function

    ''' <summary>
    ''' RunCustomDescription is always True, so any call that has a group name clears the standard
    ''' description before the base method sees it. Only a Nothing group name lets the standard text
    ''' through unchanged.
    ''' </summary>
    Public Overrides Function Desc_OverrideDescriptionGroupText(ByVal strDescriptionGroupName As String, ByVal strStandardDescription As String, ByVal DescGroup As NonCS_Description.clsDescriptionGroup, ByVal SourceCommon As WeltaRia.VSACommon) As String

        If RunCustomDescription() Then

            If strDescriptionGroupName IsNot Nothing Then
                'for all of these situations we want to override strStandardDescription
                strStandardDescription = ""
            End If
        End If

        Return MyBase.Desc_OverrideDescriptionGroupText(strDescriptionGroupName, strStandardDescription, DescGroup, SourceCommon)

    End Function

    ''' <summary>
    ''' Returns the window linked to a windowless common, read from the common's PropertyBag
    ''' hashtable. It returns Nothing when the common has windows, when the bag is Nothing, or when
    ''' the key is absent.
    ''' </summary>
    Private Function DescBuild_ReturnAdditionalLineItem_LinkedWindow(ByVal SourceCommon As WeltaRia.VSACommon) As WeltaRia.AWindow
        Dim LinkedWindow As WeltaRia.AWindow = Nothing
        'Note - do not use the value returned by this as the identifier of any sort.
        If SourceCommon.Windows.Count = 0 Then
            Dim hsh As System.Collections.Hashtable = SourceCommon.PropertyBag
            If hsh IsNot Nothing Then
                ' The key is the common's ID text followed by a fixed suffix. Example: a common
                ' with ID 42 is looked up under "42Linked Window by Common for Descriptions".
                Dim strKey As String = SourceCommon.ID.ToString & "Linked Window by Common for Descriptions"
                Dim objLinkedWindow As Object
                If hsh.Contains(strKey) Then
                    objLinkedWindow = hsh.Item(strKey)
                    ' DirectCast throws InvalidCastException if the stored item is not an AWindow,
                    ' and nothing in this method catches it.
                    LinkedWindow = DirectCast(objLinkedWindow, WeltaRia.AWindow)
                End If
            End If
        End If
        Return LinkedWindow
    End Function

    ''' <summary>
    ''' Looks up an attribute for a linked window by description group name and product code,
    ''' through PK_LookupAttribute with the fixed arguments "45" and "-". It returns "" when no
    ''' linked window is given, so callers comparing the result with "True" or "Window" take their
    ''' no-match path.
    ''' </summary>
    Private Function DescBuild_ReturnAdditionalLineItem_AttrLookup(ByVal oLinkedWindow As WeltaRia.AWindow, ByVal strDescrGroup As String, ByVal strCommonProductCode As String) As String

        Dim Value As String = ""

        If oLinkedWindow Is Nothing = False Then


            ' The product code reaches PK_LookupAttribute through WildcardLookup.
            Dim strAttributeValue As String = DescBuild_ReturnAdditionalLineItem_WildcardLookup(strCommonProductCode)
            Value = CSSharedFunctions.PK_LookupAttribute(oLinkedWindow, "45", strDescrGroup, strAttributeValue, "-")

        End If

        Return Value
    End Function

    ''' <summary>
    ''' Returns the product code unchanged; AttrLookup takes the attribute value it passes on from
    ''' here.
    ''' </summary>
    Private Function DescBuild_ReturnAdditionalLineItem_WildcardLookup(ByVal strCommonProductCode As String) As String

        Dim strAttributeValue As String = strCommonProductCode

        Return strAttributeValue

    End Function

    ''' <summary>
    ''' Adds one entry to QADictionary for each visible question in oQList. The outer key is the
    ''' answer ID, or the question ID when no answer is chosen. The inner key is the main window's
    ''' VisualIndicator, then "{}", then the subunit name, and each inner list holds the entries for
    ''' that pair. The matching phases of DescBuild_QAList look table rows up by these keys.
    ''' </summary>
    Private Sub DescBuild_QAList_BuildQAInfo(ByVal oCommon As WeltaRia.AVSACommon, ByVal oWindow As WeltaRia.AWindow, ByVal oQList As WeltaRia.QuestionList, ByRef QADictionary As Dictionary(Of String, Dictionary(Of String, List(Of clsDescrQAInfoMilenix))), ByVal iWindow As Integer, ByVal strPrintCode As String)

        ' A Nothing or empty list adds nothing and skips the walk to the main window.
        If oQList Is Nothing = False AndAlso oQList.Count > 0 Then

            'pass in oWindow to get GlassCount
            Dim oMainWindow As WeltaRia.Window = oWindow
            ' Climbs ParentWindow links to the top window. Its VisualIndicator identifies every
            ' entry, so subunits such as glass share their unit's identifier.
            Do Until oMainWindow.ParentWindow Is Nothing
                oMainWindow = oMainWindow.ParentWindow
            Loop

            'count the number of like subunits here
            Dim intGlassCount As Integer = 0
            ' Glass subunits are numbered only when the main window has more than one. Example:
            ' the second of three glass subunits gets intGlassCount 2 and is labelled "Glass 2". A
            ' sole glass keeps the plain name "Glass" because the count stays 0.
            If oWindow.SubUnitName = "Glass" Then
                If CSSharedFunctions.FindSubUnits(oMainWindow, "Glass").Count > 1 Then

                    For Each oWin As WeltaRia.Window In CSSharedFunctions.FindSubUnits(oMainWindow, "Glass")
                        intGlassCount = intGlassCount + 1
                        ' The test compares references. The count stops at this subunit's 1-based
                        ' position in FindSubUnits order.
                        If oWindow Is oWin Then
                            Exit For
                        End If
                    Next

                End If

            End If

            For Each oQuestion As WeltaRia.Question In oQList
                'find questions and answers here.

                If oQuestion.Visible = True Then
                    ' Visibility is tested again here even though DescBuild_QAList passes only
                    ' visible questions.
                    Dim oDQ As New clsDescrQAInfoMilenix

                    oDQ.Question = oQuestion

                    oDQ.WindowIdentifier = oMainWindow.VisualIndicator

                    oDQ.SubUnitName = oWindow.SubUnitName
                    'count glasses here
                    If oDQ.SubUnitName = "Glass" AndAlso intGlassCount > 0 Then
                        oDQ.SubUnitName = oDQ.SubUnitName & " " & intGlassCount
                    End If

                    ' With an answer chosen, the entry is keyed by the answer's ID, so the table's
                    ' Attr1..Attr3 columns are matched against answer IDs. Free-text and
                    ' unanswered questions fall back to the question ID.
                    If oQuestion.CurrentAnswer Is Nothing = False Then
                        oDQ.ID1 = oQuestion.CurrentAnswer.ID.ToString
                    Else
                        oDQ.ID1 = oQuestion.QuestionID.ToString
                    End If


                    ' The display name is kept so that an entry printed without a table match (the
                    ' dev-server listing) reads "question = answer".
                    oDQ.QuestionText = oQuestion.DisplayName

                    ' Only single checkbox, single select, free text and free decimal questions
                    ' set an AnswerText. Other types keep "", and so does a select with no current
                    ' answer.
                    Select Case oQuestion.QuestionType
                        Case WeltaRia.QuestionTypes.SingleCheckbox, WeltaRia.QuestionTypes.SingleSelect
                            If oQuestion.CurrentAnswer IsNot Nothing Then oDQ.AnswerText = oQuestion.CurrentAnswer.DisplayName
                        Case WeltaRia.QuestionTypes.FreeText
                            oDQ.AnswerText = oQuestion.CurrentStringValue
                        Case WeltaRia.QuestionTypes.FreeDecimal
                            ' The float value becomes text through Visual Basic's implicit
                            ' conversion.
                            oDQ.AnswerText = oQuestion.CurrentFloatValue
                    End Select


                    Dim strID As String = oDQ.ID1
                    ' Example: window "A" with subunit "Glass 2" gives the inner key "A{}Glass 2".
                    Dim str3 As String = oDQ.WindowIdentifier & "{}" & oDQ.SubUnitName

                    ' Containers are created on first sight of a key, so a repeated key pair
                    ' appends to the existing list. Duplicates are kept, and the two- and
                    ' three-answer matches use only item 0 of each list.
                    If QADictionary.ContainsKey(strID) = False Then
                        QADictionary.Add(strID, New Dictionary(Of String, List(Of clsDescrQAInfoMilenix)))
                    End If
                    If QADictionary.Item(strID).ContainsKey(str3) = False Then
                        QADictionary.Item(strID).Add(str3, New List(Of clsDescrQAInfoMilenix))
                    End If
                    QADictionary.Item(strID).Item(str3).Add(oDQ)

                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Makes an entry that has no question. Question stays Nothing, and ID1 and MatchingRecords
    ''' stay "". Such entries go straight into the Q&amp;A list and never enter the dictionary used
    ''' for table matching. The Integer sequence is stored in the string field, so 9001 becomes
    ''' "9001".
    ''' </summary>
    Private Function DescBuild_QAList_BuildQAInfo_NewQAInfo(ByVal strWindowIdentifier As String, ByVal strSubunitName As String, ByVal strGroupName As String, ByVal iQASequence As Integer) As clsDescrQAInfoMilenix

        Dim oDQ As New clsDescrQAInfoMilenix
        oDQ.WindowIdentifier = strWindowIdentifier
        oDQ.SubUnitName = strSubunitName
        oDQ.GroupName = strGroupName
        oDQ.AnswerText = ""
        oDQ.QASequence = iQASequence

        Return oDQ

    End Function

    ''' <summary>
    ''' Runs the paragraph-description query for a list of answer or question IDs. The IDs are
    ''' quoted, comma-joined and cut into chunks of at most 500. One SELECT per chunk is built for
    ''' the match type, each result is cached in LibraryObject.PropertyBag, the results are merged
    ''' into one DataSet, and the first table comes back with duplicate rows removed. An empty list
    ''' runs no query and returns Nothing.
    ''' </summary>
    Private Function DescBuild_QAList_GetQADataTable(ByVal GUIDList As List(Of String), ByVal MatchType As DescriptionMatchType) As DataTable

        'There may be hundreds of Guids. Have to break the list into multiple arrays and get data for each group
        Dim iArrCt As Integer = 0
        Dim iGUIDCt As Integer = 0
        ' This is the chunk size. Example: 1,200 IDs give chunks 0 and 1 of 500 IDs each and chunk
        ' 2 of 200.
        Dim iMaxItems As Integer = 500
        ' Maps each chunk index to the comma-separated quoted IDs of that chunk.
        Dim data As New Dictionary(Of Integer, String)
        Dim strGUIDs As New System.Text.StringBuilder()
        ' This is an SQL list of two values, the empty string and a dash. The OneWay and TwoWay
        ' queries require Attr2 and/or Attr3 to be one of these, and the multi-chunk queries
        ' exclude them from the attributes that must hold real IDs.
        Dim strValue As String = "'', '-'"

        For Each strGUID As String In GUIDList
            If strGUIDs.Length > 0 Then
                strGUIDs.Append(",")
            End If
            ' Single quotes inside an ID are doubled so that each ID stays a single SQL string
            ' literal. Example: ab'c becomes 'ab''c'.
            strGUIDs.Append(String.Format("'{0}'", Replace(strGUID, "'", "''")))
            iGUIDCt += 1
            ' A full chunk is stored, and a fresh builder and count start, so the check after the
            ' loop sees only the remainder.
            If iGUIDCt = iMaxItems Then
                'started new data object - add the old one
                data.Item(iArrCt) = strGUIDs.ToString()
                'initialize new data object
                strGUIDs = New System.Text.StringBuilder
                iArrCt += 1
                iGUIDCt = 0
            End If
        Next
        ' Stores the last partial chunk. When the list length is an exact multiple of 500, this
        ' builder is empty and nothing more is added.
        If strGUIDs.ToString <> "" Then
            data.Item(iArrCt) = strGUIDs.ToString()
        End If

        Dim oDA As New PKDataAccess(LibraryObject)
        Dim dsFull As New DataSet
        For Each strGUIDGroup As String In data.Values
            Dim strSQL As String = ""
            Select Case MatchType
                Case DescriptionMatchType.ThreeWay

                    ' With a single chunk, all three attributes must be in that chunk (AND). With
                    ' several chunks, a row matches when any attribute is in the current chunk
                    ' (OR), because its partner IDs may sit in another chunk; rows whose Attr2 or
                    ' Attr3 holds a placeholder are then left out. The caller checks all three IDs
                    ' against its dictionary afterwards.
                    If data.Count > 1 Then
                        strSQL = String.Format("SELECT ID, Attr1, Attr2, Attr3, AttrValue, fldDesc FROM [Milenix_Attributes_ParagraphDescriptions] WHERE (Attr1 IN ({0}) OR Attr2 IN ({1}) OR Attr3 IN ({2})) AND Attr2 NOT IN ({3}) AND Attr3 NOT IN ({3})", strGUIDGroup, strGUIDGroup, strGUIDGroup, strValue)
                    Else
                        strSQL = String.Format("SELECT ID, Attr1, Attr2, Attr3, AttrValue, fldDesc FROM [Milenix_Attributes_ParagraphDescriptions] WHERE (Attr1 IN ({0}) AND Attr2 IN ({1}) AND Attr3 IN ({2}))", strGUIDGroup, strGUIDGroup, strGUIDGroup)
                    End If


                Case DescriptionMatchType.TwoWay
                    ' Same split for rows with two answers. Attr3 must be a placeholder, and with
                    ' several chunks Attr2 must not be one.
                    If data.Count > 1 Then
                        strSQL = String.Format("SELECT ID, Attr1, Attr2, Attr3, AttrValue, fldDesc FROM [Milenix_Attributes_ParagraphDescriptions] WHERE (Attr1 IN ({0}) OR Attr2 IN ({1})) AND Attr3 IN ({2}) AND Attr2 NOT IN ({3})", strGUIDGroup, strGUIDGroup, strValue, strValue)
                    Else
                        strSQL = String.Format("SELECT ID, Attr1, Attr2, Attr3, AttrValue, fldDesc FROM [Milenix_Attributes_ParagraphDescriptions] WHERE (Attr1 IN ({0}) AND Attr2 IN ({1})) AND Attr3 IN ({2})", strGUIDGroup, strGUIDGroup, strValue)
                    End If

                Case DescriptionMatchType.OneWay
                    ' Rows with one answer need Attr1 in the chunk and placeholders in both other
                    ' attributes. The chunk count does not change this query.
                    strSQL = String.Format("SELECT ID, Attr1, Attr2, Attr3, AttrValue, fldDesc FROM [Milenix_Attributes_ParagraphDescriptions] WHERE Attr1 IN ({0}) AND Attr2 IN ({1}) AND Attr3 IN ({2})", strGUIDGroup, strValue, strValue)

            End Select

            Dim ds As System.Data.DataSet
            ' The PropertyBag serves as a cache keyed by the full SQL text. The three-way and
            ' two-way queries repeat unchanged in each of the eight print-code passes, so later
            ' passes are served from here instead of the database.
            If LibraryObject.PropertyBag Is Nothing = False AndAlso LibraryObject.PropertyBag.ContainsKey(strSQL) Then
                ds = LibraryObject.PropertyBag.Item(strSQL)
            Else
                ds = oDA.ExecuteQuery(strSQL)
                If LibraryObject.PropertyBag IsNot Nothing Then LibraryObject.PropertyBag.Add(strSQL, ds)
            End If

            If dsFull Is Nothing Then
                dsFull = ds
            Else
                ' Merge appends the rows of later chunks into the tables of the first DataSet.
                dsFull.Merge(ds)
            End If

        Next
        ' ToTable(True) keeps rows that are distinct across all columns, so a row returned by two
        ' chunks appears only once.
        If dsFull.Tables.Count > 0 AndAlso dsFull.Tables(0) IsNot Nothing Then
            'make the distinct part of this table work
            Return dsFull.Tables(0).DefaultView.ToTable(True)
        Else
            Return Nothing
        End If


    End Function

    ''' <summary>
    ''' Applies one table row to up to three collected entries. AttrValue must split on "{}" into
    ''' exactly six parts, or the row is ignored. If the row's ShortDesc part fits strPrintCode and
    ''' a note exists, a new entry holding the note goes into QAList. For any accepted row,
    ''' strMatchingRecord is appended to the MatchingRecords of each entry given, which marks those
    ''' entries as matched for the later phases.
    ''' </summary>
    Private Sub DescBuild_QAList_UpdateQAInfoFromTable(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal oWList As WeltaRia.WindowList, ByVal oDR As DataRow, ByRef oQAInfo1 As clsDescrQAInfoMilenix, ByRef oQAInfo2 As clsDescrQAInfoMilenix, ByRef oQAInfo3 As clsDescrQAInfoMilenix, ByVal strPrintCode As String, ByVal strMatchingRecord As String, ByRef QAList As List(Of clsDescrQAInfoMilenix))

        ' Example: "1{}Hardware{}20{}ALL{}Brass Handle{}BRS HDL" gives group "Hardware", Q&A
        ' sequence "20", ShortDesc "ALL", long text "Brass Handle" and abbreviated text "BRS HDL".
        Dim sDescrip() As String = Split(oDR.Item("AttrValue").ToString, "{}")

        If sDescrip.Length <> 6 Then
            Exit Sub
        End If
        Dim Sequence1 As String = sDescrip(0)
        Dim GroupName As String = sDescrip(1)
        Dim QASequence As String = sDescrip(2)
        Dim ShortDesc As String = sDescrip(3)
        Dim LongDesc As String = sDescrip(4)
        Dim AbbreviatedDesc As String = sDescrip(5)
        Dim fldDesc As String = oDR.Item("fldDesc").ToString

        Dim bWinIsFound As Boolean = True

        'First look for the window
        For Each oWin As WeltaRia.AWindow In oWList
            'First look for the window identifier.
            'Prevents lists from being too long.

            If oWin.VisualIndicator = oQAInfo1.WindowIdentifier Then
                ' Only the window whose VisualIndicator equals the first entry's identifier is
                ' passed, with ShortDesc and fldDesc, to DescBuild_ModifyPrintableFromAttributes.
                ' If no window matches, the row stays accepted.
                Dim bPrintDimension As Boolean = False
                DescBuild_ModifyPrintableFromAttributes(SourceCommon, oWin, ShortDesc, fldDesc, bPrintDimension)
                ' For a windowless common, the row is dropped unless bPrintDimension comes back
                ' True. With windows, the loop simply stops at the first matching window.
                If SourceCommon.Windows.Count = 0 And bPrintDimension = False Then
                    bWinIsFound = False
                    Exit For
                End If
                Exit For
            End If

        Next

        If bWinIsFound = True Then

            Dim QANote As String = ""
            ' ShortDesc selects the print codes that show a row. "ALL" fits every code, "BASIC"
            ' only codes containing "Basic", and "EXPANDED" only codes containing "Expanded".
            ' Example: "BASIC" with "ExpandedAbbreviated" is rejected. The _Internal codes contain
            ' the same words, so they follow their plain counterparts.
            If ShortDesc = "ALL" Or (strPrintCode.Contains("Basic") And ShortDesc = "BASIC") Or (strPrintCode.Contains("Expanded") And ShortDesc = "EXPANDED") Then
                ' Codes containing "Abbreviated" take the sixth part of the row; all other codes
                ' take the long text.
                If strPrintCode.Contains("Abbreviated") Then
                    QANote = AbbreviatedDesc
                Else
                    QANote = LongDesc
                End If
                ' An empty note is kept only for a single free-text or free-decimal entry, where
                ' the typed answer still supplies content. Any other empty note rejects the row.
                If QANote = "" Then
                    If oQAInfo2 Is Nothing AndAlso oQAInfo3 Is Nothing Then
                        If oQAInfo1.Question.QuestionType <> WeltaRia.QuestionTypes.FreeText AndAlso oQAInfo1.Question.QuestionType <> WeltaRia.QuestionTypes.FreeDecimal Then
                            ' The first entry always comes from QADictionary, so its Question is
                            ' set and its type can be read.
                            bWinIsFound = False
                        End If
                    Else
                        bWinIsFound = False
                    End If
                End If
            ElseIf ShortDesc = "NONE" Then
                'continue
            Else
                ' Any ShortDesc other than ALL, BASIC, EXPANDED or NONE rejects the row and leaves
                ' MatchingRecords untouched, so those entries can still match in a later phase.
                bWinIsFound = False
            End If


            ' "NONE" accepts the row without adding a line. Its entries are still marked as
            ' matched, so they are neither matched again nor listed as unmatched on the dev
            ' server.
            If bWinIsFound = True Then

                If ShortDesc <> "NONE" Then
                    Dim oDQ As New clsDescrQAInfoMilenix
                    oDQ.GroupName = GroupName
                    oDQ.QASequence = QASequence
                    ' The new entry takes its group and sequence from the row, the match key as
                    ' ID1, and the window and subunit of the first entry. It is therefore printed
                    ' under that subunit.
                    oDQ.ID1 = strMatchingRecord
                    oDQ.WindowIdentifier = oQAInfo1.WindowIdentifier
                    oDQ.SubUnitName = oQAInfo1.SubUnitName

                    If oQAInfo2 Is Nothing And oQAInfo3 Is Nothing Then
                        'don't change the question text for a single entry
                        Select Case oQAInfo1.Question.QuestionType
                            ' For a single selection, only the note is shown, as an answer with no
                            ' question text.
                            Case WeltaRia.QuestionTypes.SingleCheckbox, WeltaRia.QuestionTypes.SingleSelect
                                'add only answer
                                oDQ.AnswerText = QANote
                            ' For free text or a decimal, the note becomes the question text and
                            ' the typed answer follows. Example: note "Width" with answer "36" is
                            ' printed as "Width = 36".
                            Case WeltaRia.QuestionTypes.FreeText, WeltaRia.QuestionTypes.FreeDecimal
                                'add question and answer
                                oDQ.QuestionText = QANote
                                oDQ.AnswerText = oQAInfo1.AnswerText
                        End Select

                    Else
                        ' For a match of two or three answers, only the note is shown.
                        oDQ.AnswerText = QANote
                    End If
                    ' On a single entry of another question type, the added entry has both texts
                    ' empty, and the group builder skips it.
                    QAList.Add(oDQ)
                End If


                ' MatchingRecords collects every accepted match key, joined with "{}". Example:
                ' "a,b,c" followed by "a,d" gives "a,b,c{}a,d". The two-answer phase searches this
                ' text, and the one-answer phase takes only entries where it is still "".
                If oQAInfo1 Is Nothing = False Then
                    If oQAInfo1.MatchingRecords <> "" Then
                        oQAInfo1.MatchingRecords = oQAInfo1.MatchingRecords & "{}"
                    End If
                    oQAInfo1.MatchingRecords = oQAInfo1.MatchingRecords & strMatchingRecord
                End If
                If oQAInfo2 Is Nothing = False Then
                    If oQAInfo2.MatchingRecords <> "" Then
                        oQAInfo2.MatchingRecords = oQAInfo2.MatchingRecords & "{}"
                    End If
                    oQAInfo2.MatchingRecords = oQAInfo2.MatchingRecords & strMatchingRecord
                End If
                If oQAInfo3 Is Nothing = False Then
                    If oQAInfo3.MatchingRecords <> "" Then
                        oQAInfo3.MatchingRecords = oQAInfo3.MatchingRecords & "{}"
                    End If
                    oQAInfo3.MatchingRecords = oQAInfo3.MatchingRecords & strMatchingRecord
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Adds fixed lines that are not driven by the paragraph table. A top-level window for which
    ''' CC_IsMarketingSalesTools holds gets a "Marketing Item" line, "Specially Priced" or "SPECIAL
    ''' PRICE" for abbreviated codes. A window for which CC_IsChargesForApplicable holds gets an
    ''' "Internal" line "Charges for &lt;value&gt;", unless the value is "No Charge Display Units"
    ''' or Nothing.
    ''' </summary>
    Private Sub DescBuild_QAList_BuildQAInfo_Misc(ByVal oCommon As WeltaRia.AVSACommon, ByVal oWindow As WeltaRia.AWindow, ByRef QAList As List(Of clsDescrQAInfoMilenix), ByVal iWindow As Integer, ByVal strPrintCode As String)

        Dim oMainWindow As WeltaRia.Window = oWindow
        'Get the main window of the Window
        Do Until oMainWindow.ParentWindow Is Nothing
            oMainWindow = oMainWindow.ParentWindow
        Loop

        Dim iSubUnitCount As Integer = 9000
        Dim strWindowIdentifier As String = oMainWindow.VisualIndicator
        ' Sequences start at 9001. The charges line always takes 9002, whether or not the
        ' marketing line was added.
        iSubUnitCount = iSubUnitCount + 1
        'this is a fake unit level question
        If oWindow Is oMainWindow Then
            If CSSharedFunctions.CC_IsMarketingSalesTools(oWindow) Then

                Dim strSubunitName As String = "Marketing Item"
                ' NewQAInfo takes identifier, subunit, group name and sequence in that order. The
                ' subunit here is therefore "Unit", and strSubunitName supplies the group name
                ' "Marketing Item".
                Dim oDQ As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(strWindowIdentifier, "Unit", strSubunitName, iSubUnitCount)

                oDQ.AnswerText = "Specially Priced"
                If strPrintCode.Contains("Abbreviated") Then
                    oDQ.AnswerText = "SPECIAL PRICE"
                End If

                QAList.Add(oDQ)

            End If
        End If

        'Charges for check
        If CSSharedFunctions.CC_IsChargesForApplicable(oWindow) Then
            ' The charges value is read from the first window of the common, not from oWindow.
            Dim oWin As WeltaRia.AWindow = oCommon.Windows.Item(0)
            Dim strSUName As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Internal Use", "Charges For", False, "")
            If Not strSUName Is Nothing AndAlso strSUName <> "No Charge Display Units" Then
                iSubUnitCount = iSubUnitCount + 1

                Dim strSubunitName As String = "Internal"
                ' As above, "Unit" is the subunit and "Internal" is the group name.
                Dim oDQ As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(strWindowIdentifier, "Unit", strSubunitName, iSubUnitCount)
                oDQ.AnswerText = "Charges for " & strSUName
                QAList.Add(oDQ)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the "Lite Divisions" lines for one glass subunit. It uses the main window's grille
    ''' application and pattern and the glass's own grille questions, and gives each kind of line a
    ''' fixed sequence of 10, 20 and so on up to 90. The lines go straight into QAList rather than
    ''' into the matching dictionary.
    ''' </summary>
    Private Sub DescBuild_QAList_BuildQAInfo_Grilles(ByVal oCommon As WeltaRia.AVSACommon, ByVal oWindow As WeltaRia.AWindow, ByRef QAList As List(Of clsDescrQAInfoMilenix), ByVal iWindow As Integer, ByVal strPrintCode As String)

        'NOTES:
        'This companion function builds the Lite Divisions entries of the description
        'from the grille questions of the glass.

        If oCommon.Windows.Count <= 0 Then
            ' For a windowless common, grilles are built only when the attribute lookup returns
            ' exactly "True"; any other result adds nothing.
            Dim strDescrIncludeGrilles As String = DescBuild_ReturnAdditionalLineItem_AttrLookup(oWindow, "DescBuild_QAListSub_Grilles", oCommon.ProductCode)
            If strDescrIncludeGrilles <> "True" Then Exit Sub
        End If

        'Lite Divisions
        '10 Division Type
        '20 Ladder Count / Grille Pattern
        '30 Hub Configuration
        '40 Pattern Configuration
        '50 Pattern Configuration (custom)
        '60 Align Horizontal Bars
        '70 Align Vertical Bars
        '80 Number Wide / High / Radius Bars / Spokes
        '90 Vertical / Horizontal Bar Daylight Opening

        Dim oMainWindow As WeltaRia.Window = oWindow
        Do Until oMainWindow.ParentWindow Is Nothing
            oMainWindow = oMainWindow.ParentWindow
        Loop

        ' Uses the same glass numbering as BuildQAInfo, so the grille lines and the answered
        ' questions of one glass share a subunit name such as "Glass 2" and end up in one sub
        ' description.
        Dim intGlassCount As Integer = 0
        If oWindow.SubUnitName = "Glass" Then
            If CSSharedFunctions.FindSubUnits(oMainWindow, "Glass").Count > 1 Then

                For Each oWin As WeltaRia.Window In CSSharedFunctions.FindSubUnits(oMainWindow, "Glass")
                    intGlassCount = intGlassCount + 1
                    If oWindow Is oWin Then
                        Exit For
                    End If
                Next

            End If
        End If

        ' Needs both the grille application and the grille pattern on the main window. A GAI of 0
        ' adds nothing.
        If oMainWindow.Grilleapp Is Nothing = False AndAlso oMainWindow.Grillepattern Is Nothing = False Then

            Dim oGlassObject As WeltaRia.Glass = oWindow.glass.Item(0)

            If oMainWindow.Grilleapp.GAI <> 0 AndAlso Not oGlassObject Is Nothing Then

                Dim strWindowIdentifier As String
                Dim strGroupName As String
                Dim strSubunitName As String
                Dim iGrillePiggyBack As Integer

                ' Stays "" when the question is missing or hidden. Every step that requires a
                ' division type then adds nothing.
                Dim strGrilleDivsionType As String = ""
                'If the Glass question for Divided Lites is not visible then there are no grilles.
                If oGlassObject.Questions("Grille Division Type") Is Nothing = False AndAlso oGlassObject.Questions("Grille Division Type").Visible = True Then
                    strGrilleDivsionType = oGlassObject.Questions("Grille Division Type").CurrentAnswer.BackendName
                End If

                strWindowIdentifier = oMainWindow.VisualIndicator
                strSubunitName = oWindow.SubUnitName
                ' Example: the second glass of a window with several is labelled "Glass 2".
                If strSubunitName = "Glass" AndAlso intGlassCount > 0 Then
                    strSubunitName = strSubunitName & " " & intGlassCount
                End If

                strGroupName = "Lite Divisions"

                iGrillePiggyBack = 0

                ' The sequence grows by 10 before each step, whether or not the step adds a line.
                ' Each kind of line therefore keeps its number, and lines sort the same way in
                ' every glass.
                iGrillePiggyBack = iGrillePiggyBack + 10
                If strGrilleDivsionType <> "" And strGrilleDivsionType <> "None" Then
                    Dim oDQ As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_Grilles_NewQAInfo(strWindowIdentifier, strSubunitName, strGroupName, iGrillePiggyBack)
                    ' Only the four plain print codes set a text here. For the _Internal codes and
                    ' for unlisted GAI values, no Case matches and this step sets no text.
                    Select Case strPrintCode
                        Case "BasicDescription", "ExpandedDescription"
                            ' Maps the grille application code to a full name. Example: 10 gives
                            ' "Grids In Airspace" for description codes and "GIA" for abbreviated
                            ' codes.
                            Select Case oMainWindow.Grilleapp.GAI
                                Case 0
                                    oDQ.AnswerText = "None"
                                Case 5
                                    oDQ.AnswerText = "Wood Removable Grille"
                                Case 10
                                    oDQ.AnswerText = "Grids In Airspace"
                                Case 15
                                    oDQ.AnswerText = "Performance Divided Lites"
                                Case 20
                                    oDQ.AnswerText = "True Divided Lites"
                            End Select
                        Case "BasicAbbreviated", "ExpandedAbbreviated"
                            Select Case oMainWindow.Grilleapp.GAI
                                Case 0
                                    oDQ.AnswerText = "NONE"
                                Case 5
                                    oDQ.AnswerText = "GRL"
                                Case 10
                                    oDQ.AnswerText = "GIA"
                                Case 15
                                    oDQ.AnswerText = "PDL"
                                Case 20
                                    oDQ.AnswerText = "TDL"
                            End Select
                    End Select
                    QAList.Add(oDQ)
                End If

                'Ladder Count/Ladder
                iGrillePiggyBack = iGrillePiggyBack + 10
                If strGrilleDivsionType <> "" And strGrilleDivsionType <> "None" Then
                    Dim strLadderNumber As String = ""
                    Dim strGrilleName As String = ""
                    Dim oDQ As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_Grilles_NewQAInfo(strWindowIdentifier, strSubunitName, strGroupName, iGrillePiggyBack)

                    If oGlassObject.Questions("Ladder Count") Is Nothing = False _
                        AndAlso oGlassObject.Questions("Ladder Count").Visible = True _
                        AndAlso oGlassObject.Questions("Ladder Count").CurrentAnswer Is Nothing = False _
                        AndAlso oGlassObject.Questions("Ladder Count").CurrentAnswer.Visible = True Then

                        ' A ladder count of "Single" is not printed. Other back-end names are
                        ' printed, upper-cased for abbreviated codes.
                        If oGlassObject.Questions("Ladder Count").CurrentAnswer.BackendName <> "Single" Then
                            strLadderNumber = oGlassObject.Questions("Ladder Count").CurrentAnswer.BackendName
                            Select Case strPrintCode
                                Case "BasicAbbreviated", "ExpandedAbbreviated"
                                    strLadderNumber = strLadderNumber.ToUpper
                            End Select
                        End If
                    End If
                    strGrilleName = oMainWindow.Grillepattern.DisplayName

                    Select Case strPrintCode
                        Case "BasicAbbreviated", "ExpandedAbbreviated"
                            strGrilleName = strGrilleName.ToUpper
                    End Select

                    ' Joins the ladder count and the pattern name with a space when both exist.
                    ' Example: "Double" and "Colonial" give "Double Colonial", or "DOUBLE
                    ' COLONIAL" for abbreviated codes. With only the pattern the line is
                    ' "Colonial"; an empty result adds nothing.
                    If strLadderNumber <> "" And strGrilleName <> "" Then
                        strLadderNumber = strLadderNumber & " " & strGrilleName
                    ElseIf strLadderNumber <> "" Or strGrilleName <> "" Then
                        strLadderNumber = strLadderNumber & strGrilleName
                    End If
                    If strLadderNumber <> "" Then
                        oDQ.AnswerText = strLadderNumber
                        QAList.Add(oDQ)
                    End If
                End If

                'Hub Configuration
                iGrillePiggyBack = iGrillePiggyBack + 10
                If strGrilleDivsionType <> "" And strGrilleDivsionType <> "None" Then
                    Dim oDQ As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_Grilles_NewQAInfo(strWindowIdentifier, strSubunitName, strGroupName, iGrillePiggyBack)
                    ' The hub line needs the question and its current answer to exist and be
                    ' visible; the answer's display name is the text.
                    If oGlassObject.Questions("Hub Type") Is Nothing = False _
                        AndAlso oGlassObject.Questions("Hub Type").Visible = True _
                        AndAlso oGlassObject.Questions("Hub Type").CurrentAnswer Is Nothing = False _
                        AndAlso oGlassObject.Questions("Hub Type").CurrentAnswer.Visible = True Then

                        oDQ.AnswerText = oGlassObject.Questions("Hub Type").CurrentAnswer.DisplayName
                        Select Case strPrintCode
                            Case "BasicAbbreviated", "ExpandedAbbreviated"
                                oDQ.AnswerText = oDQ.AnswerText.ToUpper
                        End Select
                        QAList.Add(oDQ)
                    End If
                End If

                'Pattern Configuration
                iGrillePiggyBack = iGrillePiggyBack + 10
                If strGrilleDivsionType <> "" And strGrilleDivsionType <> "None" Then
                    Dim oDQ As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_Grilles_NewQAInfo(strWindowIdentifier, strSubunitName, strGroupName, iGrillePiggyBack)
                    If oGlassObject.Questions("Pattern Configuration") Is Nothing = False _
                        AndAlso oGlassObject.Questions("Pattern Configuration").Visible = True _
                        AndAlso oGlassObject.Questions("Pattern Configuration").CurrentAnswer Is Nothing = False _
                        AndAlso oGlassObject.Questions("Pattern Configuration").CurrentAnswer.Visible = True Then

                        oDQ.AnswerText = oGlassObject.Questions("Pattern Configuration").CurrentAnswer.DisplayName

                        Select Case strPrintCode
                            Case "BasicAbbreviated", "ExpandedAbbreviated"
                                oDQ.AnswerText = oDQ.AnswerText.ToUpper
                        End Select
                        QAList.Add(oDQ)
                    End If
                End If

                ' Step 50 is the only step that can print when the division type is "None". It
                ' writes "None", or "Custom" for "Custom Specify", upper-cased for abbreviated
                ' codes. Other division types add nothing at this step.
                iGrillePiggyBack = iGrillePiggyBack + 10
                Dim oDQ7 As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_Grilles_NewQAInfo(strWindowIdentifier, strSubunitName, strGroupName, iGrillePiggyBack)
                Dim strParamValue7 As String = ""

                'Get Pattern Configuration Specify
                If strGrilleDivsionType = "Custom Specify" Or strGrilleDivsionType = "None" Then
                    strParamValue7 = strGrilleDivsionType
                    If strParamValue7 = "Custom Specify" Then
                        strParamValue7 = "Custom"
                    End If

                    Select Case strPrintCode
                        Case "BasicAbbreviated", "ExpandedAbbreviated"
                            strParamValue7 = strParamValue7.ToUpper
                    End Select

                End If
                If strParamValue7 <> "" Then
                    oDQ7.AnswerText = strParamValue7
                    QAList.Add(oDQ7)
                End If

                'BringHorizontalBars
                iGrillePiggyBack = iGrillePiggyBack + 10

                If strGrilleDivsionType <> "" And strGrilleDivsionType <> "None" Then
                    Dim oDQ As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_Grilles_NewQAInfo(strWindowIdentifier, strSubunitName, strGroupName, iGrillePiggyBack)
                    If oGlassObject.Questions("Bring Horizontal Bars Through") Is Nothing = False _
                        AndAlso oGlassObject.Questions("Bring Horizontal Bars Through").Visible = True Then
                        Dim strBringHorzBarsThrough As String = oGlassObject.Questions("Bring Horizontal Bars Through").CurrentStringValue
                        ' Only the exact text "Yes" adds the align line.
                        If strBringHorzBarsThrough = "Yes" Then
                            oDQ.AnswerText = "Align Horizontal Bars"
                            Select Case strPrintCode
                                Case "BasicAbbreviated", "ExpandedAbbreviated"
                                    oDQ.AnswerText = "ALGN HORZ BARS"
                            End Select
                            QAList.Add(oDQ)
                        End If
                    End If
                End If

                'BringVerticalBars
                iGrillePiggyBack = iGrillePiggyBack + 10
                If strGrilleDivsionType <> "" And strGrilleDivsionType <> "None" Then
                    Dim oDQ As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_Grilles_NewQAInfo(strWindowIdentifier, strSubunitName, strGroupName, iGrillePiggyBack)
                    If oGlassObject.Questions("Bring Vertical Bars Through") Is Nothing = False _
                        AndAlso oGlassObject.Questions("Bring Vertical Bars Through").Visible = True Then
                        Dim strBringVertBarsThrough As String = oGlassObject.Questions("Bring Vertical Bars Through").CurrentStringValue
                        If strBringVertBarsThrough = "Yes" Then
                            oDQ.AnswerText = "Align Vertical Bars"
                            Select Case strPrintCode
                                Case "BasicAbbreviated", "ExpandedAbbreviated"
                                    oDQ.AnswerText = "ALGN VERT BARS"
                            End Select
                            QAList.Add(oDQ)
                        End If
                    End If
                End If

                'Number Across/Down/Radiating/Spoke
                iGrillePiggyBack = iGrillePiggyBack + 10
                If strGrilleDivsionType <> "" And strGrilleDivsionType <> "None" Then
                    Dim oDQ As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_Grilles_NewQAInfo(strWindowIdentifier, strSubunitName, strGroupName, iGrillePiggyBack)
                    Dim strParamValue8 As String = ""

                    Dim strNumberWide As String = ""
                    Dim strNumberHigh As String = ""
                    Dim strNumberRadius As String = ""
                    Dim strNumberSpokes As String = ""

                    If oGlassObject.Questions("Number Wide") Is Nothing = False _
                        AndAlso oGlassObject.Questions("Number Wide").Visible = True Then

                        strNumberWide = oGlassObject.Questions("Number Wide").CurrentFloatValue

                    End If
                    If oGlassObject.Questions("Number High") Is Nothing = False _
                        AndAlso oGlassObject.Questions("Number High").Visible = True Then

                        strNumberHigh = oGlassObject.Questions("Number High").CurrentFloatValue

                    End If

                    If oGlassObject.Questions("Number of Radius Bars") Is Nothing = False _
                        AndAlso oGlassObject.Questions("Number of Radius Bars").Visible = True Then

                        strNumberRadius = oGlassObject.Questions("Number of Radius Bars").CurrentFloatValue

                    End If

                    If oGlassObject.Questions("Number of Spokes") Is Nothing = False _
                        AndAlso oGlassObject.Questions("Number of Spokes").Visible = True Then

                        strNumberSpokes = oGlassObject.Questions("Number of Spokes").CurrentFloatValue

                    End If

                    ' Counts get letter suffixes in the fixed order W, H, R, S. Example: 3 wide
                    ' and 2 high give "3W2H". Only visible questions contribute.
                    If strNumberWide <> "" Then
                        strParamValue8 = strParamValue8 & strNumberWide & "W"
                    End If
                    If strNumberHigh <> "" Then
                        strParamValue8 = strParamValue8 & strNumberHigh & "H"
                    End If
                    'Radiating
                    If strNumberRadius <> "" Then
                        strParamValue8 = strParamValue8 & strNumberRadius & "R"
                    End If
                    'Spokes
                    If strNumberSpokes <> "" Then
                        strParamValue8 = strParamValue8 & strNumberSpokes & "S"
                    End If

                    If strParamValue8 <> "" Then
                        oDQ.AnswerText = strParamValue8
                        QAList.Add(oDQ)
                    End If
                End If

                'Vertical bar daylight opening L/R, horizontal bar daylight opening T/B
                iGrillePiggyBack = iGrillePiggyBack + 10
                If strGrilleDivsionType <> "" And strGrilleDivsionType <> "None" Then
                    Dim oDQ As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_Grilles_NewQAInfo(strWindowIdentifier, strSubunitName, strGroupName, iGrillePiggyBack)
                    Dim strParamValue9 As String = ""


                    Dim strNumberHBDO As String = ""
                    Dim strNumberHorzBarPattern As String = ""

                    Dim strNumberVBDO As String = ""
                    Dim strNumberVertLRIfBar As String = ""

                    If oGlassObject.Questions("Horizontal Bar Daylight Opening") Is Nothing = False _
                        AndAlso oGlassObject.Questions("Horizontal Bar Daylight Opening").Visible = True Then

                        ' Chr(34), a double quote, is appended as the inch mark to the daylight
                        ' opening value.
                        strNumberHBDO = oGlassObject.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue & Chr(34)

                    End If
                    If oGlassObject.Questions("Horizontal Bars") Is Nothing = False _
                        AndAlso oGlassObject.Questions("Horizontal Bars").Visible = True _
                        AndAlso oGlassObject.Questions("Horizontal Bars").CurrentAnswer Is Nothing = False _
                        AndAlso oGlassObject.Questions("Horizontal Bars").CurrentAnswer.Visible = True Then

                        strNumberHorzBarPattern = oGlassObject.Questions("Horizontal Bars").CurrentAnswerBackendName

                    End If

                    If oGlassObject.Questions("Vertical Bar Daylight Opening") Is Nothing = False _
                        AndAlso oGlassObject.Questions("Vertical Bar Daylight Opening").Visible = True Then

                        strNumberVBDO = oGlassObject.Questions("Vertical Bar Daylight Opening").CurrentFloatValue & Chr(34)

                    End If
                    If oGlassObject.Questions("Vertical Bars") Is Nothing = False _
                        AndAlso oGlassObject.Questions("Vertical Bars").Visible = True _
                        AndAlso oGlassObject.Questions("Vertical Bars").CurrentAnswer Is Nothing = False _
                        AndAlso oGlassObject.Questions("Vertical Bars").CurrentAnswer.Visible = True Then

                        strNumberVertLRIfBar = oGlassObject.Questions("Vertical Bars").CurrentAnswerBackendName

                    End If

                    ' The letters come from Contains tests on the back-end names, so "Left",
                    ' "Right", "Top" or "Bottom" anywhere in a name count. Example: vertical
                    ' opening 12.5 with a "Left and Right" answer, and horizontal opening 10 with
                    ' "Top", give 12.5"LR/10"T.
                    If strNumberVBDO <> "" Then
                        strParamValue9 = strParamValue9 & strNumberVBDO
                    End If

                    If strNumberVertLRIfBar.Contains("Left") Then
                        strParamValue9 = strParamValue9 & "L"
                    End If
                    If strNumberVertLRIfBar.Contains("Right") Then
                        strParamValue9 = strParamValue9 & "R"
                    End If

                    ' The slash is added only when something precedes it and either a horizontal
                    ' opening or a Left or Right answer is present.
                    If strParamValue9 <> "" And (strNumberHBDO <> "" Or strNumberVertLRIfBar.Contains("Left") Or strNumberVertLRIfBar.Contains("Right")) Then
                        strParamValue9 = strParamValue9 & "/"

                    End If

                    If strNumberHBDO <> "" Then
                        strParamValue9 = strParamValue9 & strNumberHBDO
                    End If

                    If strNumberHorzBarPattern.Contains("Top") Then
                        strParamValue9 = strParamValue9 & "T"
                    End If
                    If strNumberHorzBarPattern.Contains("Bottom") Then
                        strParamValue9 = strParamValue9 & "B"
                    End If


                    If strParamValue9 <> "" Then
                        oDQ.AnswerText = strParamValue9
                        QAList.Add(oDQ)
                    End If
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' One collected question-and-answer entry or one built description line. DescBuild_QAList
    ''' sorts, groups and concatenates these into sub descriptions.
    ''' </summary>
    Private Class clsDescrQAInfoMilenix
        ''' <summary>
        ''' VisualIndicator of the top-level window. The group builder matches it against each
        ''' window when it assembles sub descriptions.
        ''' </summary>
        Public WindowIdentifier As String = ""
        ''' <summary>
        ''' Answer ID or question ID for collected entries; for lines built from the table, the
        ''' comma-joined match key such as "a,b".
        ''' </summary>
        Public ID1 As String = ""
        ''' <summary>
        ''' An entry with both QuestionText and AnswerText empty creates no group and prints
        ''' nothing.
        ''' </summary>
        Public QuestionText As String = ""
        Public AnswerText As String = ""

        ''' <summary>
        ''' Comes from the table row or is fixed in code. An empty value is replaced by "Additional
        ''' Q&amp;A" before grouping.
        ''' </summary>
        Public GroupName As String = ""
        ''' <summary>
        ''' Subunit label such as "Glass", "Glass 2" or "Unit"; part of the dictionary key and of
        ''' the sub description ID.
        ''' </summary>
        Public SubUnitName As String = ""
        ''' <summary>
        ''' Stored as text but sorted numerically when both sides are numeric.
        ''' </summary>
        Public QASequence As String = ""
        ''' <summary>
        ''' Set only for entries collected from questions; built lines leave it Nothing.
        ''' </summary>
        Public Question As WeltaRia.Question = Nothing
        ''' <summary>
        ''' "{}"-joined match keys; "" means the entry has not yet matched any accepted row.
        ''' </summary>
        Public MatchingRecords As String = ""
    End Class

    ''' <summary>
    ''' Group name and its sequence text from the attribute lookup, used only to order and number
    ''' the description groups.
    ''' </summary>
    Private Class clsDescrGroupInfoMilenix
        Public GroupName As String = ""
        Public GroupSequence As String = ""
    End Class

    ''' <summary>
    ''' Orders entries case-insensitively by group name, window identifier and subunit name, then by
    ''' Q&amp;A sequence, then by question text, answer text and ID1. This order fixes how lines are
    ''' concatenated within each sub description.
    ''' </summary>
    Private Class clsSortDescrQAInfoMilenix
        Implements System.Collections.Generic.IComparer(Of clsDescrQAInfoMilenix)
        Public Function Compare(ByVal QAInfo1 As clsDescrQAInfoMilenix, ByVal QAInfo2 As clsDescrQAInfoMilenix) As Integer Implements System.Collections.Generic.IComparer(Of clsDescrQAInfoMilenix).Compare

            Dim intReturnValue As Integer = 0

            intReturnValue = New System.Collections.CaseInsensitiveComparer().Compare(QAInfo1.GroupName, QAInfo2.GroupName)

            If intReturnValue = 0 Then
                intReturnValue = New System.Collections.CaseInsensitiveComparer().Compare(QAInfo1.WindowIdentifier, QAInfo2.WindowIdentifier)

                If intReturnValue = 0 Then
                    intReturnValue = New System.Collections.CaseInsensitiveComparer().Compare(QAInfo1.SubUnitName, QAInfo2.SubUnitName)

                    If intReturnValue = 0 Then


                        ' Sequences compare as numbers when both look numeric, so "9" comes before
                        ' "10", where a string comparison would put "10" first. When either side
                        ' is not numeric, or the conversion throws, the sequences are compared as
                        ' case-insensitive strings.
                        If IsNumeric(QAInfo1.QASequence) And IsNumeric(QAInfo2.QASequence) Then
                            Try
                                If CSng(QAInfo1.QASequence) < CSng(QAInfo2.QASequence) Then
                                    intReturnValue = -1
                                ElseIf CSng(QAInfo1.QASequence) > CSng(QAInfo2.QASequence) Then
                                    intReturnValue = 1
                                Else
                                    intReturnValue = 0
                                End If
                            Catch ex As Exception
                                intReturnValue = New System.Collections.CaseInsensitiveComparer().Compare(QAInfo1.QASequence, QAInfo2.QASequence)
                            End Try
                        Else
                            intReturnValue = New System.Collections.CaseInsensitiveComparer().Compare(QAInfo1.QASequence, QAInfo2.QASequence)
                        End If

                        If intReturnValue = 0 Then
                            intReturnValue = New System.Collections.CaseInsensitiveComparer().Compare(QAInfo1.QuestionText, QAInfo2.QuestionText)

                            If intReturnValue = 0 Then
                                intReturnValue = New System.Collections.CaseInsensitiveComparer().Compare(QAInfo1.AnswerText, QAInfo2.AnswerText)
                                If intReturnValue = 0 Then
                                    intReturnValue = New System.Collections.CaseInsensitiveComparer().Compare(QAInfo1.ID1, QAInfo2.ID1)
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            Return intReturnValue

        End Function

    End Class

    ''' <summary>
    ''' Orders groups by numeric GroupSequence when both are numeric, otherwise as strings, and then
    ''' by group name. Groups without a looked-up sequence carry "999999" and fall after any lower
    ''' number.
    ''' </summary>
    Private Class clsSortDescrGroupInfoMilenix
        Implements System.Collections.Generic.IComparer(Of clsDescrGroupInfoMilenix)
        Public Function Compare(ByVal GroupInfo1 As clsDescrGroupInfoMilenix, ByVal GroupInfo2 As clsDescrGroupInfoMilenix) As Integer Implements System.Collections.Generic.IComparer(Of clsDescrGroupInfoMilenix).Compare

            Dim intReturnValue As Integer = 0

            If IsNumeric(GroupInfo1.GroupSequence) And IsNumeric(GroupInfo2.GroupSequence) Then
                Try
                    If CSng(GroupInfo1.GroupSequence) < CSng(GroupInfo2.GroupSequence) Then
                        intReturnValue = -1
                    ElseIf CSng(GroupInfo1.GroupSequence) > CSng(GroupInfo2.GroupSequence) Then
                        intReturnValue = 1
                    Else
                        intReturnValue = 0
                    End If
                Catch ex As Exception
                    intReturnValue = New System.Collections.CaseInsensitiveComparer().Compare(GroupInfo1.GroupSequence, GroupInfo2.GroupSequence)
                End Try
            Else
                intReturnValue = New System.Collections.CaseInsensitiveComparer().Compare(GroupInfo1.GroupSequence, GroupInfo2.GroupSequence)
            End If

            If intReturnValue = 0 Then
                intReturnValue = New System.Collections.CaseInsensitiveComparer().Compare(GroupInfo1.GroupName, GroupInfo2.GroupName)
            End If

            Return intReturnValue

        End Function

    End Class

    ''' <summary>
    ''' How many table attributes a row must match: OneWay only Attr1, TwoWay Attr1 and Attr2,
    ''' ThreeWay all three. GetQADataTable picks its query form by this value.
    ''' </summary>
    Private Enum DescriptionMatchType
        OneWay = 0
        TwoWay = 1
        ThreeWay = 2
    End Enum



    ''' <summary>
    ''' Builds the custom groups. First comes the Product group when windows exist, or the
    ''' Additional Line Item group when they do not. DescBuild_QAList then runs once for each of the
    ''' eight print codes, each run adding its own groups. The base implementation runs afterwards
    ''' on the same list.
    ''' </summary>
    Public Overrides Function Desc_AddCustomDescriptionGroups(ByVal SourceCommon As WeltaRia.VSACommon, ByVal DescriptionClass As clsDescription, ByVal DescGroupList As Generic.List(Of clsDescriptionGroup)) As Collections.Generic.List(Of clsDescriptionGroup)

        If RunCustomDescription() Then

            Dim bWindowsExist As Boolean = False
            ' A windows collection whose first item is Nothing counts as having no windows and
            ' takes the additional line item path.
            If SourceCommon.Windows.Count > 0 Then
                If SourceCommon.Windows(0) IsNot Nothing Then
                    bWindowsExist = True
                End If
            End If

            If bWindowsExist Then
                DescBuild_Product_ByWindowsetName(SourceCommon, DescriptionClass, DescGroupList, False)
            Else
                Dim LinkedWindow As AWindow = DescBuild_ReturnAdditionalLineItem_LinkedWindow(SourceCommon)
                DescBuild_AdditionalLineItem(SourceCommon, LinkedWindow, DescriptionClass, DescGroupList)
            End If


            Dim strDefaultPrintCode As String
            Dim strPrintCode As String

            ' Groups of the default print code are added to the line item short description and
            ' have their Order lowered by 1,000,000 in DescBuild_QAList.
            strDefaultPrintCode = "ExpandedDescription"

            strPrintCode = ""
            strPrintCode = "ExpandedDescription"
            DescBuild_QAList(SourceCommon, DescriptionClass, DescGroupList, strPrintCode, strDefaultPrintCode)
            strPrintCode = "ExpandedAbbreviated"
            DescBuild_QAList(SourceCommon, DescriptionClass, DescGroupList, strPrintCode, strDefaultPrintCode)
            strPrintCode = "BasicDescription"
            DescBuild_QAList(SourceCommon, DescriptionClass, DescGroupList, strPrintCode, strDefaultPrintCode)
            strPrintCode = "BasicAbbreviated"
            DescBuild_QAList(SourceCommon, DescriptionClass, DescGroupList, strPrintCode, strDefaultPrintCode)
            ' The _Internal passes get their own groups and Order ranges from 11500000 up. The
            ' Contains-based tests in UpdateQAInfoFromTable treat them like the plain codes, while
            ' the exact Select Case tests in the grille builder do not.
            strPrintCode = "ExpandedDescription_Internal"
            DescBuild_QAList(SourceCommon, DescriptionClass, DescGroupList, strPrintCode, strDefaultPrintCode)
            strPrintCode = "ExpandedAbbreviated_Internal"
            DescBuild_QAList(SourceCommon, DescriptionClass, DescGroupList, strPrintCode, strDefaultPrintCode)
            strPrintCode = "BasicDescription_Internal"
            DescBuild_QAList(SourceCommon, DescriptionClass, DescGroupList, strPrintCode, strDefaultPrintCode)
            strPrintCode = "BasicAbbreviated_Internal"
            DescBuild_QAList(SourceCommon, DescriptionClass, DescGroupList, strPrintCode, strDefaultPrintCode)

        End If

        Return MyBase.Desc_AddCustomDescriptionGroups(SourceCommon, DescriptionClass, DescGroupList)

    End Function

    ''' <summary>
    ''' Adds the Product group with one sub description per window, holding the name of that
    ''' window's parent windowset. ID and Unique_IDs are set to the 1-based window index, and the
    ''' group then passes through Desc_RemoveDuplicates and Desc_FormatGroupDescription.
    ''' </summary>
    Private Sub DescBuild_Product_ByWindowsetName(ByVal SourceCommon As WeltaRia.VSACommon, ByVal DescriptionClass As clsDescription, ByVal DescGroupList As Generic.List(Of clsDescriptionGroup), ByVal bShowAssyID As Boolean)

        ' Declared as Object, so its members are resolved late, at run time.
        Dim DescGroup As Object = New clsDescriptionGroup(SourceCommon)
        Dim SubDesc As Object

        With DescGroup
            .AddToLineItemShortDescription = True
            .FormattedGroupDescription = "Product"
            .HeaderBackEndName = "Product"
            .HeaderDisplayName = "Product"
            .LocationPrefix = "Item"
            .Order = 1
            .RemoveDuplicates = True
            .ShowHeaderName = True
            .ShowLocationPrefix = True
            .ShowPrefixOnSingleEntry = False
        End With


        ' Collects distinct parent windowsets by reference, in first-seen order. Example: windows
        ' in sets X, X and Y give the list [X, Y], and iWSCount is a set's 1-based position in it.
        Dim objUniqueWindowSets As New WeltaRia.WindowSetList()
        For Each oWindow As WeltaRia.Window In SourceCommon.Windows
            If objUniqueWindowSets.Count = 0 Then
                objUniqueWindowSets.Add(oWindow.ParentWindowset)
            Else
                Dim bFoundIt As Boolean = False
                For Each oWS As WeltaRia.Windowset In objUniqueWindowSets
                    If oWindow.ParentWindowset Is oWS Then
                        bFoundIt = True
                        Exit For
                    End If
                Next
                If bFoundIt = False Then
                    objUniqueWindowSets.Add(oWindow.ParentWindowset)
                End If
            End If

        Next
        ' Each window's windowset appears exactly once in the list, so each window yields exactly
        ' one sub description. Example: sets X, X, Y give X (ID 1), X (ID 2) and Y (ID 3) before
        ' duplicates are removed.
        For iWindow As Integer = 0 To SourceCommon.Windows.Count - 1
            Dim iWSCount As Integer = 0
            For Each oWindowSet As WeltaRia.Windowset In objUniqueWindowSets
                iWSCount += 1
                If SourceCommon.Windows(iWindow).ParentWindowset Is oWindowSet Then
                    SubDesc = New clsSubDescription
                    SubDesc.Desc = oWindowSet.Name
                    If bShowAssyID = True Then
                        ' The assembly suffix, such as " (Assy 2)", is added only when bShowAssyID
                        ' is True; the call in this class passes False.
                        SubDesc.descr = SubDesc.descr & " (Assy " & iWSCount & ")"
                    End If
                    SubDesc.ID = iWindow + 1
                    SubDesc.Unique_IDs = iWindow + 1
                    DescGroup.SubDescList.Add(SubDesc)
                End If
            Next
        Next

        DescGroup = Desc_RemoveDuplicates(SourceCommon, DescriptionClass, DescGroup)
        DescGroup = Desc_FormatGroupDescription(SourceCommon, DescriptionClass, DescGroup)
        DescGroupList.Add(DescGroup)


    End Sub

    'it's segmented - Have to get linked window with VB - then C# for BR for proc, then VB again for the desc series
    Private Sub DescBuild_AdditionalLineItem(ByVal SourceCommon As WeltaRia.VSACommon, ByVal oLinkedWindow As WeltaRia.AWindow, ByVal DescriptionClass As clsDescription, ByVal DescGroupList As Generic.List(Of clsDescriptionGroup))

        'NOTES:
        'This method is only called when SourceCommon.Windows.Count = 0
        If SourceCommon.Windows.Count > 0 Then
            'SOMETHING WENT WRONG!
            Exit Sub
        End If

        ' Adds the Additional Line Item group, Order 2, holding a single sub description: "Loose
        ' ", the series, the product code and a location. It returns without adding anything when
        ' the common has windows.
        Dim DescGroup As Object = New clsDescriptionGroup(SourceCommon)
        With DescGroup
            .AddToLineItemShortDescription = True
            .FormattedGroupDescription = "Additional Line Item"
            .HeaderBackEndName = "Additional Line Item"
            .HeaderDisplayName = "Additional Line Item"
            .LocationPrefix = "Item"
            .Order = 2
            .RemoveDuplicates = True
            .ShowHeaderName = True
            .ShowLocationPrefix = True
            .ShowPrefixOnSingleEntry = False
        End With

        'gather information about the loose windows
        Dim SubDesc As Object = New clsSubDescription
        Dim objALIWindows As New WeltaRia.WindowList
        Dim strWindowtype As String = ""
        Dim strLocationPrefix As String = ""
        Dim strAttributeValue As String = ""

        If oLinkedWindow Is Nothing = False Then
            ' The linked window's attribute decides whether it is described. Without a linked
            ' window the value stays "".
            strAttributeValue = DescBuild_ReturnAdditionalLineItem_AttrLookup(oLinkedWindow, "DescBuild_AdditionalLineItem", SourceCommon.ProductCode)
        End If

        'option to add the loose windows to the objALIWindows list
        Select Case strAttributeValue
            ' Only the value "Window" puts the linked window into the list. Any other value leaves
            ' the list empty, and the text becomes "Loose " plus the product code.
            Case "Window"
                'use the linked window object
                If oLinkedWindow Is Nothing = False Then
                    objALIWindows.Add(oLinkedWindow)
                End If
        End Select

        For Each oWindow As WeltaRia.AWindow In objALIWindows
            ' " Series" is removed from the series name. Distinct names are joined with "/", and
            ' because the test is Contains, a name already inside the text is not added again.
            Dim strSeriesName As String = Replace(oWindow.SeriesName, " Series", "")
            If strWindowtype = "" Then strWindowtype = strSeriesName
            If strWindowtype <> "" And Not strWindowtype.Contains(strSeriesName) Then
                strWindowtype = strWindowtype & "/" & strSeriesName
            End If
            Dim strVisIndicator As String = ""
            strVisIndicator = oWindow.VisualIndicator
            ' Visual indicators are joined with ", "; windows without one add nothing.
            If strLocationPrefix <> "" And strVisIndicator <> "" Then
                strLocationPrefix = strLocationPrefix & ", "
            End If
            If strVisIndicator <> "" Then
                strLocationPrefix = strLocationPrefix & strVisIndicator
            End If
        Next

        'clean up windowtype and location prefix text for additional line item
        If strWindowtype <> "" Then strWindowtype = strWindowtype & " "
        ' Example: a linked window of "Casement Series" with visual indicator "A" and product code
        ' "P100" gives "Loose Casement P100 (for Item A)".
        If strLocationPrefix <> "" Then strLocationPrefix = " (for Item " & strLocationPrefix & ")"

        'create one subdesc for the add line item window
        SubDesc.Desc = "Loose " & strWindowtype & SourceCommon.ProductCode & strLocationPrefix
        ' The group has only this one sub description, so its ID is 1.
        SubDesc.ID = 1
        SubDesc.Unique_IDs = 1

        DescGroup.SubDescList.Add(SubDesc)


        DescGroup = Desc_RemoveDuplicates(SourceCommon, DescriptionClass, DescGroup)
        DescGroup = Desc_FormatGroupDescription(SourceCommon, DescriptionClass, DescGroup)
        DescGroupList.Add(DescGroup)

    End Sub

    Private Sub DescBuild_QAList(ByVal SourceCommon As WeltaRia.VSACommon, ByVal DescriptionClass As clsDescription, ByVal DescGroupList As Generic.List(Of clsDescriptionGroup), ByVal strPrintCode As String, ByVal strDefaultPrintCode As String)

        'Collects the question and answer pairs of every window, matches them against the
        'paragraph description table (three, two and one answers at a time) and builds
        'one description group per group name for the given print code.

        Dim iOrderBase As Integer
        ' Receives every line that may be printed: grille and fixed lines directly, table matches
        ' through UpdateQAInfoFromTable, and unmatched entries on the dev server.
        Dim QAInfo As New Collections.Generic.List(Of clsDescrQAInfoMilenix)()

        ' Maps answer or question ID → (window "{}" subunit key → entries). BuildQAInfo fills it
        ' and the three matching parts read it. It is rebuilt on every call.
        Dim QADictionary As New Dictionary(Of String, Dictionary(Of String, List(Of clsDescrQAInfoMilenix)))
        Dim WindowsList As New WeltaRia.WindowList
        Dim DescrGroupInfo As List(Of clsDescrGroupInfoMilenix)
        Dim oGroupSort As Object
        Dim oQASort As Object
        ' With windows, all of them are used. Without windows, only a linked window is used if
        ' there is one, so WindowsList can be empty and then nothing is collected.
        If SourceCommon.Windows.Count > 0 Then
            'sync
            For Each oWin As WeltaRia.AWindow In SourceCommon.Windows
                WindowsList.Add(oWin)
            Next
        Else
            'we are trying to get the additional line item window into our array of windows. Do NOT use the SAC=45 attribute to find the additional line item window. (Windows and AdditionalLineItems may/probably have different SACs.)
            Dim oLinkedWindow As WeltaRia.AWindow = DescBuild_ReturnAdditionalLineItem_LinkedWindow(SourceCommon)
            If oLinkedWindow Is Nothing = False Then
                WindowsList.Add(oLinkedWindow)
            End If
        End If

        'on the dev server the unmatched answers are shown as well
        Dim bIsClientMilenix As Boolean = False
        If WindowsList.Count > 0 Then
            ' The dev-server flag comes from the first window and is False when there are no
            ' windows. When True, Part 4 prints unmatched answers.
            bIsClientMilenix = CSSharedFunctions.CC_IsUserOnDevServer(WindowsList.Item(0))
        End If

        'Go thru each window collecting the QA pairs
        For iWindow As Integer = 0 To WindowsList.Count - 1

            For Each oGroup As WeltaRia.QuestionGroup In WindowsList(iWindow).QuestionGroups
                ' Skips groups whose name contains "Dimensions" and groups with no visible
                ' question; only visible questions are passed on.
                If oGroup.HasVisibleQuestions() = True And oGroup.Name.Contains("Dimensions") = False Then
                    Dim oQList As New WeltaRia.QuestionList
                    For Each oQuest As WeltaRia.Question In oGroup.Questions
                        If oQuest.Visible = True Then
                            oQList.Add(oQuest)
                        End If
                    Next
                    DescBuild_QAList_BuildQAInfo(SourceCommon, WindowsList(iWindow), oQList, QADictionary, iWindow, strPrintCode)

                End If
            Next

            ' The parent common's wrapping question groups are collected for every window. With
            ' several windows the same questions are added again under each window's identifier.
            For Each oGroup As WeltaRia.QuestionGroup In WindowsList(iWindow).ParentCommon.WrappingQuestionGroups
                If oGroup.HasVisibleQuestions() = True And oGroup.Name.Contains("Dimensions") = False Then
                    Dim oQList As New WeltaRia.QuestionList
                    For Each oQuest As WeltaRia.Question In oGroup.Questions
                        If oQuest.Visible = True Then
                            oQList.Add(oQuest)
                        End If
                    Next
                    DescBuild_QAList_BuildQAInfo(SourceCommon, WindowsList(iWindow), oQList, QADictionary, iWindow, strPrintCode)
                End If
            Next

            'Adds subunit (esp Glass) q and a to the dictionary
            For Each MyGlass As WeltaRia.Window In CSSharedFunctions.FindSubUnits(WindowsList(iWindow), "Glass")
                ' The glass subunits' own question groups are keyed by the glass's subunit name,
                ' for example "Glass 2".
                For Each oGroup As WeltaRia.QuestionGroup In MyGlass.QuestionGroups
                    If oGroup.HasVisibleQuestions() = True And oGroup.Name.Contains("Dimensions") = False Then
                        Dim oQList As New WeltaRia.QuestionList
                        For Each oQuest As WeltaRia.Question In oGroup.Questions
                            If oQuest.Visible = True Then
                                oQList.Add(oQuest)
                            End If
                        Next
                        DescBuild_QAList_BuildQAInfo(SourceCommon, MyGlass, oQList, QADictionary, iWindow, strPrintCode)
                    End If
                Next
            Next

            'Gets Glass question and answer for grille
            'The grilles have to be coded because the answer selected is not the answer that gets output into the description.
            'Plus we have to combine questions to get the outputted text.
            For Each oGlass As WeltaRia.Window In CSSharedFunctions.FindSubUnits(WindowsList(iWindow), "Glass")

                ' Only a glass subunit with exactly one Glass object is used for grilles.
                If oGlass.glass.Count = 1 Then
                    Dim oGlassObject As WeltaRia.Glass = oGlass.glass(0)

                    If WindowsList(iWindow).Grilleapp Is Nothing = False AndAlso oGlassObject Is Nothing = False Then

                        Dim strGrilleDivsionType As String = ""
                        If oGlassObject.Questions("Grille Division Type") Is Nothing = False AndAlso oGlassObject.Questions("Grille Division Type").Visible = True Then
                            strGrilleDivsionType = oGlassObject.Questions("Grille Division Type").CurrentAnswer.BackendName
                        End If

                        ' The grille lines go straight into QAInfo without table matching.
                        DescBuild_QAList_BuildQAInfo_Grilles(SourceCommon, oGlass, QAInfo, iWindow, strPrintCode)

                        ' The grille application's visible questions are also collected under the
                        ' glass, but only when a division type other than "None" is set.
                        If strGrilleDivsionType <> "None" And strGrilleDivsionType <> "" Then
                            Dim oQList As New WeltaRia.QuestionList
                            For Each oQuest As WeltaRia.Question In WindowsList(iWindow).Grilleapp.Questions
                                If oQuest.Visible = True Then
                                    oQList.Add(oQuest)
                                End If
                            Next
                            DescBuild_QAList_BuildQAInfo(SourceCommon, oGlass, oQList, QADictionary, iWindow, strPrintCode)
                        End If

                    End If
                End If

            Next

            ' The fixed lines are added once per window, after its glass subunits.
            DescBuild_QAList_BuildQAInfo_Misc(SourceCommon, WindowsList(iWindow), QAInfo, iWindow, strPrintCode)

        Next

        ' The query keys are every non-empty answer or question ID collected.
        Dim QAKeys As New List(Of String)
        'get all the windows together into one recordset
        'Part 1
        For Each WinKey As String In QADictionary.Keys
            If WinKey <> "" Then
                QAKeys.Add(WinKey)
            End If
        Next

        Dim dt As DataTable = DescBuild_QAList_GetQADataTable(QAKeys, DescriptionMatchType.ThreeWay)
        If dt IsNot Nothing Then
            For Each dr As DataRow In dt.Rows
                'three identifiers here.
                Dim strAttr1 As String = dr.Item("Attr1").ToString
                Dim strAttr2 As String = dr.Item("Attr2").ToString
                Dim strAttr3 As String = dr.Item("Attr3").ToString

                ' For a three-way match, all three IDs must have been collected under the same
                ' window and subunit key. The loop variable strGroupName holds that inner key, and
                ' only the first entry of each list takes part.
                If QADictionary.ContainsKey(strAttr1) AndAlso _
                    QADictionary.ContainsKey(strAttr2) AndAlso _
                    QADictionary.ContainsKey(strAttr3) Then

                    For Each strGroupName As String In QADictionary.Item(strAttr1).Keys

                        If QADictionary.Item(strAttr1).Item(strGroupName).Count > 0 AndAlso _
                        QADictionary.Item(strAttr2).ContainsKey(strGroupName) AndAlso _
                        QADictionary.Item(strAttr2).Item(strGroupName).Count > 0 AndAlso _
                        QADictionary.Item(strAttr3).ContainsKey(strGroupName) AndAlso _
                        QADictionary.Item(strAttr3).Item(strGroupName).Count > 0 Then

                            Dim oQAInfo1 As clsDescrQAInfoMilenix = QADictionary.Item(strAttr1).Item(strGroupName).Item(0)
                            Dim oQAInfo2 As clsDescrQAInfoMilenix = QADictionary.Item(strAttr2).Item(strGroupName).Item(0)
                            Dim oQAInfo3 As clsDescrQAInfoMilenix = QADictionary.Item(strAttr3).Item(strGroupName).Item(0)

                            ' Example: the match key "a,b,c" is recorded in each entry's
                            ' MatchingRecords and becomes ID1 of the built line.
                            Dim strMatch3 As String = strAttr1 & "," & strAttr2 & "," & strAttr3
                            DescBuild_QAList_UpdateQAInfoFromTable(SourceCommon, WindowsList, dr, oQAInfo1, oQAInfo2, oQAInfo3, strPrintCode, strMatch3, QAInfo)

                        End If
                    Next

                End If

            Next
        End If

        'get all the windows together into one recordset
        'Part 2
        dt = DescBuild_QAList_GetQADataTable(QAKeys, DescriptionMatchType.TwoWay)
        If dt IsNot Nothing Then
            For Each dr As DataRow In dt.Rows
                'two identifiers here.
                Dim strAttr1 As String = dr.Item("Attr1").ToString
                Dim strAttr2 As String = dr.Item("Attr2").ToString

                If QADictionary.ContainsKey(strAttr1) AndAlso _
                    QADictionary.ContainsKey(strAttr2) Then

                    For Each strGroupName As String In QADictionary.Item(strAttr1).Keys

                        If QADictionary.Item(strAttr1).Item(strGroupName).Count > 0 AndAlso _
                        QADictionary.Item(strAttr2).ContainsKey(strGroupName) AndAlso _
                        QADictionary.Item(strAttr2).Item(strGroupName).Count > 0 Then

                            Dim oQAInfo1 As clsDescrQAInfoMilenix = QADictionary.Item(strAttr1).Item(strGroupName).Item(0)
                            Dim oQAInfo2 As clsDescrQAInfoMilenix = QADictionary.Item(strAttr2).Item(strGroupName).Item(0)

                            ' Skips the pair when either entry's MatchingRecords already contains
                            ' the other's ID. The test is on substrings, so an ID that sits inside
                            ' a longer recorded ID also counts.
                            If oQAInfo1.MatchingRecords.Contains(strAttr2) = False AndAlso oQAInfo2.MatchingRecords.Contains(strAttr1) = False Then

                                'voila! these two match
                                Dim strMatch2 As String = strAttr1 & "," & strAttr2
                                DescBuild_QAList_UpdateQAInfoFromTable(SourceCommon, WindowsList, dr, oQAInfo1, oQAInfo2, Nothing, strPrintCode, strMatch2, QAInfo)
                            End If

                        End If
                    Next

                End If

            Next
        End If

        'get all the windows together into one recordset
        'Part 3
        QAKeys.Clear()
        ' Part 3 keys are only IDs with an unmatched entry. Exit For stops at the first unmatched
        ' entry of each inner key, so one ID can be added once per inner key.
        For Each WinKey As String In QADictionary.Keys
            If WinKey <> "" Then
                For Each GrpKey As String In QADictionary.Item(WinKey).Keys
                    For Each oQAInfo As clsDescrQAInfoMilenix In QADictionary.Item(WinKey).Item(GrpKey)
                        If oQAInfo.MatchingRecords = "" Then
                            QAKeys.Add(WinKey)
                            Exit For
                        End If
                    Next
                Next
            End If
        Next

        dt = DescBuild_QAList_GetQADataTable(QAKeys, DescriptionMatchType.OneWay)
        If dt IsNot Nothing Then
            For Each dr As DataRow In dt.Rows
                'one identifier here.
                Dim strAttr1 As String = dr.Item("Attr1").ToString


                If QADictionary.ContainsKey(strAttr1) Then

                    For Each strGroupName As String In QADictionary.Item(strAttr1).Keys

                        ' Every unmatched entry of the ID takes the row, not just item 0. Once an
                        ' earlier row of this table has matched an entry, its MatchingRecords is
                        ' no longer "", so a later row for the same ID skips it.
                        For Each oQAInfo1 As clsDescrQAInfoMilenix In QADictionary.Item(strAttr1).Item(strGroupName)
                            If oQAInfo1.MatchingRecords = "" Then
                                'voila! these match
                                Dim strMatch1 As String = strAttr1
                                DescBuild_QAList_UpdateQAInfoFromTable(SourceCommon, WindowsList, dr, oQAInfo1, Nothing, Nothing, strPrintCode, strMatch1, QAInfo)

                            End If
                        Next


                    Next

                End If

            Next
        End If

        'add the answers that matched no record
        Dim bShowGrilles As Boolean = False
        ' Only on the dev server are unmatched answers added, and they print as "question =
        ' answer".
        If bIsClientMilenix = True Then
            bShowGrilles = True
        End If


        If bShowGrilles = True Then
            'Part 4
            For Each WinKey As String In QADictionary.Keys
                For Each GrpKey As String In QADictionary.Item(WinKey).Keys
                    For Each oQAInfo As clsDescrQAInfoMilenix In QADictionary.Item(WinKey).Item(GrpKey)
                        If oQAInfo.MatchingRecords = "" Then
                            QAInfo.Add(oQAInfo)
                        End If
                    Next
                Next
            Next
        End If

        'collect the group names and their sequence
        DescrGroupInfo = New List(Of clsDescrGroupInfoMilenix)
        For Each DescrQAInfo As clsDescrQAInfoMilenix In QAInfo
            If DescrQAInfo.GroupName = "" Then
                ' This rewrites the entry itself, so the sort and the sub description builder
                ' below see "Additional Q&A" too.
                DescrQAInfo.GroupName = "Additional Q&A"
            End If
            ' Entries with both texts empty create no group.
            If Not (DescrQAInfo.QuestionText = "" And DescrQAInfo.AnswerText = "") Then
                Dim bGroupFound As Boolean = False
                If DescrGroupInfo.Count > 0 Then
                    For Each aDescriptionGroupInfo As clsDescrGroupInfoMilenix In DescrGroupInfo
                        ' The group name test is case-sensitive and scans the whole list, so each
                        ' name is added once.
                        If aDescriptionGroupInfo.GroupName = DescrQAInfo.GroupName Then
                            bGroupFound = True
                        End If
                    Next
                End If
                If bGroupFound = False Then
                    Dim aDescriptionGroupInfo As New clsDescrGroupInfoMilenix
                    aDescriptionGroupInfo.GroupName = DescrQAInfo.GroupName
                    Dim strGroupSequence As String = "999999"
                    ' The group sequence comes from an attribute lookup on the first window under
                    ' the group name. An empty result keeps "999999", which puts the group after
                    ' any lower sequence.
                    If WindowsList.Item(0) Is Nothing = False Then
                        strGroupSequence = CSSharedFunctions.PK_LookupAttribute(WindowsList.Item(0), "44", aDescriptionGroupInfo.GroupName, "-", "-")
                        If strGroupSequence = "" Then strGroupSequence = "999999"
                    End If
                    aDescriptionGroupInfo.GroupSequence = strGroupSequence
                    DescrGroupInfo.Add(aDescriptionGroupInfo)
                End If
            End If
        Next

        oGroupSort = New clsSortDescrGroupInfoMilenix
        DescrGroupInfo.Sort(oGroupSort)

        oQASort = New clsSortDescrQAInfoMilenix
        ' QAInfo is sorted so that the lines inside each sub description follow group, window,
        ' subunit and Q&A sequence.
        QAInfo.Sort(oQASort)

        'build one description group per group name
        For iGroup As Integer = 0 To DescrGroupInfo.Count - 1
            Dim strGroupName As String = DescrGroupInfo(iGroup).GroupName
            Dim DescGroup As Object = New clsDescriptionGroup(SourceCommon)
            DescGroup.FormattedGroupDescription = strGroupName
            ' The back-end name joins the group and the print code, for example
            ' "Hardware_BasicAbbreviated", so the same group from different passes stays distinct.
            DescGroup.HeaderBackEndName = strGroupName & "_" & strPrintCode
            DescGroup.HeaderDisplayName = strGroupName
            DescGroup.LocationPrefix = "Item"
            DescGroup.RemoveDuplicates = True
            DescGroup.ShowHeaderName = True
            DescGroup.ShowLocationPrefix = True
            DescGroup.ShowPrefixOnSingleEntry = False
            ' Lite Divisions shows the location prefix even when there is a single entry.
            If strGroupName = "Lite Divisions" Then
                DescGroup.ShowPrefixOnSingleEntry = True
            End If
            If strPrintCode = strDefaultPrintCode Then
                DescGroup.AddToLineItemShortDescription = True
            Else
                DescGroup.AddToLineItemShortDescription = False
            End If

            Select Case strPrintCode
                Case "ExpandedDescription"
                    iOrderBase = 11100000
                Case "ExpandedAbbreviated"
                    iOrderBase = 11200000
                Case "BasicDescription"
                    iOrderBase = 11300000
                Case "BasicAbbreviated"
                    iOrderBase = 11400000
                Case "ExpandedDescription_Internal"
                    iOrderBase = 11500000
                Case "ExpandedAbbreviated_Internal"
                    iOrderBase = 11600000
                Case "BasicDescription_Internal"
                    iOrderBase = 11700000
                Case "BasicAbbreviated_Internal"
                    iOrderBase = 11800000
            End Select
            ' Example: ExpandedDescription is the default, so its third group (iGroup 2) gets
            ' 11100000 − 1000000 + 2 = 10100002. The third group of BasicAbbreviated gets
            ' 11400002. iGroup follows the sorted DescrGroupInfo.
            If strPrintCode = strDefaultPrintCode Then
                iOrderBase = iOrderBase - 1000000
            End If
            DescGroup.Order = iOrderBase + iGroup

            ' Yields one sub description per window and subunit that has lines in this group.
            For iWin As Integer = 0 To WindowsList.Count - 1
                Dim strWindowIdentifier As String = WindowsList(iWin).VisualIndicator
                Dim SubUnitNames As New List(Of String)
                ' Subunit names are gathered across all windows for this group. A window that has
                ' no lines under one of those names produces empty text, and nothing is added for
                ' it.
                For iQA As Integer = 0 To QAInfo.Count - 1
                    If QAInfo(iQA).GroupName = strGroupName AndAlso Not SubUnitNames.Contains(QAInfo(iQA).SubUnitName) Then
                        SubUnitNames.Add(QAInfo(iQA).SubUnitName)
                    End If
                Next

                For iSub As Integer = 0 To SubUnitNames.Count - 1
                    Dim strSubUnitName As String = SubUnitNames(iSub)
                    Dim SubDesc As Object = New clsSubDescription
                    Dim strDesc As String = ""
                    For iQA As Integer = 0 To QAInfo.Count - 1
                        If QAInfo(iQA).WindowIdentifier = strWindowIdentifier And QAInfo(iQA).GroupName = strGroupName And QAInfo(iQA).SubUnitName = strSubUnitName Then
                            ' Lines are joined with ", ": the answer alone when there is no
                            ' question text, otherwise "question = answer". Example: "Brass
                            ' Handle" and "Width = 36" give "Brass Handle, Width = 36".
                            If QAInfo(iQA).QuestionText = "" And QAInfo(iQA).AnswerText = "" Then
                                'nothing to show
                            ElseIf QAInfo(iQA).QuestionText = "" Then
                                If strDesc <> "" Then
                                    strDesc = strDesc & ", "
                                End If
                                strDesc = strDesc & QAInfo(iQA).AnswerText
                            Else
                                If strDesc <> "" Then
                                    strDesc = strDesc & ", "
                                End If
                                strDesc = strDesc & QAInfo(iQA).QuestionText & " = " & QAInfo(iQA).AnswerText
                            End If
                        End If
                    Next

                    If strDesc <> "" Then
                        SubDesc.Desc = strDesc
                        ' A trailing "Glass" is dropped from the label. "Glass" becomes "", so the
                        ' ID is just "A". "Glass 2" does not end with "Glass", so it stays and
                        ' gives "A Glass 2".
                        If strSubUnitName.EndsWith("Glass") Then
                            strSubUnitName = strSubUnitName.Remove(strSubUnitName.Length - 5)
                            strSubUnitName = strSubUnitName.Trim()
                        End If
                        Dim strSpace As String = ""
                        If strSubUnitName <> "" Then
                            strSpace = " "
                        End If
                        SubDesc.ID = strWindowIdentifier & strSpace & strSubUnitName
                        SubDesc.Unique_IDs = strWindowIdentifier & strSpace & strSubUnitName
                        DescGroup.SubDescList.Add(SubDesc)
                    End If
                Next
            Next

            ' Each group passes through duplicate removal and formatting before it is added, in
            ' sorted group order.
            DescGroup = Desc_RemoveDuplicates(SourceCommon, DescriptionClass, DescGroup)
            DescGroup = Desc_FormatGroupDescription(SourceCommon, DescriptionClass, DescGroup)
            DescGroupList.Add(DescGroup)
        Next

    End Sub

End Class
