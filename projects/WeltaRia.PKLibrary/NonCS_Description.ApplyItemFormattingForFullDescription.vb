' Applies formatting settings stored as attribute records to the items of a description's
' sections, ahead of building the full description text. Each record names a section in Attr1, a
' command in Attr2 and a target in Attr3, and carries the setting in AttrValue. Five grille and
' mull commands are handled first by dedicated helpers, four of them through FormatItem, which
' only rewrites the value display of items whose ValueID equals Attr3. Any other command reads
' Attr3 as "question" or "question:valueID", finds the items with that name and sets one display
' property on each. Records with an unknown section or an unrecognised command change nothing.
Imports System.Web
Imports WeltaRia.ClassLibrary
Imports WeltaRia.DataAccessInterface
Imports WeltaRia.CommonLibrary

Partial Public Class NonCS_Description
    Inherits WeltaRia.VSAPKLibrary

    Private Sub ApplyItemFormattingForFullDescription(ByVal SourceDescription As Description)
        ' Records are applied in table order, so when two records set the same property on the
        ' same item, the later one wins.
        For Each NextAttribute As PKDataAccess.AttributeRecord In SourceDescription.ItemTable
            Dim FoundCommand As Boolean = False
            ' Attr2 is uppercased before matching, so it matches the upper-case literal cases
            ' below whatever its original casing.
            Dim AttrName As String = NextAttribute.Attr2.ToUpper()
            Dim AttrValue As String = NextAttribute.AttrValue

            ' If Attr1 names no section in this description, the whole record is skipped.
            Dim NextSection As DescriptionSection = SourceDescription.Sections.GetSectionByName(NextAttribute.Attr1)
            If (Not NextSection Is Nothing) Then
                Dim ItemArray As List(Of DescriptionItem)
                Dim AttrQuestion As String
                Dim AttrSubItems As String() = Nothing
                Dim AttrSubItemValueID As String

                Select Case AttrName
                    ' FoundCommand marks the dedicated commands so they do not also fall into the
                    ' generic branch below, where Attr3 would be read as a question name instead
                    ' of a value ID.
                    Case TABLE_ITEM_COMMAND_GRILLE_APP_NAME
                        FoundCommand = True
                        FormatItem(NextSection, "GrilleApp", NextAttribute.Attr3, AttrValue)
                    Case TABLE_ITEM_COMMAND_GRILLE_PATTERN_NAME
                        FoundCommand = True
                        FormatItem(NextSection, "GrillePattern", NextAttribute.Attr3, AttrValue)
                    Case TABLE_ITEM_COMMAND_MULL_TYPES
                        FoundCommand = True
                        FormatItem(NextSection, ITEM_KEY_MULL_TYPE, NextAttribute.Attr3, AttrValue)
                    Case TABLE_ITEM_COMMAND_MULL_ANSWER_NAME
                        FoundCommand = True
                        FormatSectionItem(NextSection, ITEM_KEY_MULL_VALUE, NextAttribute.Attr3, NextAttribute.AttrValue)
                    Case TABLE_ITEM_COMMAND_MULL_OPTION_DISPLAY
                        FoundCommand = True
                        FormatItem(NextSection, ITEM_KEY_MULL_OPTION, NextAttribute.Attr3, AttrValue)
                End Select

                If (FoundCommand = False) Then
                    AttrSubItemValueID = String.Empty
                    AttrQuestion = String.Empty
                    ' Empty parts are dropped. "Width:12" gives question "Width" and value ID
                    ' "12", and "Width" gives the question alone. An Attr3 of three or more parts,
                    ' such as "A:B:C", leaves both values empty, so the lookup below runs with an
                    ' empty name.
                    AttrSubItems = NextAttribute.Attr3.Split(New String() {":"}, StringSplitOptions.RemoveEmptyEntries)
                    If (AttrSubItems.Length = 1) Then
                        AttrQuestion = AttrSubItems(0)
                    ElseIf (AttrSubItems.Length = 2) Then
                        AttrQuestion = AttrSubItems(0)
                        AttrSubItemValueID = AttrSubItems(1)
                    End If
                    ItemArray = NextSection.Segments.GetItemsByName(AttrQuestion)

                    ' Every item with the matching name receives the same setting. Only the two
                    ' answer-display commands below also filter on the value ID.
                    For Each NextItem As DescriptionItem In ItemArray
                        Select Case AttrName
                            Case "DISPLAYFORMAT"
                                ' Values other than the three recognised formats leave DisplayType
                                ' unchanged. The same applies to the TRUE/FALSE switches further
                                ' down.
                                Select Case AttrValue.ToUpper()
                                    Case DISPLAY_FORMAT_KEY_AND_VALUE
                                        NextItem.DisplayType = ItemDisplayType.KeyAndValue
                                    Case DISPLAY_FORMAT_KEY_ONLY
                                        NextItem.DisplayType = ItemDisplayType.KeyOnly
                                    Case DISPLAY_FORMAT_VALUE_ONLY
                                        NextItem.DisplayType = ItemDisplayType.ValueOnly
                                End Select
                            Case "DELIMITER"
                                NextItem.Delimeter = AttrValue
                            Case TABLE_ITEM_COMMAND_ITEM_VISIBLE
                                Select Case AttrValue.ToUpper()
                                    Case "TRUE"
                                        NextItem.Visible = True
                                    Case "FALSE"
                                        NextItem.Visible = False
                                End Select
                            ' These three command names are aliases that all set the key text.
                            Case "DIMENSIONNAME", "QUESTIONNAME", TABLE_ITEM_COMMAND_ITEM_KEY_DISPLAY
                                NextItem.KeyDisplay = AttrValue

                            Case "DIMENSIONANSWERNAME", "QUESTIONANSWERNAME", TABLE_ITEM_COMMAND_ITEM_VALUE_DISPLAY
                                ' If the subitemvalueid does not match, then we need to skip it 
                                ' but unless we specified the specific one, it will always match
                                If (AttrSubItemValueID.Length > 0 AndAlso Not NextItem.ValueID = AttrSubItemValueID) Then
                                    ' Continue For moves on to the next item of the inner loop, so
                                    ' only items whose ValueID matches are relabelled.
                                    Continue For
                                End If
                                NextItem.ValueDisplay = AttrValue

                            Case "DIMENSIONANSWERDISPLAY", TABLE_ITEM_COMMAND_QUESTION_ANSWER_DISPLAY, TABLE_ITEM_COMMAND_ITEM_KEY_AND_VALUE_DISPLAY
                                Dim QADisplaySplit As String()
                                Dim QADisplayName As String
                                Dim QADisplayAnswer As String
                                ' If the subitemvalueid does not match, then we need to skip it 
                                ' but unless we specified the specific one, it will always match
                                If (AttrSubItemValueID.Length > 0 AndAlso Not NextItem.ValueID = AttrSubItemValueID) Then
                                    Continue For
                                End If
                                ' "Size = Large" yields KeyDisplay "Size" and ValueDisplay "Large"
                                ' after trimming. A value with no "=", or with two or more (three
                                ' parts for "a=b=c"), is ignored.
                                QADisplaySplit = AttrValue.Split(New Char() {"="c})
                                If (QADisplaySplit.Length = 2) Then
                                    QADisplayName = QADisplaySplit(0)
                                    QADisplayAnswer = QADisplaySplit(1)
                                    NextItem.KeyDisplay = QADisplayName.Trim()
                                    NextItem.ValueDisplay = QADisplayAnswer.Trim()
                                End If
                            Case "ITEMPREFIX"
                                NextItem.ItemPrefix = AttrValue
                            Case "ITEMSUFFIX"
                                NextItem.ItemSuffix = AttrValue
                            Case TABLE_ITEM_COMMAND_QUESTION_ANSWER_PREFIX, TABLE_ITEM_COMMAND_ITEM_VALUE_PREFIX
                                NextItem.ValuePrefix = AttrValue
                            Case TABLE_ITEM_COMMAND_QUESTION_ANSWER_SUFFIX, TABLE_ITEM_COMMAND_ITEM_VALUE_SUFFIX
                                NextItem.ValueSuffix = AttrValue
                            Case TABLE_ITEM_COMMAND_ITEM_KEY_PREFIX, TABLE_ITEM_COMMAND_QUESTION_PREFIX
                                NextItem.KeyPrefix = AttrValue
                            Case TABLE_ITEM_COMMAND_ITEM_KEY_SUFFIX, TABLE_ITEM_COMMAND_QUESTION_SUFFIX
                                NextItem.KeySuffix = AttrValue
                            ' The meaning is inverted. TRUE hides blank answers by clearing
                            ' ShowBlankValue, and FALSE shows them.
                            Case TABLE_ITEM_COMMAND_IGNORE_BLANK_ANSWERS
                                Select Case AttrValue.ToUpper()
                                    Case "TRUE"
                                        NextItem.ShowBlankValue = False
                                    Case "FALSE"
                                        NextItem.ShowBlankValue = True
                                End Select
                            ' This setting can only force an item visible. FALSE or any other
                            ' value leaves Visible as an earlier record, such as the visible
                            ' command, left it.
                            Case TABLE_ITEM_COMMAND_IGNORE_QUESTION_VISIBILITY
                                If (AttrValue.ToUpper() = "TRUE") Then
                                    NextItem.Visible = True
                                End If
                            Case "ENDSLINE"
                                Select Case AttrValue.ToUpper()
                                    Case "TRUE"
                                        NextItem.EndOfLine = True
                                    Case "FALSE"
                                        NextItem.EndOfLine = False
                                End Select
                            Case "ROUNDVALUES"
                                Select Case AttrValue.ToUpper()
                                    Case "TRUE"
                                        NextItem.RoundValues = True
                                    Case "FALSE"
                                        NextItem.RoundValues = False
                                End Select
                            Case "REPORTASDECIMAL"
                                Select Case AttrValue.ToUpper()
                                    Case "TRUE"
                                        NextItem.ReportAsDecimal = True
                                    Case "FALSE"
                                        NextItem.ReportAsDecimal = False
                                End Select
                            Case "ROUNDINGTOLERANCE"
                                Dim NewTolerance As Single
                                ' Single.TryParse uses the current culture. A value that does not
                                ' parse leaves the existing tolerance untouched.
                                If (Single.TryParse(AttrValue, NewTolerance)) Then
                                    NextItem.RoundingTolerance = NewTolerance
                                End If
                            Case TABLE_ITEM_COMMAND_ITEM_ORDER
                                Dim NewOrder As Integer
                                ' A non-integer value is ignored and the item keeps its current
                                ' order.
                                If (Integer.TryParse(AttrValue, NewOrder)) Then
                                    NextItem.Order = NewOrder
                                End If
                        End Select
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets ValueDisplay only on items named ItemName whose ValueID equals ValueIDCheck. Unlike the
    ''' generic branch, an empty check value is not a wildcard: it only matches items whose ValueID
    ''' compares equal to it.
    ''' </summary>
    Private Sub FormatItem(ByVal Section As DescriptionSection, ByVal ItemName As String, ByVal ValueIDCheck As String, ByVal NewValueDisplay As String)
        Dim SectionItems As List(Of DescriptionItem) = Section.Segments.GetItemsByName(ItemName)
        For Each NextItem As DescriptionItem In SectionItems
            If (NextItem.ValueID = ValueIDCheck) Then
                NextItem.ValueDisplay = NewValueDisplay
            End If
        Next
    End Sub
End Class
