Imports System.Text
Imports WeltaRia.PKLibrary.Milenix_Constants
Imports WeltaRia.PKLibrary.VSAGlassConsts

Partial Public Class Description
    Inherits NonCS_Description

#Region "Build_QAList Routines"

    ''' <summary>
    ''' Adds one QA entry for each visible question of oWindow into QADictionary. The outer key is
    ''' ID1 and the inner key is "&lt;root VisualIndicator&gt;{}&lt;SubUnitName&gt;". Each inner
    ''' list can hold several entries, so a repeated answer on the same sub unit is kept rather than
    ''' dropped.
    ''' </summary>
    Private Sub DescBuild_QAList_BuildQAInfo(ByVal oCommon As AVSACommon, ByVal oWindow As AWindow, ByVal oQList As QuestionList, _
                                             ByRef QADictionary As Dictionary(Of String, Dictionary(Of String, List(Of clsDescrQAInfoMilenix))), _
                                             ByVal iWindow As Integer, ByVal strPrintCode As String)
        'Build the basic QA array from a question/answer list...
        If Not oQList Is Nothing AndAlso oQList.Count > 0 Then
            ' ** DX-388 - multiple glass units need a count.
            ' ** Get the parent for all the windows
            Dim oCurrentProduct As WeltaRia.Window = oWindow
            ' Walk up to the topmost parent so every sub unit is tagged with the root product's
            ' VisualIndicator.
            While Not oCurrentProduct.ParentWindow Is Nothing
                oCurrentProduct = oCurrentProduct.ParentWindow
            End While
            ' The default count is 0
            Dim iGlassCount As Integer = 0
            ' The count is this window's 1-based position among the root's Glass sub units, and it
            ' is set only when there are two or more. A lone glass unit keeps 0 and stays plain
            ' "Glass". For example, the third of three becomes "Glass 3".
            If oWindow.SubUnitName = "Glass" Then
                If (FindSubUnits(oCurrentProduct, "Glass").Count > 1) Then
                    For Each oGlassUnit As WeltaRia.Window In FindSubUnits(oCurrentProduct, "Glass")
                        iGlassCount += 1
                        If oWindow Is oGlassUnit Then Exit For
                    Next
                End If
            End If
            For Each oQuestion As WeltaRia.Question In oQList
                If oQuestion.Visible Then
                    Dim oNewQAInfo As New clsDescrQAInfoMilenix
                    oNewQAInfo.Question = oQuestion
                    oNewQAInfo.WindowIdentifier = oCurrentProduct.VisualIndicator
                    oNewQAInfo.SubUnitName = oWindow.SubUnitName
                    If oNewQAInfo.SubUnitName = "Glass" AndAlso iGlassCount > 0 Then
                        oNewQAInfo.SubUnitName &= " " & iGlassCount
                    End If
                    ' ID1 is the answer ID when an answer is chosen and the question ID otherwise,
                    ' so unanswered questions still get a key.
                    If Not oQuestion.CurrentAnswer Is Nothing Then
                        oNewQAInfo.ID1 = oQuestion.CurrentAnswer.ID.ToString
                    Else
                        oNewQAInfo.ID1 = oQuestion.QuestionID.ToString
                    End If
                    oNewQAInfo.QuestionText = oQuestion.DisplayName
                    Select Case oQuestion.QuestionType
                        Case QuestionTypes.pvtDropdown, QuestionTypes.pvtDropdownNoDefault
                            If oQuestion.CurrentAnswer IsNot Nothing Then oNewQAInfo.AnswerText = oQuestion.CurrentAnswer.DisplayName
                        Case QuestionTypes.pvtString
                            oNewQAInfo.AnswerText = oQuestion.CurrentStringValue
                        Case QuestionTypes.pvtNumeric
                            ' A numeric value of -1 counts as unset and leaves AnswerText
                            ' untouched.
                            If oQuestion.CurrentFloatValue <> -1 Then
                                oNewQAInfo.AnswerText = oQuestion.CurrentFloatValue
                            End If
                    End Select
                    Dim id1 As String = oNewQAInfo.ID1
                    Dim subUnitNameTop = String.Concat(oNewQAInfo.WindowIdentifier, "{}", oNewQAInfo.SubUnitName)
                    If Not QADictionary.ContainsKey(id1) Then QADictionary.Add(id1, New Dictionary(Of String, List(Of clsDescrQAInfoMilenix)))
                    If Not QADictionary(id1).ContainsKey(subUnitNameTop) Then QADictionary(id1).Add(subUnitNameTop, New List(Of clsDescrQAInfoMilenix))
                    QADictionary(id1)(subUnitNameTop).Add(oNewQAInfo)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the distinct paragraph rule rows whose attributes match the given IDs. It returns
    ''' Nothing when no table came back, which includes an empty GUIDList, since then no query runs.
    ''' </summary>
    Private Function DescBuild_QAList_GetQADataTable(ByVal GUIDList As List(Of String), ByVal MatchType As DescriptionMatchType) As DataTable
        Dim strVersion As String = "313"
        Dim iStartingList As Integer = 0
        Dim iCurrentElements As Integer = 0
        Dim iMaxListSize As Integer = 500
        Dim sbQueryString As StringBuilder
        'Since we are dealing with a GUID here...
        'We need to query an attribute table with a matching attribute combo
        Dim dictAttribQueries As New Dictionary(Of Integer, String)
        sbQueryString = New StringBuilder
        'Create the basic skip criteria and add the selected criteria to the set of Question elements we need to build
        Dim skipCriteria As String = "'', '-'"
        For Each sQAID As String In GUIDList
            'Verify that the additional string buffer doesn't overflow the max buffer of the data layer
            'First create a comma if we already have something to add
            If sbQueryString.Length > 0 Then sbQueryString.Append(",")
            ' Each ID becomes a quoted SQL literal, with any embedded single quotes doubled.
            sbQueryString.Append(String.Format("'{0}'", Replace(sQAID, "'", "''")))
            iCurrentElements += 1
            ' IDs are split into IN lists of at most 500. For example, 1200 IDs give lists of 500,
            ' 500 and 200 under keys 0, 1 and 2. With exactly 1000, the builder is empty at the
            ' end and no third list is added.
            If iCurrentElements = iMaxListSize Then
                dictAttribQueries(iStartingList) = sbQueryString.ToString
                sbQueryString = New StringBuilder
                iStartingList += 1
                iCurrentElements = 0
            End If
        Next
        'grab the final piece of the puzzle
        If sbQueryString.ToString <> "" Then dictAttribQueries(iStartingList) = sbQueryString.ToString
        'Now execute the result(s) and build the final result list
        Dim oDataLayer As New PKDataAccess(Me.LibraryObject)
        Dim dsTR As DataSet = New DataSet
        For Each sQuestionClause As String In dictAttribQueries.Values
            Dim strQuery As String = ""
            Select Case MatchType
                Case DescriptionMatchType.ThreeWay
                    'DX-1940 need an extra level of the OR parens around the IN 
                    If dictAttribQueries.Count > 1 Then
                        strQuery = String.Format("SELECT ID, Attr1, Attr2, Attr3, AttrValue, fldDesc FROM [Milenix_Attributes_ParagraphDescriptions] WHERE (Attr1 IN ({0}) OR Attr2 IN ({1}) OR Attr3 IN ({2})) AND Attr2 NOT IN ({3}) AND Attr3 NOT IN ({3})", sQuestionClause, sQuestionClause, sQuestionClause, skipCriteria)
                    Else
                        strQuery = String.Format("SELECT ID, Attr1, Attr2, Attr3, AttrValue, fldDesc FROM [Milenix_Attributes_ParagraphDescriptions] WHERE (Attr1 IN ({0}) AND Attr2 IN ({1}) AND Attr3 IN ({2}))", sQuestionClause, sQuestionClause, sQuestionClause)
                    End If
                ' TwoWay only returns rules whose Attr3 is an unused slot.
                Case DescriptionMatchType.TwoWay
                    If dictAttribQueries.Count > 1 Then
                        strQuery = String.Format("SELECT ID, Attr1, Attr2, Attr3, AttrValue, fldDesc FROM [Milenix_Attributes_ParagraphDescriptions] WHERE (Attr1 IN ({0}) OR Attr2 IN ({1})) AND Attr3 IN ({2}) AND Attr2 NOT IN ({3})", sQuestionClause, sQuestionClause, skipCriteria, skipCriteria)
                    Else
                        strQuery = String.Format("SELECT ID, Attr1, Attr2, Attr3, AttrValue, fldDesc FROM [Milenix_Attributes_ParagraphDescriptions] WHERE (Attr1 IN ({0}) AND Attr2 IN ({1})) AND Attr3 IN ({2})", sQuestionClause, sQuestionClause, skipCriteria)
                    End If
                ' OneWay only returns rules whose Attr2 and Attr3 are both unused slots.
                Case DescriptionMatchType.OneWay
                    strQuery = String.Format("SELECT ID, Attr1, Attr2, Attr3, AttrValue, fldDesc FROM [Milenix_Attributes_ParagraphDescriptions] WHERE Attr1 IN ({0}) AND Attr2 IN ({1}) AND Attr3 IN ({2})", sQuestionClause, skipCriteria, skipCriteria)
            End Select
            Dim dsCurTR As DataSet
            ' Results are cached in the library object's PropertyBag, keyed by the full SQL text,
            ' so an identical batch is only queried once per bag.
            If Me.LibraryObject.PropertyBag IsNot Nothing AndAlso Me.LibraryObject.PropertyBag.ContainsKey(strQuery) Then
                dsCurTR = Me.LibraryObject.PropertyBag.Item(strQuery)
            Else
                dsCurTR = oDataLayer.ExecuteQuery(strQuery)
                If Me.LibraryObject.PropertyBag IsNot Nothing Then Me.LibraryObject.PropertyBag.Add(strQuery, dsCurTR)
            End If
            If dsTR Is Nothing Then
                dsTR = dsCurTR
            Else
                dsTR.Merge(dsCurTR)
            End If
        Next

        If dsTR.Tables.Count > 0 AndAlso Not dsTR.Tables(0) Is Nothing Then
            ' Merging several batches can repeat rows; ToTable(True) keeps only the distinct ones.
            Return dsTR.Tables(0).DefaultView.ToTable(True)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Applies one rule row to the matched QA entries. It decides whether and which text prints for
    ''' strPrintCode, adds a new entry to QAList when it does, and appends strMatchingRecord to
    ''' MatchingRecords of each non-null source entry.
    ''' </summary>
    Private Sub DescBuild_QAList_UpdateQAInfoFromTable(ByVal SourceCommon As AVSACommon, ByVal oWList As WindowList, ByVal oDR As DataRow, ByRef oQAInfo1 As clsDescrQAInfoMilenix, ByRef oQAInfo2 As clsDescrQAInfoMilenix, ByRef oQAInfo3 As clsDescrQAInfoMilenix, ByVal strPrintCode As String, ByVal strMatchingRecord As String, ByRef QAList As List(Of clsDescrQAInfoMilenix))

        ' ** Pull the answer text from the AspectQuestionAnswer portion of the description record

        Dim bPrintIt As Boolean = True

        Dim sAttributes() As String = Split(oDR.Item("AttrValue").ToString, "{}")
        ' AttrValue must split on "{}" into exactly six parts: group name, group ID, full
        ' question, print option, standard text and abbreviated text. Any other count adds
        ' nothing.
        If sAttributes.Length = 6 Then
            Dim attrGroupName As String = sAttributes.GetValue(0)
            Dim attrGroupID As String = sAttributes.GetValue(1)
            Dim fullDescrQuestion As String = sAttributes.GetValue(2)
            Dim sPrintOption As String = sAttributes.GetValue(3)
            Dim sPrintable1 As String = sAttributes.GetValue(4)
            Dim sPrintable2 As String = sAttributes.GetValue(5)
            Dim dtKey As String = oDR.Item("fldDesc").ToString

            'First check to see whether the window(s) we are processing match the window identifier of the description terms...
            'If they don't we are probably dealing with a globally applied answer not using parenthetical parameters
            For Each owin As WeltaRia.AWindow In oWList
                ' Only the first window whose VisualIndicator matches the entry is used. If none
                ' matches, the print option from the row is used as is.
                If owin.VisualIndicator = oQAInfo1.WindowIdentifier Then
                    'This function will modify the print option if necessary...
                    Dim bPartialRecord As Boolean = False
                    DescBuild_ModifyPrintableFromAttributes(SourceCommon, owin, strPrintCode, sPrintOption, dtKey, bPartialRecord)
                    ' When the common has no windows, the rule prints only if an Additional Line
                    ' Item attribute matched. With windows it always goes on.
                    If Not (SourceCommon.Windows.Count = 0 And Not bPartialRecord) Then Exit For
                    bPrintIt = False
                    Exit For
                End If
            Next

            If bPrintIt Then
                'Now we need to return the text to print from this attribute string...
                'Printable(2) = JLD Only version; Printable(1) = standard version
                'PrintOption: None, Basic, Expanded, All
                'cutBack.text = JLD version, header="Abbreviated", Not internal

                'Default to the standard version, check to see if this needs to be replace by the abbreviated version
                Dim sText As String = ""
                ' ALL prints in every mode, while BASIC and EXPANDED print only when the print
                ' code names that mode. An "Abbreviated" print code takes the second text.
                If sPrintOption = "ALL" Or (strPrintCode.Contains("Basic") And sPrintOption = "BASIC") Or (strPrintCode.Contains("Expanded") And sPrintOption = "EXPANDED") Then
                    If strPrintCode.Contains("Abbreviated") Then
                        sText = sPrintable2
                    Else
                        sText = sPrintable1
                    End If

                    'DX-3632 - A blank text only prints for a single string or numeric question.
                    If sText = "" Then
                        ' A blank text stops here for rules over two or three attributes and for
                        ' single dropdown questions. Only a single string or numeric question goes
                        ' on with a blank label.
                        If oQAInfo2 IsNot Nothing OrElse oQAInfo3 IsNot Nothing Then
                            'Block cases where the rule uses attributes
                            Exit Sub
                        Else
                            Select Case oQAInfo1.Question.QuestionType
                                Case QuestionTypes.pvtString, QuestionTypes.pvtNumeric
                                    'Don't print the descrquestion
                                Case Else
                                    Exit Sub
                            End Select
                        End If
                    End If

                ElseIf sPrintOption <> "NONE" Then
                    ' Any option other than NONE that is outside the current mode skips both the
                    ' new entry and the MatchingRecords update.
                    bPrintIt = False
                End If

                If bPrintIt Then

                    ' ** sprintOption = 'ALL' --> ?qA($$qa#)$$
                    If sPrintOption <> "NONE" Then

                        Dim oNewQAInfo As New clsDescrQAInfoMilenix
                        'We don't need to update anything in the information other than the text itself
                        'Leave the existing answerText in place...
                        'If it is No or None or similar it needs to pass without radicalising the text...
                        oNewQAInfo.GroupName = attrGroupID
                        oNewQAInfo.QASequence = fullDescrQuestion
                        oNewQAInfo.ID1 = strMatchingRecord
                        oNewQAInfo.WindowIdentifier = oQAInfo1.WindowIdentifier
                        oNewQAInfo.SubUnitName = oQAInfo1.SubUnitName
                        ' For a single question, a dropdown gets the rule text as its answer.
                        ' String and numeric questions keep the user's answer and take the rule
                        ' text as the label. Other question types get neither text.
                        If oQAInfo2 Is Nothing AndAlso oQAInfo3 Is Nothing Then
                            'Also ensure that the question is a string or numeric value...
                            Select Case oQAInfo1.Question.QuestionType
                                Case QuestionTypes.pvtDropdown, QuestionTypes.pvtDropdownNoDefault
                                    oNewQAInfo.AnswerText = sText
                                Case QuestionTypes.pvtString
                                    oNewQAInfo.QuestionText = sText
                                    oNewQAInfo.AnswerText = oQAInfo1.AnswerText
                                Case QuestionTypes.pvtNumeric
                                    oNewQAInfo.QuestionText = sText
                                    oNewQAInfo.AnswerText = oQAInfo1.AnswerText
                            End Select
                        Else
                            oNewQAInfo.AnswerText = sText
                        End If

                        'for the original VSA, there are dates and counts for which question/answers were used for this description
                        'We do not need to track this in PK...
                        QAList.Add(oNewQAInfo)

                    End If

                    ' ** sprintOption = 'NONE' do not print
                    If oQAInfo1 IsNot Nothing Then
                        ' A NONE option also reaches this point, so the record is logged as
                        ' matched even though no text was added. MatchingRecords is a
                        ' "{}"-separated list.
                        If oQAInfo1.MatchingRecords <> "" Then oQAInfo1.MatchingRecords &= "{}"
                        oQAInfo1.MatchingRecords &= strMatchingRecord
                    End If
                    If oQAInfo2 IsNot Nothing Then
                        If oQAInfo2.MatchingRecords <> "" Then oQAInfo2.MatchingRecords &= "{}"
                        oQAInfo2.MatchingRecords &= strMatchingRecord
                    End If
                    If oQAInfo3 IsNot Nothing Then
                        If oQAInfo3.MatchingRecords <> "" Then oQAInfo3.MatchingRecords &= "{}"
                        oQAInfo3.MatchingRecords &= strMatchingRecord
                    End If

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Adjusts strPrintable, the print option, from the "Name=Value" attributes in
    ''' strPrintableAttributes. bAdditionalLineItemMatches is reset first and set only when an
    ''' Additional Line Item attribute decides the option. A Nothing window leaves strPrintable
    ''' unchanged.
    ''' </summary>
    Private Sub DescBuild_ModifyPrintableFromAttributes(ByVal oCommon As AVSACommon, ByVal oWindow As AWindow, ByRef strPrintCode As String, ByRef strPrintable As String, ByRef strPrintableAttributes As String, Optional ByRef bAdditionalLineItemMatches As Boolean = False)
        '3/8/2011 DX-1403
        bAdditionalLineItemMatches = False
        ' ** Exit immediately if given Nothing
        If oWindow Is Nothing Then Exit Sub

        ' ** Retrieve the parent window
        Dim oCurrentProduct As WeltaRia.Window = oWindow
        While Not oCurrentProduct.ParentWindow Is Nothing
            oCurrentProduct = oCurrentProduct.ParentWindow
        End While

        If strPrintableAttributes <> "" Then
            ' ** 1:30:2011 - DX-1403 - to support internal folk fixes, wit: if FIs set the internal fix flag to true, and the description
            ' ** code is called with external print code, don't print it.
            If strPrintableAttributes.Contains("Internal=TRUE") And Not strPrintCode.Contains("Internal") Then
                ' An Internal=TRUE attribute suppresses the paragraph for any print code that
                ' lacks "Internal".
                strPrintable = "NONE"
            Else
                ' ** Modify the printable based on the attributes assigned to the description
                ' ** Many attributes can be assigned to a single paragraph, but will also carry the Windows.DisplayName associated with the attributes
                ' ** Builds a dictionary of windowname:attribute:value = matchnames:attrgroupname(s):attrvalue(s)
                Dim dictMatchingAttributes As New Dictionary(Of String, Dictionary(Of String, String))
                ' Builds group name -> (attribute name -> value). Entries without exactly one "="
                ' are ignored, and for a repeated attribute name the first value wins.
                Dim sAttributes() As String = Split(strPrintableAttributes, "{}")
                For Each sAttribute As String In sAttributes
                    Dim sAttributePair() As String = Split(sAttribute, "=")
                    If sAttributePair.Length = 2 Then
                        Dim strAttributeGroupName As String = PK_LookupAttribute(oCurrentProduct, "361", sAttributePair(0), "-", "-")
                        If Not dictMatchingAttributes.ContainsKey(strAttributeGroupName) Then dictMatchingAttributes.Add(strAttributeGroupName, New Dictionary(Of String, String))
                        If Not dictMatchingAttributes(strAttributeGroupName).ContainsKey(sAttributePair(0)) Then dictMatchingAttributes(strAttributeGroupName).Add(sAttributePair(0), sAttributePair(1))
                    End If
                Next
                ' ** We must function differently on the case where we have windows than we do when we lack windows
                If oCommon.Windows.Count = 0 Then
                    'DX-2540 unsellable
                    'Special case: If the rule looks for a matchonname for a paragraph with GroupName Addition line Item and Match Rule of Any
                    'then match the printable to the productcode instead

                    Dim bPrintableCriteriaMet As Boolean = False
                    If dictMatchingAttributes.ContainsKey("Additional Line Item") Then
                        Dim strLineItemName As String = DescBuild_ReturnAdditionalLineItem_WildcardLookup(oCommon.ProductCode)
                        'now, strip what we create similar to what we do in the lookup.....
                        strLineItemName = Replace(strLineItemName, " with ", " With ")
                        strLineItemName = Replace(strLineItemName, " ", String.Empty)
                        strLineItemName = Replace(strLineItemName, "/", String.Empty)
                        strLineItemName = Replace(strLineItemName, "\", String.Empty)
                        strLineItemName = Replace(strLineItemName, "-", String.Empty)
                        strLineItemName = Replace(strLineItemName, "&", String.Empty)
                        strLineItemName = Replace(strLineItemName, "(", String.Empty)
                        strLineItemName = Replace(strLineItemName, ")", String.Empty)
                        strLineItemName = Replace(strLineItemName, "*", String.Empty)

                        If dictMatchingAttributes("Additional Line Item").ContainsKey(strLineItemName) Then
                            strPrintable = dictMatchingAttributes("Additional Line Item").Item(strLineItemName)
                            bPrintableCriteriaMet = True
                            bAdditionalLineItemMatches = True
                        End If
                    End If
                    'FIs don't have windows, so blank them out
                    If Not bPrintableCriteriaMet Then strPrintable = "NONE"
                Else
                    ' ** We have windows, so we need to pull the information from the Unit Type, and Series Name
                    Dim bPrintableCriteriaMet As Boolean = False
                    'First try to find matching series name...
                    If dictMatchingAttributes.ContainsKey("Series") Then
                        'Now clean this name to match how it stores into the description retrieval system....
                        Dim strSeriesName As String = oCurrentProduct.SeriesName
                        ' For example, "Ultra Series" becomes "Ultra" and "VistaLuxe Collection"
                        ' becomes "VistaLuxe".
                        strSeriesName = Replace(strSeriesName, " Series", "")
                        strSeriesName = Replace(strSeriesName, " Collection", "")

                        If dictMatchingAttributes("Series").ContainsKey(strSeriesName) Then
                            strPrintable = dictMatchingAttributes("Series").Item(strSeriesName)
                            bPrintableCriteriaMet = True
                        End If
                    End If


                    'Then try to use the Unit Type if there is no Series Name criteria or it fails to match
                    If Not bPrintableCriteriaMet Then
                        ' Unit Type is tried only when there is no Series attribute or it did not
                        ' match. If neither matches, strPrintable keeps its incoming value, unlike
                        ' the no-window case, which forces NONE.
                        If dictMatchingAttributes.ContainsKey("Unit Type") Then
                            'First get the unit type
                            Dim UnitTypeString As String = ""
                            ' Field service products are matched on the "Replacement Item" answer
                            ' instead of "Unit Type".
                            If CC_IsFieldService(oCurrentProduct) Then
                                UnitTypeString = CommonConstants.GetQuestionCurrentBackEndValue(oCurrentProduct, "Unit", "Replacement Item", True, "")
                            Else
                                UnitTypeString = CommonConstants.GetQuestionCurrentBackEndValue(oCurrentProduct, "Unit", "Unit Type", True, "")
                            End If
                            If UnitTypeString <> "" Then
                                'Now clean this value to match the database load values.....
                                UnitTypeString = Replace(UnitTypeString, " ", "")
                                UnitTypeString = Replace(UnitTypeString, "/", "")
                                UnitTypeString = Replace(UnitTypeString, ",", String.Empty)
                                If dictMatchingAttributes("Unit Type").ContainsKey(UnitTypeString) Then
                                    strPrintable = dictMatchingAttributes("Unit Type").Item(UnitTypeString)
                                End If
                            End If

                        End If
                    End If
                End If
            End If
        ElseIf oCommon.Windows.Count = 0 Then
            ' With no attributes and no windows nothing can match, so the paragraph is hidden.
            ' With windows and no attributes the option stays as given.
            strPrintable = "NONE"
        End If
    End Sub

    ''' <summary>
    ''' Adds fixed notes for the root product: display discount, primed sash edges, white oak
    ''' threshold, stops and cladding check. Each note is added only when oWindow is the root
    ''' itself. oWindow must not be Nothing, since it is dereferenced at once.
    ''' </summary>
    Private Sub DescBuild_QAList_BuildQAInfo_Misc(ByVal oCommon As AVSACommon, ByVal oWindow As AWindow, ByRef QAList As List(Of clsDescrQAInfoMilenix), ByVal iWindow As Integer, ByVal strPrintCode As String)
        'Build the basic QA array from hardcoded information...
        Dim iQuestionID As Integer

        ' ** Retrieve the parent for this window
        Dim oCurrentProduct As WeltaRia.Window = oWindow
        While Not oCurrentProduct.ParentWindow Is Nothing
            oCurrentProduct = oCurrentProduct.ParentWindow
        End While

        ' ** Pull Unit Type (if any) for all windows
        Dim UnitTypeString As String = ""
        ' Only one of UnitTypeString and strAddLineItem is filled. With no windows UnitTypeString
        ' stays blank, so among the notes below only the white oak threshold can apply, through a
        ' "Frame" line item.
        Dim strAddLineItem As String = ""
        ' ** Normal unit type lookup case
        If oCommon.Windows.Count > 0 Then
            ' ** Note, use oCurrentProduct
            UnitTypeString = DescBuild_ReturnUnitType(oCurrentProduct)
        Else
            ' ** Additional Line Item case
            strAddLineItem = DescBuild_ReturnAdditionalLineItem_WildcardLookup(oCommon.ProductCode)
        End If

        ' ** DX-388 - multiple glass units need a count.  
        ' The default count is 0
        Dim iGlassCount As Integer = 0
        ' Same numbering as in the question list, so these notes land under the same "Glass n"
        ' name.
        If oWindow.SubUnitName = "Glass" Then
            If (FindSubUnits(oCurrentProduct, "Glass").Count > 1) Then
                For Each oGlassUnit As WeltaRia.Window In FindSubUnits(oCurrentProduct, "Glass")
                    iGlassCount += 1
                    If oWindow Is oGlassUnit Then Exit For
                Next
            End If
        End If

        'Then Build the pseudo-QA Structure for the data.....
        'The WindowIdentifier, SubUnitName, and question/answer texts come from the retrieved question/answer list.
        'If not there, then we may need to build the appropriate information here as this information is hard coded in many places....

        Dim strWindowIdentifier As String = oCurrentProduct.VisualIndicator
        Dim strSubUnitName As String = oWindow.SubUnitName
        If strSubUnitName = "Glass" AndAlso iGlassCount > 0 Then
            strSubUnitName &= " " & iGlassCount
        End If
        '1. If we have a window with a Display subunit...
        '   i.  Get WindowIdentifier (visual indicator), SubUnitName()
        '   ii. Subsequent filters are done by the DescBuild() routine.....
        '   iii. Then create a QAInfo object and add it to our results....
        iQuestionID = 9000

        ' The ID is bumped before every note whether or not that note is added, so each note keeps
        ' a fixed ID: 9001 display, 9002 sash edges, 9003 threshold, 9004 stops, 9005 cladding.
        ' Inserting a note between others shifts the later IDs.
        iQuestionID += 1
        If oWindow Is oCurrentProduct AndAlso CC_IsDisplayUnit(oWindow) Then
            Dim vsaNewBasicQAInfo As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(strWindowIdentifier, strSubUnitName, "Display", iQuestionID)
            vsaNewBasicQAInfo.AnswerText = "Specially Discounted"
            ' Abbreviated print codes get a shorter upper-case text, and the same pattern repeats
            ' for each note below.
            If strPrintCode.Contains("Abbreviated") Then
                vsaNewBasicQAInfo.AnswerText = "SPECIAL DISCOUNT"
            End If
            QAList.Add(vsaNewBasicQAInfo)
        End If

        iQuestionID += 1
        If oWindow Is oCurrentProduct AndAlso CC_PrimedCSSashEdges(oWindow) Then
            If UnitTypeString = "Complete Unit" Or UnitTypeString = "Sash Only" Then
                Dim vsaNewBasicQAInfo As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(strWindowIdentifier, strSubUnitName, "Species-Finish-Color", iQuestionID)
                vsaNewBasicQAInfo.AnswerText = "Primed Latex Stationary Sash Edges"
                If strPrintCode.Contains("Abbreviated") Then
                    vsaNewBasicQAInfo.AnswerText = "PRM LATEX STAT SASH EDGES"
                End If
                QAList.Add(vsaNewBasicQAInfo)
            End If
        End If

        iQuestionID += 1
        If oWindow Is oCurrentProduct AndAlso CC_WhiteOakThreshold(oWindow) Then
            If UnitTypeString = "Complete Unit" Or UnitTypeString = "Frame Only" Or strAddLineItem = "Frame" Then
                Dim vsaNewBasicQAInfo As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(strWindowIdentifier, strSubUnitName, "Species-Finish-Color", iQuestionID)
                vsaNewBasicQAInfo.AnswerText = "White Oak Threshold"
                If strPrintCode.Contains("Abbreviated") Then
                    vsaNewBasicQAInfo.AnswerText = "WHT OAK THRESHOLD"
                End If
                QAList.Add(vsaNewBasicQAInfo)
            End If
        End If

        iQuestionID += 1
        If oWindow Is oCurrentProduct AndAlso ((oWindow.SeriesName = "VistaLuxe Collection") And (CC_IsCasement(oWindow) Or CC_IsAwning(oWindow))) Then
            If UnitTypeString = "Sash Only" Then
                'Vintage within termination dates
                Dim strStopsSashOnly1 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True, "")
                Dim strStopsSashOnly2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
                ' Stops apply only to the two listed vintages with hinging "S".
                If (strStopsSashOnly1 = "Pre-#315" Or strStopsSashOnly1 = "Pre-#614") And strStopsSashOnly2 = "S" Then
                    Dim vsaNewBasicQAInfo As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(strWindowIdentifier, strSubUnitName, "Unit", iQuestionID)
                    vsaNewBasicQAInfo.AnswerText = "With Stops"
                    If strPrintCode.Contains("Abbreviated") Then
                        vsaNewBasicQAInfo.AnswerText = "W/ STOPS"
                    End If
                    QAList.Add(vsaNewBasicQAInfo)
                End If
            End If
        End If

        iQuestionID += 1
        If oWindow Is oCurrentProduct AndAlso (oWindow.SeriesName = "Ultra Series" And CC_IsCasementProduct(oWindow) And Not CC_IsRadiusHead(oWindow)) Then
            If UnitTypeString = "Sash Only" Then
                'Vintage within termination dates
                Dim vintageString As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Year Produced", True, "")
                ' A non-numeric year adds nothing, and the range 1990 to 2006 is inclusive. CInt
                ' rounds, so "2006.4" still passes.
                If IsNumeric(vintageString) AndAlso (CInt(vintageString) >= 1990 And CInt(vintageString) <= 2006) Then
                    Dim vsaNewBasicQAInfo As clsDescrQAInfoMilenix = DescBuild_QAList_BuildQAInfo_NewQAInfo(strWindowIdentifier, strSubUnitName, "Unit", iQuestionID)
                    vsaNewBasicQAInfo.AnswerText = "Verify Roll Form or Extruded Cladding"
                    If strPrintCode.Contains("Abbreviated") Then
                        vsaNewBasicQAInfo.AnswerText = "VERIFY CLAD"
                    End If
                    QAList.Add(vsaNewBasicQAInfo)
                End If
            End If
        End If

    End Sub

#End Region

End Class
