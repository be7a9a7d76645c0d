' Applies each record of a description's OverallTable as a formatting setting on the description,
' its sections, its segments or its items. Attr1 is checked first against description-level
' commands: delimiter, all end lines, line limit, duplicate removal, the size and operation
' delimiters, and operation display text. Any other record falls through to a second switch on
' Attr2, where Attr1 and/or Attr3 name the target section or the item lookup value. Records are
' applied in table order, so a later record for the same target overwrites an earlier one.
' Unrecognised commands, and flag values other than TRUE or FALSE in any casing, change nothing.
Option Strict Off
Option Explicit On

Imports System
Imports PK3
Imports PK1
Imports PKDataNew = WeltaRia.PKLibrary.PKDataAccess.DataAccess
Imports PKBASE = WeltaRia.PKLibrary.PKDataAccess.Base
Imports WeltaRia.PKLibrary.PKDataAccess
Imports DataAccessInterface

Partial Public Class NonCS_Description
  Inherits WeltaRia.VSAPKLibrary

#Region " Helper Methods   "

#Region "   Formatting Methods   "

    ''' <summary>
    ''' Mutates SourceDescription in place and returns nothing. Every target is found at the moment
    ''' its record is processed, so a section added by a NewLine record is only visible to records
    ''' that come after it in the table.
    ''' </summary>
    Private Sub ApplyFormattingForPartialDescription(ByVal SourceDescription As Description)

        ' Each record is handled on its own. Nothing is accumulated across records, so the only
        ' link between records is the state they leave on the description.
        For Each DescriptionFormatRecord As AttributeRecord In SourceDescription.OverallTable

            ' Cached once per record. Some branches below read AttrValue directly, which is the
            ' same text.
            Dim Value As String = DescriptionFormatRecord.AttrValue

            ' Attr1 is upper-cased before matching, so the literal cases accept any casing in the
            ' record. The constant cases match only if the constants are themselves upper-case.
            Select Case DescriptionFormatRecord.Attr1.ToUpper

                'Description Level format
                Case "DELIMITER"
                    ' Attr1 = "DELIMITER" is always handled here at description level. The
                    ' item-level DELIMITER further down needs Attr2 = "DELIMITER" with Attr1 set
                    ' to something other than a first-level command. The value is stored verbatim,
                    ' untrimmed.
                    SourceDescription.SectionDelimeter = Value

                Case "ALLENDLINES"
                    ' Only TRUE or FALSE change the flag. Any other text leaves the previous
                    ' AllEndLines setting in place.
                    Select Case Value.ToUpper
                        Case "TRUE"
                            SourceDescription.AllEndLines = True
                        Case "FALSE"
                            SourceDescription.AllEndLines = False
                    End Select

                Case TABLE_PARTIAL_DESCRIPTION_SETTING_LINE_LIMIT
                    Dim lineLimit As Integer
                    ' A value that fails to parse leaves LineLimit unchanged. For example, "12"
                    ' sets 12, while "12.5" or an empty value is ignored.
                    If Integer.TryParse(Value, lineLimit) Then SourceDescription.LineLimit = lineLimit

                Case "REMOVEDUPLICATES"
                    ' Nothing means the value was neither TRUE nor FALSE, and in that case no
                    ' section is touched.
                    Dim combineSegments As Nullable(Of Boolean) = Nothing
                    Select Case Value.ToUpper
                        Case "TRUE" : combineSegments = True
                        Case "FALSE" : combineSegments = False
                    End Select

                    If combineSegments.HasValue Then
                        ' Only sections present when this record is reached get the flag. A
                        ' NewLine section added by a later record keeps its own default.
                        For Each section As DescriptionSection In SourceDescription.Sections
                            section.CombineDuplicateSegments = combineSegments.Value
                        Next
                    End If

                    '      ----------Setting Values for Overall Size Delimiter in the Size Section----------    '
                Case TABLE_SECTION_COMMAND_OVERALL_SIZE_DELIMITER
                    ' When the description has no section with this name, the record is silently
                    ' skipped.
                    Dim sectionSize As DescriptionSection = SourceDescription.Sections.GetSectionByName(PARTIAL_DESC_PRODUCT_OVERALL_SIZE_SECTION_NAME)
                    If Not sectionSize Is Nothing Then
                        ' Passes the section, the delimiter token name and the raw record value to
                        ' AddSectionTokenValue.
                        AddSectionTokenValue(sectionSize, OVERALL_SIZE_DELIMITER_TOKEN, DescriptionFormatRecord.AttrValue)
                    End If

                    '      ----------Setting Value for Operation Delimiter in the Operation Section----------    '
                Case TABLE_SECTION_COMMAND_OPERATION_DELIMITER
                    Dim sectionOperation As DescriptionSection = SourceDescription.Sections.GetSectionByName(PARTIAL_DESC_PRODUCT_OPERATION_SECTION_NAME)
                    If Not sectionOperation Is Nothing Then
                        AddSectionTokenValue(sectionOperation, OPERATION_DELIMITER_TOKEN, DescriptionFormatRecord.AttrValue)
                    End If

                    '      ----------Replacing Token Value For Display in the Description----------    '
                Case TABLE_SECTION_COMMAND_OPERATION_DISPLAY
                    ' Rewrites parts of each Operation item's display text. Any part equal to
                    ' Attr3 is replaced by AttrValue, and the parts are recombined with the same
                    ' delimiter token.
                    Dim sectionOperation As DescriptionSection = SourceDescription.Sections.GetSectionByName(PARTIAL_DESC_PRODUCT_OPERATION_SECTION_NAME)
                    If Not sectionOperation Is Nothing Then
                        Dim tokenFlag As Boolean = False
                        Dim tokenSplit() As String
                        Dim displayValue As String = DescriptionFormatRecord.Attr3
                        Dim tokenValue As String = DescriptionFormatRecord.AttrValue
                        Dim operationItems As List(Of DescriptionItem) = sectionOperation.Segments.GetItemsByName("Operation")
                        If operationItems.Count > 0 Then
                            For Each itm As DescriptionItem In operationItems
                                ' Parts are compared with Attr3 exactly, so the match is
                                ' case-sensitive and untrimmed. For example, parts "Left",
                                ' "Right", "Left" with Attr3 "Left" and AttrValue "L" become "L",
                                ' "Right", "L": every matching part is replaced, not just the
                                ' first.
                                tokenSplit = itm.ValueDisplay.Split(New String() {OPERATION_DELIMITER_TOKEN}, StringSplitOptions.None)
                                ' Reset for each item, so only items that actually contained a
                                ' match are rewritten.
                                tokenFlag = False
                                For i As Integer = 0 To tokenSplit.Length - 1
                                    If tokenSplit(i) = displayValue Then
                                        tokenSplit(i) = tokenValue
                                        tokenFlag = True
                                    End If
                                Next
                                ' Rejoining with the same token keeps the untouched parts and
                                ' their order exactly as they were.
                                If tokenFlag = True Then itm.ValueDisplay = String.Join(OPERATION_DELIMITER_TOKEN, tokenSplit)
                            Next
                        End If
                    End If

                Case Else
                    ' For these commands, Attr2 is the command word and Attr1 and/or Attr3
                    ' identify what it applies to.
                    Select Case DescriptionFormatRecord.Attr2.ToUpper

                        '      ----------Addition of Item Delimeter to Each Section----------    '
                        Case TABLE_SECTION_COMMAND_ITEM_DELIMITER
                            Dim itmDelimeter As String = DescriptionFormatRecord.AttrValue
                            ' When the value is the space keyword, in any casing, the segments get
                            ' an empty delimiter rather than the keyword text itself.
                            If itmDelimeter.ToUpper = TABLE_SECTION_VALUE_ITEM_DELIMITER_SPACE Then itmDelimeter = String.Empty
                            ' This command finds its section by Attr1. LOCATIONPREFIX uses Attr3,
                            ' and the two show-prefix commands use "Attr1 - Attr3".
                            Dim section As DescriptionSection = SourceDescription.Sections.GetSectionByName(DescriptionFormatRecord.Attr1)
                            If Not section Is Nothing Then
                                For Each Segment As DescriptionSegment In section.Segments
                                    Segment.ItemDelimeter = itmDelimeter
                                Next
                            End If

                            '      ----------Setting Item Visible for Displaying/Not Displaying----------    '
                        Case TABLE_ITEM_COMMAND_ITEM_VISIBLE
                            ' A tri-state flag, so an unrecognised value leaves item visibility
                            ' untouched instead of forcing it to False.
                            Dim visible As Nullable(Of Boolean) = Nothing
                            Select Case Value.ToUpper
                                Case "TRUE" : visible = True
                                Case "FALSE" : visible = False
                            End Select
                            If visible.HasValue Then
                                ' The target items come from GetItemsByLookupValue called with
                                ' Attr3 only. Several other commands pass Attr1 as well.
                                For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr3)
                                    item.Visible = visible.Value
                                Next
                            End If

                        Case "DISPLAYFORMAT"
                            ' KeyAndValue is only the fallback. bgetType records whether the value
                            ' was recognised, so an unknown format does not reset items to
                            ' KeyAndValue.
                            Dim displayType As ItemDisplayType = ItemDisplayType.KeyAndValue
                            Dim bgetType As Boolean = False
                            Select Case DescriptionFormatRecord.AttrValue.ToUpper
                                Case DISPLAY_FORMAT_KEY_AND_VALUE
                                    bgetType = True
                                Case DISPLAY_FORMAT_KEY_ONLY
                                    displayType = ItemDisplayType.KeyOnly
                                    bgetType = True
                                Case DISPLAY_FORMAT_VALUE_ONLY
                                    displayType = ItemDisplayType.ValueOnly
                                    bgetType = True
                            End Select
                            If bgetType Then
                                For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr3)
                                    item.DisplayType = displayType
                                Next
                            End If

                        Case "LOCATIONPREFIX"
                            ' The prefix is assigned verbatim, so an empty value clears it. A
                            ' missing section skips the record.
                            Dim section As DescriptionSection = SourceDescription.Sections.GetSectionByName(DescriptionFormatRecord.Attr3)
                            If Not section Is Nothing Then
                                section.SegmentPrefix = Value
                            End If

                        Case TABLE_SECTION_COMMAND_SHOW_LOCATION_PREFIX
                            Dim showPrefix As Nullable(Of Boolean) = Nothing
                            Select Case Value.ToUpper
                                Case "TRUE" : showPrefix = True
                                Case "FALSE" : showPrefix = False
                            End Select
                            ' With Attr1 "Frame" and Attr3 "Top", for example, the section looked
                            ' up is "Frame - Top". If no section has exactly that name, nothing
                            ' changes.
                            If showPrefix.HasValue Then
                                'The section header name is built and then is used to get the section
                                Dim section As DescriptionSection = SourceDescription.Sections.GetSectionByName(DescriptionFormatRecord.Attr1 & " - " & DescriptionFormatRecord.Attr3)
                                If Not section Is Nothing Then
                                    section.ShowPrefix = showPrefix.Value
                                End If
                            End If

                        ' Uses the same section lookup as the show-prefix command above, but sets
                        ' the flag that applies when a section has a single segment.
                        Case "SHOWPREFIXONSINGLEENTRY"
                            Dim showPrefix As Nullable(Of Boolean) = Nothing
                            Select Case Value.ToUpper
                                Case "TRUE" : showPrefix = True
                                Case "FALSE" : showPrefix = False
                            End Select
                            If showPrefix.HasValue Then
                                'The section header name is built and then is used to get the section
                                Dim section As DescriptionSection = SourceDescription.Sections.GetSectionByName(DescriptionFormatRecord.Attr1 & " - " & DescriptionFormatRecord.Attr3)
                                If Not section Is Nothing Then
                                    section.ShowPrefixOnSingleSegment = showPrefix.Value
                                End If
                            End If

                        Case "DIMENSIONANSWERDISPLAY", TABLE_ITEM_COMMAND_QUESTION_ANSWER_DISPLAY, TABLE_ITEM_COMMAND_ITEM_KEY_AND_VALUE_DISPLAY
                            For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr3)
                                ' Only a value with exactly one "=" is used. "Width = Narrow"
                                ' gives key "Width" and value "Narrow" after trimming, while
                                ' "a=b=c" or a value with no "=" leaves the item unchanged. The
                                ' split is repeated for each item and gives the same result every
                                ' time.
                                Dim displayTexts() As String = Value.Split("="c)
                                If displayTexts.Length = 2 Then
                                    Dim displayKey As String = displayTexts(0)
                                    Dim displayValue As String = displayTexts(1)
                                    item.KeyDisplay = displayKey.Trim
                                    item.ValueDisplay = displayValue.Trim
                                End If
                            Next

                        ' Unlike the key=value form above, the key text is assigned untrimmed.
                        Case "DIMENSIONNAME", "QUESTIONNAME", TABLE_ITEM_COMMAND_ITEM_KEY_DISPLAY
                            For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr3)
                                item.KeyDisplay = Value
                            Next

                        ' Overwrites the value text of every matched item with the raw record
                        ' value.
                        Case "DIMENSIONANSWERNAME", "QUESTIONANSWERNAME", TABLE_ITEM_COMMAND_ITEM_VALUE_DISPLAY
                            For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr3)
                                item.ValueDisplay = Value
                            Next

                        Case TABLE_ITEM_COMMAND_IGNORE_BLANK_ANSWERS
                            Dim ignoreAnswer As Nullable(Of Boolean) = Nothing
                            Select Case Value.ToUpper
                                ' The mapping is inverted: ignoring blank answers (TRUE) means
                                ' ShowBlankValue = False, and FALSE means blank values are shown.
                                Case "TRUE" : ignoreAnswer = False
                                Case "FALSE" : ignoreAnswer = True
                            End Select
                            If ignoreAnswer.HasValue Then
                                For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr1, DescriptionFormatRecord.Attr3)
                                    item.ShowBlankValue = ignoreAnswer.Value
                                Next
                            End If

                        Case TABLE_ITEM_COMMAND_IGNORE_QUESTION_VISIBILITY
                            ' Only TRUE acts, forcing the items visible. FALSE does not hide
                            ' anything. The lookup here uses Attr1 alone.
                            If DescriptionFormatRecord.AttrValue.ToUpper = "TRUE" Then
                                For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr1)
                                    item.Visible = True
                                Next
                            End If

                        ' Two command names share one handler. Each matched item's key prefix is
                        ' replaced by the raw value, and an empty value clears it.
                        Case TABLE_ITEM_COMMAND_QUESTION_PREFIX, TABLE_ITEM_COMMAND_ITEM_KEY_PREFIX
                            For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr1, DescriptionFormatRecord.Attr3)
                                item.KeyPrefix = Value
                            Next
                        Case TABLE_ITEM_COMMAND_QUESTION_SUFFIX, TABLE_ITEM_COMMAND_ITEM_KEY_SUFFIX
                            For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr1, DescriptionFormatRecord.Attr3)
                                item.KeySuffix = Value
                            Next

                        ' The value-side counterpart of the key prefix and suffix handlers, using
                        ' the same Attr1/Attr3 lookup.
                        Case TABLE_ITEM_COMMAND_QUESTION_ANSWER_PREFIX, TABLE_ITEM_COMMAND_ITEM_VALUE_PREFIX
                            For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr1, DescriptionFormatRecord.Attr3)
                                item.ValuePrefix = Value
                            Next
                        Case TABLE_ITEM_COMMAND_QUESTION_ANSWER_SUFFIX, TABLE_ITEM_COMMAND_ITEM_VALUE_SUFFIX
                            For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr1, DescriptionFormatRecord.Attr3)
                                item.ValueSuffix = Value
                            Next

                        ' Item-level prefix and suffix are set verbatim on every item matched by
                        ' Attr1 and Attr3.
                        Case "ITEMPREFIX"
                            For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr1, DescriptionFormatRecord.Attr3)
                                item.ItemPrefix = Value
                            Next
                        Case "ITEMSUFFIX"
                            For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr1, DescriptionFormatRecord.Attr3)
                                item.ItemSuffix = Value
                            Next

                        ' In the series, product type and shape sections, only items whose ValueID
                        ' equals Attr3 get the new display text. Other items in the section are
                        ' left as they are.
                        Case TABLE_SECTION_COMMAND_SERIES_DISPLAY
                            Dim secSeries As DescriptionSection = SourceDescription.Sections.GetSectionByName(PARTIAL_DESC_PRODUCT_SERIES_SECTION_NAME)
                            If Not secSeries Is Nothing Then
                                For Each itm As DescriptionItem In secSeries.Segments.GetItemsByName("Series")
                                    If itm.ValueID = DescriptionFormatRecord.Attr3 Then
                                        itm.ValueDisplay = Value
                                    End If
                                Next
                            End If

                        Case TABLE_SECTION_COMMAND_PRODUCT_TYPE_DISPLAY
                            Dim secProductType As DescriptionSection = SourceDescription.Sections.GetSectionByName(PARTIAL_DESC_PRODUCT_PRODUCT_TYPE_SECTION_NAME)
                            If Not secProductType Is Nothing Then
                                ' Unlike the series and shape cases, the item name here comes from
                                ' a constant rather than a literal.
                                For Each itm As DescriptionItem In secProductType.Segments.GetItemsByName(ITEM_KEY_PRODUCT_TYPE)
                                    If itm.ValueID = DescriptionFormatRecord.Attr3 Then
                                        itm.ValueDisplay = Value
                                    End If
                                Next
                            End If

                        Case TABLE_SECTION_COMMAND_SHAPE_DISPLAY
                            Dim secShape As DescriptionSection = SourceDescription.Sections.GetSectionByName(PARTIAL_DESC_PRODUCT_SHAPE_SECTION_NAME)
                            If Not secShape Is Nothing Then
                                For Each itm As DescriptionItem In secShape.Segments.GetItemsByName("Shape")
                                    If itm.ValueID = DescriptionFormatRecord.Attr3 Then
                                        itm.ValueDisplay = Value
                                    End If
                                Next
                            End If

                        ' A tri-state flag, like the other boolean commands, so only TRUE or FALSE
                        ' change EndOfLine on the Attr3 matches.
                        Case "ENDSLINE"
                            Dim endsLine As Nullable(Of Boolean) = Nothing
                            Select Case Value.ToUpper
                                Case "TRUE" : endsLine = True
                                Case "FALSE" : endsLine = False
                            End Select
                            If endsLine.HasValue Then
                                For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr3)
                                    item.EndOfLine = endsLine.Value
                                Next
                            End If

                        Case PARTIAL_DESCRIPTION_COMMAND_NEW_LINE
                            ' The inserted item is visible, ends its line and shows only its
                            ' value. The value is a single space, so the item still produces text
                            ' when rendered.
                            Dim newLine As New DescriptionItem
                            newLine.Visible = True
                            newLine.EndOfLine = True
                            newLine.DisplayType = ItemDisplayType.ValueOnly
                            newLine.ValueDisplay = " "
                            newLine.KeyDisplay = "New Line"
                            'Creating section for partial description rule to add "New line" .
                            Dim orderNumberValue As String = DescriptionFormatRecord.AttrValue
                            Dim orderNumber As Integer
                            ' A non-numeric order adds nothing. For example, AttrValue "5" adds
                            ' section "NewLine_5" whose section and item order are both 5. The
                            ' header uses the raw text, so " 5" would give "NewLine_ 5" while the
                            ' order is still 5.
                            If Integer.TryParse(orderNumberValue, orderNumber) Then
                                newLine.Order = orderNumber
                                Dim sectionHeader As String = String.Concat("NewLine_", orderNumberValue)
                                ' A new section is built for each such record, with no check for
                                ' an existing section of the same header.
                                Dim descriptionSectionObject As New DescriptionSection(sectionHeader, sectionHeader, orderNumber)
                                descriptionSectionObject.AddItem(sectionHeader, SegmentKeyType.Text, newLine)
                                ' The section was just created, so the segment that AddItem
                                ' produced is the only one, at index 0.
                                descriptionSectionObject.Segments(0).KeyType = SegmentKeyType.Text
                                SourceDescription.Sections.Add(descriptionSectionObject)
                            End If

                            '      ----------Setting Value for App Name in the Grille App Section----------    '
                        Case TABLE_ITEM_COMMAND_GRILLE_APP_NAME
                            ' Grille app and pattern items are matched by ValueID against Attr3.
                            ' Their display text comes from AttrValue, which is the same as Value.
                            Dim grilleSection As DescriptionSection = SourceDescription.Sections.GetSectionByName(PARTIAL_DESC_GRILLES_GRILLE_APP_SECTION_NAME)
                            If Not grilleSection Is Nothing Then
                                For Each itm As DescriptionItem In grilleSection.Segments.GetItemsByName("GrilleApp")
                                    If itm.ValueID = DescriptionFormatRecord.Attr3 Then
                                        itm.ValueDisplay = DescriptionFormatRecord.AttrValue
                                    End If
                                Next
                            End If

                            '      ----------Setting Value for Pattern Name in the Grille Pattern Section----------    '
                        Case TABLE_ITEM_COMMAND_GRILLE_PATTERN_NAME
                            Dim grilleSection As DescriptionSection = SourceDescription.Sections.GetSectionByName(PARTIAL_DESC_GRILLES_GRILLE_PATTERN_SECTION_NAME)
                            If Not grilleSection Is Nothing Then
                                For Each itm As DescriptionItem In grilleSection.Segments.GetItemsByName("GrillePattern")
                                    If itm.ValueID = DescriptionFormatRecord.Attr3 Then
                                        itm.ValueDisplay = DescriptionFormatRecord.AttrValue
                                    End If
                                Next
                            End If

                        Case "REPORTASDECIMAL"
                            ' A tri-state flag, so an unrecognised value leaves each matched
                            ' item's decimal reporting as it was.
                            Dim reportAsDecimal As Nullable(Of Boolean) = Nothing
                            Select Case Value.ToUpper
                                Case "TRUE" : reportAsDecimal = True
                                Case "FALSE" : reportAsDecimal = False
                            End Select
                            If reportAsDecimal.HasValue Then
                                For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr1, DescriptionFormatRecord.Attr3)
                                    item.ReportAsDecimal = reportAsDecimal.Value
                                Next
                            End If

                        Case "ROUNDVALUES"
                            ' Sets rounding on the Attr1/Attr3 matches only for a recognised TRUE
                            ' or FALSE value.
                            Dim roundValue As Nullable(Of Boolean) = Nothing
                            Select Case Value.ToUpper
                                Case "TRUE" : roundValue = True
                                Case "FALSE" : roundValue = False
                            End Select
                            If roundValue.HasValue Then
                                For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr1, DescriptionFormatRecord.Attr3)
                                    item.RoundValues = roundValue.Value
                                Next
                            End If

                        Case "ROUNDINGTOLERANCE"
                            Dim roundingTolerance As Single
                            ' Single.TryParse uses the current culture's number format. Text that
                            ' does not parse leaves every item's tolerance unchanged.
                            If Single.TryParse(DescriptionFormatRecord.AttrValue, roundingTolerance) Then
                                For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr1, DescriptionFormatRecord.Attr3)
                                    item.RoundingTolerance = roundingTolerance
                                Next
                            End If

                        Case "DELIMITER"
                            ' The item-level delimiter, reached only through Attr2. Attr1 =
                            ' "DELIMITER" is taken by the description-level case above before this
                            ' switch is evaluated.
                            For Each item As DescriptionItem In GetItemsByLookupValue(SourceDescription, DescriptionFormatRecord.Attr1, DescriptionFormatRecord.Attr3)
                                item.Delimeter = Value
                            Next
                    End Select

            End Select

        Next

    End Sub

#End Region

#End Region ' Helper Methods   

End Class ' NonCS_Description
