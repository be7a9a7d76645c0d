' Resolves colon-separated lookup strings to description items, and applies a rule table of
' conditions and actions to the sections and items of a Description. ApplyConditionalFormatting
' splits SourceDescription.ConditionTable into condition rows, grouped by their Attr1 name, and
' action rows. For each action row it finds the target section, or the items inside it, and checks
' the grouped conditions through CheckConditionForSection or CheckConditionForSegment. When every
' condition passes, it hands the action name and value to one of the two ApplyAction overloads,
' which set display properties or delegate to CustomAction.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports WeltaRia.PKLibrary.PKDataAccess
Imports System.Linq

Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

#Region "Constants"

#End Region

    ''' <summary>
    ''' Builds the result from the number of non-empty colon-separated parts in LookupValue; with
    ''' zero parts or more than three, the empty list is returned.
    ''' </summary>
    Private Function GetItemsByLookupValue(ByVal SourceDescription As Description, ByVal LookupValue As String) As List(Of DescriptionItem)

        Dim Retval As New List(Of DescriptionItem)
        ' RemoveEmptyEntries means "A::B" counts as two parts, and a leading or trailing colon
        ' adds no part.
        Dim arrStrings() As String = LookupValue.Split(New String() {":"}, StringSplitOptions.RemoveEmptyEntries)
        Dim i As Integer = arrStrings.Length

        ' Example: "Window:Color:5" looks in section "Window - Color" for items named "Color"
        ' whose ValueID is "5"; if that section does not exist the result stays empty.
        If i = 3 Then 'window level lookup
            Dim itemName As String = arrStrings(1)
            Dim sectionName As String = arrStrings(0) + " - " + itemName
            Dim itemValueID As String = arrStrings(2)
            Dim curSection As DescriptionSection = SourceDescription.Sections.GetSectionByName(sectionName)
            If curSection IsNot Nothing Then
                For Each curItem As DescriptionItem In curSection.Segments.GetItemsByName(itemName)
                    If curItem.ValueID = itemValueID Then
                        Retval.Add(curItem)
                    End If
                Next
            End If
        ElseIf i = 2 Then
            ' Two parts are read two ways: first as section prefix and item name, then, if no such
            ' section exists, as item name and ValueID.
            Dim sectionName As String = arrStrings(0)
            Dim itemName As String = arrStrings(1)
            Dim curSection As DescriptionSection = SourceDescription.Sections.GetSectionByName(sectionName + " - " + itemName)
            If curSection IsNot Nothing Then
                ' The list returned by GetItemsByName becomes the result itself, holding every
                ' item with that name and no ValueID filter.
                Retval = curSection.Segments.GetItemsByName(itemName)
            Else
                ' Fallback: arrStrings(0) is used as an item name and arrStrings(1) as a ValueID
                ' across every section, so "Color:5" collects every item named "Color" with
                ' ValueID "5" wherever it sits.
                Dim itemValueID As String = arrStrings(1)
                'first check if the lookup is an item from the window level
                For Each curSection In SourceDescription.Sections
                    ' curSection is Nothing here because the section lookup failed; the For Each
                    ' reuses that variable as its loop variable.
                    For Each curItem As DescriptionItem In curSection.Segments.GetItemsByName(sectionName)
                        If curItem.ValueID = itemValueID Then
                            Retval.Add(curItem)
                        End If
                    Next
                Next
            End If
        ElseIf i = 1 Then
            ' A single part gathers every item with that name from every section, with no ValueID
            ' or visibility filter.
            For Each curSection As DescriptionSection In SourceDescription.Sections
                For Each curItem As DescriptionItem In curSection.Segments.GetItemsByName(arrStrings(0))
                    Retval.Add(curItem)
                Next
            Next
        End If

        Return Retval
    End Function

    ''' <summary>
    ''' Unlike the first overload, the section prefix comes from LookupSection, and LookupItem
    ''' supplies the window set and an optional key; only visible items are returned.
    ''' </summary>
    Private Function GetItemsByLookupValue(ByVal SourceDescription As Description, ByVal LookupSection As String, ByVal LookupItem As String) As List(Of DescriptionItem)
        Dim Retval As New List(Of DescriptionItem)

        ' Two parts give window set and key, one part gives the window set alone, and any other
        ' count leaves lookupWindowSet empty so an empty list is returned.
        Dim arrStrings() As String = LookupItem.Split(New String() {":"}, StringSplitOptions.RemoveEmptyEntries)
        Dim lookupWindowSet As String = String.Empty
        Dim searchItemName As String = String.Empty

        If arrStrings.Length = 2 Then
            lookupWindowSet = arrStrings(0)
            searchItemName = arrStrings(1)
        ElseIf arrStrings.Length = 1 Then
            lookupWindowSet = arrStrings(0)
        End If
        'If searchItemName = string.empty then that means we are searching 
        'for all the items inside the selected window set.
        If lookupWindowSet <> String.Empty Then
            ' Example: LookupSection "Window" with LookupItem "Glass:Tint" searches section
            ' "Window - Glass" for items named "Glass".
            Dim curSection As DescriptionSection = SourceDescription.Sections.GetSectionByName(LookupSection + " - " + lookupWindowSet)
            If curSection IsNot Nothing Then
                ' The key match ignores case through ToUpper on both sides, so "Tint" matches
                ' KeyID "TINT"; with no key part, every visible item of that name qualifies.
                Dim curItems As IEnumerable(Of DescriptionItem) = From curitem As DescriptionItem In curSection.Segments.GetItemsByName(lookupWindowSet) _
                                                                 Where ((searchItemName = String.Empty Or curitem.KeyID.ToUpper = searchItemName.ToUpper) And curitem.Visible = True) _
                                                                 Select curitem

                For Each curItem As DescriptionItem In curItems
                    Retval.Add(curItem)
                Next
            End If
        End If

        Return Retval
    End Function

#Region "Applying Conditional Formatting and actions"

    ''' <summary>
    ''' Rows whose Attr1 holds one of the two prefixes are named conditions; every other row is an
    ''' action whose Attr2 targets a section ("Section") or an item inside it ("Section|Item"),
    ''' whose Attr3 names the condition group, and whose Attr1 and AttrValue give the action name
    ''' and value.
    ''' </summary>
    Private Sub ApplyConditionalFormatting(ByVal SourceDescription As Description, ByVal Source As DescriptionSource)
        Dim processedConditions As New List(Of AttributeRecord)
        Dim actionConditionMapping As New Dictionary(Of String, List(Of AttributeRecord))

        'Load all the conditions(rows in condition and action table where attr1 contains action name). Execute them in the following manner.
        'Read one row from condition table, get the condition table which would have same action name as key. After 
        'retrieving the condition list check all the condition rows for the sections/items of the window level. 
        'Repeat this process for all the action rows.
        Dim conditionRows As List(Of AttributeRecord) = SourceDescription.ConditionTable
        ' Despite its name, this query selects the condition rows. It is deferred, so it is
        ' evaluated while looping below.
        Dim actionRows = From action As AttributeRecord In conditionRows _
                         Where action.Attr1.Contains(PathDescActionSectionPrefix) _
                               OrElse action.Attr1.Contains(PathDescActionItemSectionPrefix) _
                         Select action

        ' Condition rows sharing the same Attr1 form one group; each group is later ANDed as a
        ' whole.
        For Each action As AttributeRecord In actionRows
            processedConditions.Add(action)
            If actionConditionMapping.ContainsKey(action.Attr1) = False Then
                actionConditionMapping.Add(action.Attr1, New List(Of AttributeRecord))
            End If

            actionConditionMapping(action.Attr1).Add(action)
        Next

        ' The rows are removed only after the query has been fully enumerated, because removing
        ' from conditionRows while the deferred query is still reading it would throw; what
        ' remains afterwards are action rows only.
        For Each row As AttributeRecord In processedConditions
            conditionRows.Remove(row)
        Next

        ' Action rows whose Attr2 has zero or more than two pipe-separated parts, or whose section
        ' is not found, are skipped without effect.
        For Each action As AttributeRecord In conditionRows
            Dim actionSegments As String() = action.Attr2.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)

            'If actionSegments.Length = 1 Then that means that action is to be applied at section level
            If actionSegments.Length = 1 Then
                Dim curSection As DescriptionSection = SourceDescription.Sections.GetSectionByName(actionSegments(0))
                If curSection IsNot Nothing Then
                    'Dim flag either remains true if the condition is satisfied for all section, or, it will 
                    'become false if the condition is not satisfied for any win level.
                    Dim flagApplyAction As Boolean = True
                    ' Attr3 links the action to a condition group by name. All conditions in the
                    ' group must pass and the loop stops at the first failure. Without a group,
                    ' the action runs only when Attr3 reads "TRUE" in any case.
                    If actionConditionMapping.ContainsKey(action.Attr3) Then
                        For Each condition As AttributeRecord In actionConditionMapping(action.Attr3)
                            Dim conditionStatus As Boolean = CheckConditionForSection(condition, Source, curSection, SourceDescription)
                            If conditionStatus = False Then
                                flagApplyAction = False
                                Exit For
                            End If
                        Next
                    Else
                        'If no condition has been defined then action is to be applied only when TRUE is defined 
                        'as condition
                        If action.Attr3.ToUpper <> "TRUE" Then
                            flagApplyAction = False
                        End If
                    End If
                    If flagApplyAction = True Then
                        ApplyAction(curSection, action.Attr1, action.AttrValue, SourceDescription, Source)
                    End If
                End If
            ElseIf actionSegments.Length = 2 Then
                ' Item-level action: "Frame|Color" targets every segment of section "Frame"
                ' holding an item named "Color", and decides each segment on its own.
                Dim curSection As DescriptionSection = SourceDescription.Sections.GetSectionByName(actionSegments(0))
                If curSection IsNot Nothing Then
                    Dim segToLook As String = actionSegments(1)
                    Dim allSegItemsWithSegName As Dictionary(Of DescriptionSegment, DescriptionItem) _
                        = curSection.Segments.GetSegItemsByItemName(segToLook)

                    For Each segItem As KeyValuePair(Of DescriptionSegment, DescriptionItem) In allSegItemsWithSegName
                        'Dim flag either remains true if the condition is satisfied for all win level, or, it will 
                        'become false if the condition is not satisfied for any win level.
                        Dim flagApplyAction As Boolean = True
                        If actionConditionMapping.ContainsKey(action.Attr3) Then
                            For Each condition As AttributeRecord In actionConditionMapping(action.Attr3)
                                ' Conditions are evaluated per segment, so the same action may
                                ' apply to the item in one segment and not in another.
                                Dim conditionStatus As Boolean = CheckConditionForSegment(condition, Source, segItem.Key, curSection, SourceDescription)
                                If conditionStatus = False Then
                                    flagApplyAction = False
                                    Exit For
                                End If
                            Next
                        Else
                            'If no condition has been defined then action is to be applied only when TRUE is defined 
                            'as condition
                            If action.Attr3.ToUpper <> "TRUE" Then
                                flagApplyAction = False
                            End If
                        End If

                        If flagApplyAction = True Then
                            ApplyAction(segItem.Value, curSection, action.Attr1, action.AttrValue, SourceDescription, Source)
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets one item property chosen by the upper-cased action name. Names that match no label are
    ''' ignored, and values that fail to parse leave the property unchanged.
    ''' </summary>
    Private Sub ApplyAction(ByVal SourceItem As DescriptionItem, ByVal SourceSection As DescriptionSection, _
                            ByVal ActionName As String, ByVal ActionValue As String, _
                            ByVal SourceDescription As Description, ByVal Source As DescriptionSource)
        ' Each Case label is compared with this upper-cased name, so a label can only match if it
        ' is itself upper case, like the literals "ORDER" or "DELIMITER".
        Dim normalizedActionName As String = ActionName.ToUpper

        Select Case normalizedActionName
            Case TABLE_ACTION_VISIBLE
                ' Boolean actions accept "true"/"false" in any case; any other value leaves the
                ' current setting untouched.
                ActionValue = ActionValue.ToUpper
                If ActionValue = "TRUE" Then
                    SourceItem.Visible = True
                ElseIf ActionValue = "FALSE" Then
                    SourceItem.Visible = False
                End If
            Case TABLE_ACTION_KEY_DISPLAY
                SourceItem.KeyDisplay = ActionValue
            Case TABLE_ACTION_VALUE_DISPLAY
                SourceItem.ValueDisplay = ActionValue
            Case TABLE_ACTION_KEY_VALUE_DISPLAY
                ' Split keeps empty entries and requires exactly two parts: "Color = Red" sets
                ' KeyDisplay "Color" and ValueDisplay "Red" after trimming, while "a=b=c" or a
                ' value without "=" is ignored.
                Dim arrStrings() As String = ActionValue.Split(New Char() {"="c})
                If arrStrings.Length = 2 Then
                    Dim keyDisplay As String = arrStrings(0)
                    Dim valueDisplay As String = arrStrings(1)
                    SourceItem.KeyDisplay = keyDisplay.Trim()
                    SourceItem.ValueDisplay = valueDisplay.Trim()
                End If
            Case "ORDER"
                Dim itemOrder As Integer = 0
                ' TryParse keeps the existing Order when the value is not an integer, for example
                ' "first".
                If Int32.TryParse(ActionValue, itemOrder) Then
                    SourceItem.Order = itemOrder
                End If
            Case TABLE_ACTION_KEY_PREFIX
                SourceItem.KeyPrefix = ActionValue
            Case TABLE_ACTION_KEY_SUFFIX
                SourceItem.KeySuffix = ActionValue
            Case TABLE_ACTION_VALUE_PREFIX
                SourceItem.ValuePrefix = ActionValue
            Case TABLE_ACTION_VALUE_SUFFIX
                SourceItem.ValueSuffix = ActionValue
            Case "ITEMPREFIX"
                SourceItem.ItemPrefix = ActionValue
            Case "ITEMSUFFIX"
                SourceItem.ItemSuffix = ActionValue
            Case TABLE_ACTION_DISPLAY_TYPE
                ' Display type names are compared in upper case; an unknown format leaves
                ' DisplayType as it was.
                Dim upperCasedDisplayFormat As String = ActionValue.ToUpper
                Select Case upperCasedDisplayFormat
                    Case DISPLAY_FORMAT_KEY_ONLY
                        SourceItem.DisplayType = ItemDisplayType.KeyOnly
                    Case DISPLAY_FORMAT_VALUE_ONLY
                        SourceItem.DisplayType = ItemDisplayType.ValueOnly
                    Case DISPLAY_FORMAT_KEY_AND_VALUE
                        SourceItem.DisplayType = ItemDisplayType.KeyAndValue
                End Select
            Case "DELIMITER"
                SourceItem.Delimeter = ActionValue
            Case TABLE_ACTION_END_OF_LINE
                ActionValue = ActionValue.ToUpper
                If ActionValue = "TRUE" Then
                    SourceItem.EndOfLine = True
                ElseIf ActionValue = "FALSE" Then
                    SourceItem.EndOfLine = False
                End If
            Case TABLE_ACTION_SHOW_BLANK_VALUE
                ActionValue = ActionValue.ToUpper
                If ActionValue = "TRUE" Then
                    SourceItem.ShowBlankValue = True
                ElseIf ActionValue = "FALSE" Then
                    SourceItem.ShowBlankValue = False
                End If
            Case "REPORTASDECIMAL"
                ActionValue = ActionValue.ToUpper
                If ActionValue = "TRUE" Then
                    SourceItem.ReportAsDecimal = True
                ElseIf ActionValue = "FALSE" Then
                    SourceItem.ReportAsDecimal = False
                End If
            Case "ROUNDVALUES"
                ActionValue = ActionValue.ToUpper
                If ActionValue = "TRUE" Then
                    SourceItem.RoundValues = True
                ElseIf ActionValue = "FALSE" Then
                    SourceItem.RoundValues = False
                End If
            Case "ROUNDINGTOLERANCE"
                Dim roundingTolerance As Single = 0
                If Single.TryParse(ActionValue, roundingTolerance) Then
                    SourceItem.RoundingTolerance = roundingTolerance
                End If
            Case TABLE_ACTION_CONVERT_PARSABLE_TO_FRACTION 'setting this action automatically makes it applicable for all items in a section.
                ' The section is passed along with the item, so the conversion can reach beyond
                ' this single item.
                ConvertParsableItemToFraction(SourceSection, SourceItem)
            Case TABLE_ACTION_CUSTOM_ACTION
                ' ActionValue tells CustomAction which custom action to run; the parameter object
                ' carries the description, source, section and item it acts on.
                Dim actionParam As New CustomDescriptionActionParam(SourceDescription, Source, SourceSection, SourceItem)
                Me.CustomAction(ActionValue, actionParam)
        End Select
    End Sub

    ''' <summary>
    ''' Section-level counterpart of the item overload: same upper-case name matching, same
    ''' "true"/"false" and TryParse handling, and unknown names are ignored.
    ''' </summary>
    Private Sub ApplyAction(ByVal SourceSection As DescriptionSection, ByVal ActionName As String, ByVal ActionValue As String, _
                            ByVal SourceDescription As Description, ByVal Source As DescriptionSource)
        Dim normalizedActionName As String = ActionName.ToUpper

        Select Case normalizedActionName
            Case TABLE_ACTION_VISIBLE
                ActionValue = ActionValue.ToUpper
                If ActionValue = "TRUE" Then
                    SourceSection.Visible = True
                ElseIf ActionValue = "FALSE" Then
                    SourceSection.Visible = False
                End If
            Case TABLE_ACTION_HEADER_VISIBLE
                ActionValue = ActionValue.ToUpper
                If ActionValue = "TRUE" Then
                    SourceSection.HeaderVisible = True
                ElseIf ActionValue = "FALSE" Then
                    SourceSection.HeaderVisible = False
                End If
            Case TABLE_ACTION_HEADER_TEXT
                SourceSection.HeaderText = ActionValue
            Case TABLE_ACTION_HEADER_CHARACTERS
                SourceSection.HeaderCharacters = ActionValue
            Case "ORDER"
                Dim sectionOrder As Integer = 0
                If Int32.TryParse(ActionValue, sectionOrder) Then
                    SourceSection.Order = sectionOrder
                End If
            Case TABLE_ACTION_COMBINE_DUPLICATE_SEGMENTS
                ActionValue = ActionValue.ToUpper
                If ActionValue = "TRUE" Then
                    SourceSection.CombineDuplicateSegments = True
                ElseIf ActionValue = "FALSE" Then
                    SourceSection.CombineDuplicateSegments = False
                End If
            Case TABLE_ACTION_SHOW_PREFIX_ON_SINGLE_SEGMENT
                ActionValue = ActionValue.ToUpper
                If ActionValue = "TRUE" Then
                    SourceSection.ShowPrefixOnSingleSegment = True
                ElseIf ActionValue = "FALSE" Then
                    SourceSection.ShowPrefixOnSingleSegment = False
                End If
            Case TABLE_ACTION_LINE_FEEDS_BETWEEN_SEGMENTS
                Dim lineFeedsBetweenSegments As Integer = 0
                If Int32.TryParse(ActionValue, lineFeedsBetweenSegments) Then
                    SourceSection.LineFeedsBetweenSegments = lineFeedsBetweenSegments
                End If
            Case TABLE_ACTION_SEGMENT_PREFIX
                SourceSection.SegmentPrefix = ActionValue
            Case TABLE_ACTION_TOKEN_REPLACEMENT
                ' The value must hold exactly one token and one replacement separated by a colon:
                ' "WIDTH:36" maps token "WIDTH" to "36", while a value with a second colon gives
                ' three parts and is ignored.
                Dim arrStrings() As String = ActionValue.Split(New String() {":"}, StringSplitOptions.RemoveEmptyEntries)
                If arrStrings.Length = 2 Then
                    Dim token As String = arrStrings(0)
                    Dim replacementValue As String = arrStrings(1)
                    Dim sectionTokens As Dictionary(Of String, String) = SourceSection.TokenReplacements
                    ' A later action for the same token overwrites the earlier replacement instead
                    ' of failing on a duplicate key.
                    If sectionTokens.ContainsKey(token) Then
                        sectionTokens(token) = replacementValue
                    Else
                        sectionTokens.Add(token, replacementValue)
                    End If
                End If
            Case TABLE_ACTION_CUSTOM_ACTION
                ' No item is passed because the action targets the whole section.
                Dim actionParam As New CustomDescriptionActionParam(SourceDescription, Source, SourceSection, Nothing)
                Me.CustomAction(ActionValue, actionParam)
        End Select
    End Sub
#End Region

#Region "Checking Condition "

    ''' <summary>
    ''' Evaluates one condition row against a segment. Attr2 lists up to two pipe-separated
    ''' condition types that must both pass; a type that matches no label leaves the result True.
    ''' </summary>
    Private Function CheckConditionForSegment(ByVal ConditionRow As AttributeRecord, ByVal Source As DescriptionSource, _
                                           ByVal SourceSegment As DescriptionSegment, ByVal SourceSection As DescriptionSection, _
                                           ByVal CurDescription As Description) As Boolean
        Dim Retval As Boolean = True

        ' Example: Attr2 "A|B" with Attr3 "x" and AttrValue "y" checks type A against "x" and type
        ' B against "y"; with a single type only Attr3 is used.
        Dim conditionSegments As String() = ConditionRow.Attr2.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries)
        Dim firstConditionType As New KeyValuePair(Of String, String)(String.Empty, String.Empty)
        Dim secondConditionType As New KeyValuePair(Of String, String)(String.Empty, String.Empty)

        'max two levels
        If conditionSegments.Length = 1 Then
            'only one level, set it as the first condition type, the second condition type stays empty
            firstConditionType = New KeyValuePair(Of String, String)(conditionSegments(0).ToUpper, ConditionRow.Attr3)
        ElseIf conditionSegments.Length = 2 Then
            'two levels, set both condition types, check both conditions, return the result of both conditions
            firstConditionType = New KeyValuePair(Of String, String)(conditionSegments(0).ToUpper, ConditionRow.Attr3)
            ' The second type takes its expected value from AttrValue, not Attr3, so the row's
            ' columns are read by position.
            secondConditionType = New KeyValuePair(Of String, String)(conditionSegments(1).ToUpper, ConditionRow.AttrValue)
        End If

        ' Both pairs are always visited, including an unset second pair; the If below ensures that
        ' once one check fails, no later check runs and False is returned.
        For Each item As KeyValuePair(Of String, String) In New KeyValuePair(Of String, String)() {firstConditionType, secondConditionType}
            If Retval Then
                Select Case item.Key
                    Case TABLE_CONDITION_TYPE_WINDOW_PRODUCT_INFO, TABLE_CONDITION_TYPE_WINDOW_DIMENSION_INFO, _
                        TABLE_CONDITION_TYPE_WINDOW_QUESTION_INFO, TABLE_CONDITION_TYPE_GRILLE_INFO
                        Retval = WindowLevelCheck(SourceSegment, Source, item.Key, item.Value)
                    Case TABLE_CONDITION_TYPE_WINDOWSET_PRODUCT_INFO, TABLE_CONDITION_TYPE_WINDOWSET_DIMENSION_INFO
                        Retval = WindowsetLevelCheck(SourceSegment, Source, item.Key, item.Value)
                    Case TABLE_CONDITION_TYPE_WRAPPING_QUESTION_INFO
                        Retval = WrappingLevelCheck(SourceSegment, Source, item.Key, item.Value)
                    Case TABLE_CONDITION_TYPE_GRILLE_QUESTION
                        Retval = GlassLevelCheck(SourceSegment, Source, item.Key, item.Value)
                    Case TABLE_CONDITION_TYPE_MULL_INFO
                        Retval = MullLevelCheck(SourceSegment, Source, item.Key, item.Value)
                    Case TABLE_CONDITION_TYPE_CUSTOM_CONDITION
                        ' Custom conditions receive the description, source, section and segment,
                        ' and item.Value names the condition for CustomCondition to evaluate.
                        Dim conditionParam As New CustomDescriptionConditionParam(CurDescription, Source, SourceSection, SourceSegment)
                        Retval = Me.CustomCondition(item.Value, conditionParam)
                End Select
            End If
        Next

        Return Retval
    End Function

#End Region
End Class
