Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

#Region "CONSTANT DECLARATIONS"

    '-- Command codes for triggering specific description formatting
    '-- Please note that these values cannot be translated.  They MUST be these values in English.
    '-- Tokens for formatting descriptions

#End Region

    ''' <summary>
    ''' Applies those section formats and options selected as "Full Description" options.
    ''' </summary>
    ''' <remarks>
    '''  - Do not remove sections here, only remove specific items. 
    ''' - Remember to check that a section is defined before 
    ''' attempting to format it!
    ''' </remarks>
    Private Sub ApplySectionFormattingForFullDescription(ByVal SourceDescription As Description)
        '-- Build boolean options which impact the sections in the manner which is specified.
        Dim IncludeProductType As Boolean = True
        ' These flags are gathered across all rows and applied once after the loop, together
        ' with the captured sections and delimiters.
        Dim AlwaysUseProductType As Boolean = False
        Dim UseProdTypeOn1Wide As Boolean = False
        Dim IncludeMullSize As Boolean = True
        Dim SubstituteMullAnswer As Boolean = False
        '-- Also need to identify the key sections which should be referenced, for later formatting work
        Dim ProductSection As DescriptionSection = Nothing
        Dim MullSection As DescriptionSection = Nothing
        '-- Default delimiters, which may be overridden by the section table.
        Dim OppDelimString As String = "/"
        Dim OASizeDelimString As String = "x"
        '-- Now, begin interating through the description and setting sections as needed. 
        For Each AttrDef As PKDataAccess.AttributeRecord In SourceDescription.SectionTable
            Dim SectionName As String = AttrDef.Attr1
            Dim SectionObj As DescriptionSection = SourceDescription.Sections.GetSectionByName(SectionName)
            If SectionObj IsNot Nothing Then
                Dim ValueAsString As String = String.Empty
                Dim BoolFormat As Nullable(Of Boolean)

                ' Commands match without regard to case, but the section name in Attr1 is
                ' compared as stored. Boolean commands act only on TRUE or FALSE in any case.
                ' Any other value leaves the setting unchanged.
                Select Case AttrDef.Attr2.ToUpper
                    Case TABLE_SECTION_COMMAND_SHOW_SECTION
                        '-- Sets whether a section is visible at all
                        ValueAsString = AttrDef.AttrValue.ToUpper
                        If ValueAsString = "TRUE" Then
                            SectionObj.Visible = True
                        ElseIf ValueAsString = "FALSE" Then
                            SectionObj.Visible = False
                        End If
                    Case "REMOVEDUPLICATES"
                        ValueAsString = AttrDef.AttrValue.ToUpper
                        If ValueAsString = "TRUE" Then
                            SectionObj.CombineDuplicateSegments = True
                        ElseIf ValueAsString = "FALSE" Then
                            SectionObj.CombineDuplicateSegments = False
                        End If
                    Case TABLE_SECTION_COMMAND_SHOW_SECTION_HEADER
                        ValueAsString = AttrDef.AttrValue.ToUpper
                        If ValueAsString = "TRUE" Then
                            SectionObj.HeaderVisible = True
                        ElseIf ValueAsString = "FALSE" Then
                            SectionObj.HeaderVisible = False
                        End If
                    Case TABLE_SECTION_COMMAND_SECTION_HEADER_DISPLAY
                        ' The header text is taken as stored with its case kept. An empty
                        ' value sets HeaderText to an empty string.
                        SectionObj.HeaderText = AttrDef.AttrValue
                    Case TABLE_SECTION_COMMAND_SHOW_LOCATION_PREFIX
                        ValueAsString = AttrDef.AttrValue.ToUpper
                        If ValueAsString = "TRUE" Then
                            SectionObj.ShowPrefix = True
                        ElseIf ValueAsString = "FALSE" Then
                            SectionObj.ShowPrefix = False
                        End If
                    Case "SHOWPREFIXONSINGLEENTRY"
                        ValueAsString = AttrDef.AttrValue.ToUpper
                        If ValueAsString = "TRUE" Then
                            SectionObj.ShowPrefixOnSingleSegment = True
                        ElseIf ValueAsString = "FALSE" Then
                            SectionObj.ShowPrefixOnSingleSegment = False
                        End If
                    Case "LOCATIONPREFIX"
                        '-- Set the prefix to be displayed for the section.
                        SectionObj.SegmentPrefix = AttrDef.AttrValue
                    Case "ROUNDVALUES"
                        ValueAsString = AttrDef.AttrValue.ToUpper
                        ' A variable declared in a loop body without an initializer keeps its
                        ' value from the previous pass in VB, so it is cleared here. Without
                        ' this, a row whose value is neither TRUE nor FALSE would reapply an
                        ' earlier row's setting.
                        BoolFormat = Nothing
                        If ValueAsString = "TRUE" Then
                            BoolFormat = True
                        ElseIf ValueAsString = "FALSE" Then
                            BoolFormat = False
                        End If
                        If BoolFormat.HasValue Then
                            ' This applies to every item in every segment of the section,
                            ' whatever its key.
                            For Each Segment As DescriptionSegment In SectionObj.Segments
                                For Each DescItem As DescriptionItem In Segment.Items
                                    DescItem.RoundValues = BoolFormat.Value
                                Next
                            Next
                        End If
                    Case "ROUNDINGTOLERANCE"
                        Dim NewTolerance As Single
                        ' Single.TryParse reads the value with the current culture. Any number
                        ' that parses, zero or negative included, is copied to every item.
                        ' Text that does not parse leaves the tolerances unchanged.
                        If Single.TryParse(AttrDef.AttrValue, NewTolerance) Then
                            For Each Segment As DescriptionSegment In SectionObj.Segments
                                For Each DescItem As DescriptionItem In Segment.Items
                                    DescItem.RoundingTolerance = NewTolerance
                                Next
                            Next
                        End If
                    Case "REPORTASDECIMAL"
                        ValueAsString = AttrDef.AttrValue.ToUpper
                        ' This is cleared for the same reason as in ROUNDVALUES. The
                        ' loop-scoped Nullable would otherwise carry the previous row's value
                        ' into this one.
                        BoolFormat = Nothing
                        If ValueAsString = "TRUE" Then
                            BoolFormat = True
                        ElseIf ValueAsString = "FALSE" Then
                            BoolFormat = False
                        End If
                        If BoolFormat.HasValue Then
                            For Each Segment As DescriptionSegment In SectionObj.Segments
                                For Each DescItem As DescriptionItem In Segment.Items
                                    DescItem.ReportAsDecimal = BoolFormat.Value
                                Next
                            Next
                        End If
                    Case TABLE_SECTION_COMMAND_INCLUDE_SERIES
                        ' Product-only commands on rows for other sections are ignored.
                        If SectionName = PRODUCT_SECTION_NAME Then
                            '-- Set whether the item with key "Series" displays within this group
                            IncludeSectionItem(SectionObj, AttrDef.AttrValue, "Series")
                        End If
                    Case TABLE_SECTION_COMMAND_INCLUDE_PRODUCT_TYPE
                        If SectionName = PRODUCT_SECTION_NAME Then
                            ' Unlike the two flags that follow, FALSE here does clear the
                            ' flag, and a later TRUE row restores it.
                            ValueAsString = AttrDef.AttrValue.ToUpper
                            If ValueAsString = "TRUE" Then
                                IncludeProductType = True
                            ElseIf ValueAsString = "FALSE" Then
                                IncludeProductType = False
                            End If
                            ' Several commands capture the Product section, so only the first
                            ' of them assigns it.
                            If ProductSection Is Nothing Then
                                ProductSection = SectionObj
                            End If
                        End If
                    Case TABLE_SECTION_COMMAND_INCLUDE_SHAPE
                        If SectionName = PRODUCT_SECTION_NAME Then
                            '-- Set whether the item with key "Shape" displays within this group.
                            IncludeSectionItem(SectionObj, AttrDef.AttrValue, "Shape")
                        End If
                    Case TABLE_SECTION_COMMAND_INCLUDE_OA_SIZE
                        If SectionName = PRODUCT_SECTION_NAME Then
                            '-- # Sets whether the item with key "OverallSize" displays within the group in question.
                            IncludeSectionItem(SectionObj, AttrDef.AttrValue, ITEM_KEY_OVERALL_SIZE)
                        End If
                    Case TABLE_SECTION_COMMAND_INCLUDE_OPERATION
                        If SectionName = PRODUCT_SECTION_NAME Then
                            '-- sets whether the item with key "Operation" displays in the group in question.
                            IncludeSectionItem(SectionObj, AttrDef.AttrValue, "Operation")
                        End If
                    Case TABLE_SECTION_COMMAND_SERIES_DISPLAY
                        If SectionName = PRODUCT_SECTION_NAME Then
                            FormatSectionItem(SectionObj, "Series", AttrDef.Attr3, AttrDef.AttrValue)
                        End If
                    Case TABLE_SECTION_COMMAND_SHAPE_DISPLAY
                        If SectionName = PRODUCT_SECTION_NAME Then
                            FormatSectionItem(SectionObj, "Shape", AttrDef.Attr3, AttrDef.AttrValue)
                        End If
                    Case TABLE_SECTION_COMMAND_PRODUCT_TYPE_DISPLAY
                        If SectionName = PRODUCT_SECTION_NAME Then
                            ' Both item keys receive the new text, so the rename holds
                            ' whichever of ProductType or BaseType FormatProductTypeDisplay
                            ' leaves visible.
                            FormatSectionItem(SectionObj, ITEM_KEY_PRODUCT_TYPE, AttrDef.Attr3, AttrDef.AttrValue)
                            FormatSectionItem(SectionObj, ITEM_KEY_BASE_TYPE, AttrDef.Attr3, AttrDef.AttrValue)
                        End If
                    Case TABLE_SECTION_COMMAND_ALWAYS_USE_PRODUCT_TYPE
                        If SectionName = PRODUCT_SECTION_NAME Then
                            ValueAsString = AttrDef.AttrValue.ToUpper
                            If ValueAsString = "TRUE" Then
                                ' Only TRUE is acted on, so once any row sets this flag, a
                                ' later FALSE row cannot clear it.
                                AlwaysUseProductType = True
                            End If
                            If ProductSection Is Nothing Then
                                ProductSection = SectionObj
                            End If
                        End If
                    Case TABLE_SECTION_COMMAND_USE_PRODUCT_TYPE_ON_ONE_WIDE
                        If SectionName = PRODUCT_SECTION_NAME Then
                            ValueAsString = AttrDef.AttrValue.ToUpper
                            If ValueAsString = "TRUE" Then
                                ' Only TRUE is acted on, so once any row sets this flag, a
                                ' later FALSE row cannot clear it.
                                UseProdTypeOn1Wide = True
                            End If
                            If ProductSection Is Nothing Then
                                ProductSection = SectionObj
                            End If
                        End If
                    Case TABLE_SECTION_COMMAND_OPERATION_DISPLAY
                        If SectionName = PRODUCT_SECTION_NAME Then
                            '-- Replaces a specific operation text with a different operation Text.  
                            '   Cross check with text search in process in case of problem.
                            Dim OldText As String = AttrDef.Attr3
                            Dim NewText As String = AttrDef.AttrValue
                            '-- Use Items in segments of group to overwrite the text.
                            Dim OperationItems As List(Of DescriptionItem) = SectionObj.Segments.GetItemsByName("Operation")
                            If OperationItems.Count > 0 Then
                                For Each DescItem As DescriptionItem In OperationItems
                                    ' The display text keeps the [OP_DELIM] token between
                                    ' operation names. Only whole elements that equal Attr3
                                    ' exactly, case included, are replaced. For
                                    ' "Left[OP_DELIM]Right" with Attr3 "Left" and value "L",
                                    ' the result is "L[OP_DELIM]Right", while an element
                                    ' "Lefty" is left alone.
                                    Dim NewItemValue() As String = DescItem.ValueDisplay.Split(New String() {OPERATION_DELIMITER_TOKEN}, StringSplitOptions.None)
                                    '-- For each potential operation name found, check if it is the string
                                    '   to be replaced. If it is:
                                    '     -- Replace it.
                                    '     -- Flag the text as one which has been altered.
                                    Dim TextChanged As Boolean = False
                                    For iName As Integer = 0 To NewItemValue.Length - 1
                                        If NewItemValue(iName) = OldText Then
                                            NewItemValue(iName) = NewText
                                            TextChanged = True
                                        End If
                                    Next
                                    '-- If the text has been altered, rejoin it into a full string.
                                    If TextChanged Then
                                        ' The text is rejoined with the token rather than the
                                        ' configured delimiter. That way the
                                        ' OPERATIONDELIMITER value stored in the section's
                                        ' token replacements still applies to the rewritten
                                        ' text.
                                        DescItem.ValueDisplay = String.Join(OPERATION_DELIMITER_TOKEN, NewItemValue)
                                    End If
                                Next
                            End If
                        End If
                    Case TABLE_SECTION_COMMAND_INCLUDE_MULL_ORIENTATION
                        ' Mull-only commands on rows for other sections are ignored.
                        If SectionName = MULL_SECTION_NAME Then
                            '-- Sets whether the item with key "MullOrientation" displays in the group Mulls.
                            IncludeSectionItem(SectionObj, AttrDef.AttrValue, ITEM_KEY_MULL_ORIENTATION)
                        End If
                    Case TABLE_SECTION_COMMAND_INCLUDE_MULL_OPTION
                        If SectionName = MULL_SECTION_NAME Then
                            '-- Sets whether the item with key "MullOption" displays in the group Mulls.
                            IncludeSectionItem(SectionObj, AttrDef.AttrValue, ITEM_KEY_MULL_OPTION)
                        End If
                    Case TABLE_SECTION_COMMAND_INCLUDE_MULL_TYPE
                        If SectionName = MULL_SECTION_NAME Then
                            '-- Sets whether the item with key "MullType" displays in the group Mulls
                            IncludeSectionItem(SectionObj, AttrDef.AttrValue, ITEM_KEY_MULL_TYPE)
                        End If
                    Case TABLE_SECTION_COMMAND_INCLUDE_MULL_SIZE
                        If SectionName = MULL_SECTION_NAME Then
                            '-- Sets whether the item with key "MullSize" displays in the group Mulls
                            ValueAsString = AttrDef.AttrValue.ToUpper
                            If ValueAsString = "FALSE" Then
                                IncludeMullSize = False
                                ' Only FALSE is acted on. TRUE and any other value leave the
                                ' size shown and do not capture MullSection.
                                MullSection = SectionObj
                            End If
                        End If
                    Case TABLE_SECTION_COMMAND_MULL_VALUE_DISPLAY
                        If SectionName = MULL_SECTION_NAME Then
                            '-- Sets whether the mull answer is displayed in place of the mull size in the group Mulls
                            ValueAsString = AttrDef.AttrValue.ToUpper
                            If ValueAsString = TABLE_SECTION_COMMAND_VALUE_MULL_ANSWER Then
                                SubstituteMullAnswer = True
                                ' The answer replaces the size only if no row set
                                ' INCLUDEMULLSIZE to FALSE, since hiding the size takes
                                ' precedence in SetMullSizeDisplay.
                                MullSection = SectionObj
                            End If
                        End If
                    Case TABLE_SECTION_COMMAND_OPERATION_DELIMITER
                        If SectionName = PRODUCT_SECTION_NAME Then
                            If ProductSection Is Nothing Then
                                ProductSection = SectionObj
                            End If
                            '-- Sets what value to be used in replacing the [OP_DELIM] token in description  formats.
                            '   This token is used when the descriptions require a non-empty item to delineate operations.
                            ' Store the value of the operation delimiter for later recall.
                            OppDelimString = AttrDef.AttrValue
                        End If
                    Case TABLE_SECTION_COMMAND_OVERALL_SIZE_DELIMITER
                        If SectionName = PRODUCT_SECTION_NAME Then
                            If ProductSection Is Nothing Then
                                ProductSection = SectionObj
                            End If
                            '-- # Set the delimiter to be used in replacing the [OASIZE_DELIM] token within product descriptions.
                            ' Store the value of the Overall Size delimiter for later recall. 
                            OASizeDelimString = AttrDef.AttrValue
                        End If
                    Case TABLE_SECTION_COMMAND_ITEM_DELIMITER
                        '-- Sets the value which should be used to delinaate elements of a section.
                        ValueAsString = AttrDef.AttrValue
                        ' SPACE, in any case, becomes an empty string. Any other text,
                        ' including an empty value, is used exactly as given.
                        If ValueAsString.ToUpper = TABLE_SECTION_VALUE_ITEM_DELIMITER_SPACE Then
                            '-- Handle the case where the code intends for the delimiter to be a space. This
                            '   effectively translates to inserting no delimeter between segments.
                            ValueAsString = String.Empty
                        End If
                        For Each Segment As DescriptionSegment In SectionObj.Segments
                            Segment.ItemDelimeter = ValueAsString
                        Next
                    Case "ORDER"
                        '-- Set the output order for the group
                        Dim o As Integer
                        ' Values that are not integers leave the existing order in place.
                        If Integer.TryParse(AttrDef.AttrValue, o) Then
                            SectionObj.Order = o
                        End If
                End Select
            End If
        Next

        '-- If no ProductSection has been assigned, obtain one now.
        If ProductSection Is Nothing Then
            ' Product-type visibility is settled after the loop rather than inside it, so it
            ' reflects every flag row regardless of row order. With no flag rows at all,
            ' ProductType items are hidden and BaseType items are shown.
            ProductSection = SourceDescription.Sections.GetSectionByName(PRODUCT_SECTION_NAME)
        End If

        '-- Next, set properties of the description based upon the information collected in the loop above.

        FormatProductTypeDisplay(ProductSection, IncludeProductType, AlwaysUseProductType, _
            UseProdTypeOn1Wide)

        ' These calls run after the loop, so the last DIMENSIONSEPARATOR and
        ' OPERATIONDELIMITER rows win. Without any such row, the tokens map to "x" and "/".
        ' Nothing is stored when the description has no Product section.
        AddSectionTokenValue(ProductSection, OVERALL_SIZE_DELIMITER_TOKEN, OASizeDelimString)
        AddSectionTokenValue(ProductSection, OPERATION_DELIMITER_TOKEN, OppDelimString)
        ' MullSection stays Nothing unless a Mulls row set INCLUDEMULLSIZE to FALSE or
        ' MULLVALUETYPE to MULLANSWER. Otherwise the mull items keep their existing
        ' visibility.
        SetMullSizeDisplay(MullSection, IncludeMullSize, SubstituteMullAnswer)
    End Sub

#Region "FORMATTING EXCEPTIONS AND FUNCTIONS"

    '-- These functions and procedures provide support for formatting of descriptions and are utilized within 
    '-- the ApplySectionFormattingForFullDescription function.
    ''' <summary>
    ''' Sets the rules for display of the product type, based upon option flag values provided.
    ''' </summary>
    ''' <param name="ProductSection">Product group of the description</param>
    ''' <param name="DisplayProductType">Whether to display product type in the description</param>
    ''' <param name="AlwaysUseProductType">Whether to always use the product type in the description</param>
    ''' <param name="UseProdTypeOn1Wide">Whether to use the product type on single wide products</param>
    ''' <remarks>
    ''' -- This is identified by the section header "Products", with the byte-code "Product".
    ''' </remarks>
    Private Sub FormatProductTypeDisplay( _
            ByVal ProductSection As DescriptionSection, _
            ByVal DisplayProductType As Boolean, _
            ByVal AlwaysUseProductType As Boolean, _
            ByVal UseProdTypeOn1Wide As Boolean)
        ' Precedence is as follows. When display is off, both item kinds are hidden.
        ' AlwaysUseProductType shows ProductType and hides BaseType in every segment.
        ' Otherwise BaseType is shown and ProductType hidden, unless UseProdTypeOn1Wide is
        ' set. A Nothing section changes nothing.
        If ProductSection IsNot Nothing Then
            If DisplayProductType = True Then
                If AlwaysUseProductType = True Then
                    Dim ProductTypeItems As List(Of DescriptionItem) = ProductSection.Segments.GetItemsByName(ITEM_KEY_PRODUCT_TYPE)
                    For Each ProdType As DescriptionItem In ProductTypeItems
                        ProdType.Visible = True
                    Next
                    Dim BaseTypeItems As List(Of DescriptionItem) = ProductSection.Segments.GetItemsByName(ITEM_KEY_BASE_TYPE)
                    For Each BaseType As DescriptionItem In BaseTypeItems
                        BaseType.Visible = False
                    Next
                ElseIf UseProdTypeOn1Wide = False Then
                    Dim ProductTypeItems As List(Of DescriptionItem) = ProductSection.Segments.GetItemsByName(ITEM_KEY_PRODUCT_TYPE)
                    For Each ProdType As DescriptionItem In ProductTypeItems
                        ProdType.Visible = False
                    Next
                    Dim BaseTypeItems As List(Of DescriptionItem) = ProductSection.Segments.GetItemsByName(ITEM_KEY_BASE_TYPE)
                    For Each BaseType As DescriptionItem In BaseTypeItems
                        BaseType.Visible = True
                    Next
                Else
                    For Each ProductSegment As DescriptionSegment In ProductSection.Segments
                        Dim ProductTypeItem As DescriptionItem = ProductSegment.Items.GetItemByName(ITEM_KEY_PRODUCT_TYPE)
                        Dim BaseTypeItem As DescriptionItem = ProductSegment.Items.GetItemByName(ITEM_KEY_BASE_TYPE)
                        ' Windowset segments one unit wide that carry both items switch to
                        ' ProductType, and wider ones show BaseType. All other segments keep
                        ' whatever visibility they already had.
                        If ProductTypeItem IsNot Nothing AndAlso BaseTypeItem IsNot Nothing Then
                            If ProductSegment.KeyType = SegmentKeyType.Windowset Then
                                ' TryCast yields Nothing for a key of another type, which
                                ' skips the segment rather than throwing.
                                Dim ProdWindowset As AWindowset = TryCast(ProductSegment.Key, AWindowset)
                                If ProdWindowset IsNot Nothing AndAlso ProdWindowset.NumberWide = 1 Then
                                    ProductTypeItem.Visible = True
                                    BaseTypeItem.Visible = False
                                ElseIf ProdWindowset IsNot Nothing Then
                                    ProductTypeItem.Visible = False
                                    BaseTypeItem.Visible = True
                                End If
                            End If
                        End If
                    Next
                End If
            Else
                Dim ProductTypeItems As List(Of DescriptionItem) = ProductSection.Segments.GetItemsByName(ITEM_KEY_PRODUCT_TYPE)
                For Each ProdType As DescriptionItem In ProductTypeItems
                    ProdType.Visible = False
                Next
                Dim BaseTypeItems As List(Of DescriptionItem) = ProductSection.Segments.GetItemsByName(ITEM_KEY_BASE_TYPE)
                For Each BaseType As DescriptionItem In BaseTypeItems
                    BaseType.Visible = False
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adjusts the way mulls sizes are displayed, based upon the input information
    ''' </summary>
    ''' <remarks>
    ''' This is identified by the section header "Mulls", with the byte-code "Mulls".
    ''' </remarks>
    Private Sub SetMullSizeDisplay( _
            ByVal MullSection As DescriptionSection, _
            ByVal ShowMullSize As Boolean, _
            ByVal ShowAnswerInsteadOfSize As Boolean)
        ' Hiding the size wins. When ShowMullSize is False, the size items are hidden and
        ' MullValue items are left as they were, even if the answer was requested. When both
        ' flags are True, the answer replaces the size. ShowMullSize True without the answer
        ' flag changes nothing.
        If MullSection IsNot Nothing Then
            If ShowMullSize = True Then
                If ShowAnswerInsteadOfSize = True Then
                    Dim MullAnswerItems As List(Of DescriptionItem) = MullSection.Segments.GetItemsByName(ITEM_KEY_MULL_VALUE)
                    For Each MullAnswerItem As DescriptionItem In MullAnswerItems
                        MullAnswerItem.Visible = True
                    Next
                    Dim MullSizeItems As List(Of DescriptionItem) = MullSection.Segments.GetItemsByName(ITEM_KEY_MULL_SIZE)
                    For Each MullSizeItem As DescriptionItem In MullSizeItems
                        MullSizeItem.Visible = False
                    Next
                End If
            Else
                Dim MullSizeItems As List(Of DescriptionItem) = MullSection.Segments.GetItemsByName(ITEM_KEY_MULL_SIZE)
                For Each MullSizeItem As DescriptionItem In MullSizeItems
                    MullSizeItem.Visible = False
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the indicated Token and replacement value to the Description Section's Token Replacements 
    ''' Dictionary.
    ''' </summary>
    ''' <param name="Section">Description Section to be affected.</param>
    ''' <param name="Token">Token to be examined in inserted.</param>
    ''' <param name="Replacement">Value to be inserted.</param>
    Private Sub AddSectionTokenValue(ByVal Section As DescriptionSection, _
                ByVal Token As String, _
                ByVal Replacement As String)
        If Section IsNot Nothing Then
            Dim TokenValues As Dictionary(Of String, String) = Section.TokenReplacements
            ' Dictionary.Add throws on an existing key, so an existing token is overwritten
            ' instead. Calling again with the same token replaces the earlier value.
            If TokenValues.ContainsKey(Token) Then
                TokenValues(Token) = Replacement
            Else
                TokenValues.Add(Token, Replacement)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the visibility of all items with the indicated name within the section.
    ''' </summary>
    ''' <param name="IncludeValue">String passed via the Attr value should be either "TRUE", "FALSE" or some 
    ''' other value, in which case the visibility is left unchanged.</param>
    ''' <param name="ItemName">Name of the item to have its visibility adjusted. </param>
    Private Sub IncludeSectionItem( _
            ByVal Section As DescriptionSection, _
            ByVal IncludeValue As String, _
            ByVal ItemName As String)
        ' Section must not be Nothing, and callers pass a section that was already found. The
        ' value is matched without regard to case. Values other than TRUE and FALSE leave
        ' every item unchanged.
        IncludeValue = IncludeValue.ToUpper
        Dim IncludeBool As Nullable(Of Boolean) = Nothing
        If IncludeValue = "TRUE" Then
            IncludeBool = True
        ElseIf IncludeValue = "FALSE" Then
            IncludeBool = False
        End If
        '-- Set whether the items with the indicated name display within this group
        If IncludeBool.HasValue Then
            Dim SeriesItems As List(Of DescriptionItem) = Section.Segments.GetItemsByName(ItemName)
            For Each Item As DescriptionItem In SeriesItems
                Item.Visible = IncludeBool.Value
            Next
        End If
    End Sub

    ''' <summary>
    ''' Replaces the ItemDisplay for all iterations of a specifically identified items to the newly provided string.
    ''' </summary>
    ''' <param name="Section">Name of the section to be altered.</param>
    ''' <param name="ItemName">Name of the item to be searched for and altered.</param>
    ''' <param name="ValueIDCheck">String which identifies the value to be altered.</param>
    ''' <param name="NewValueDisplay">String with which to replace elements identified by the ValueID argument</param>
    Private Sub FormatSectionItem(ByVal Section As DescriptionSection, _
            ByVal ItemName As String, ByVal ValueIDCheck As String, _
            ByVal NewValueDisplay As String)
        ' ValueID is compared exactly, case included, and every matching item in every segment
        ' is rewritten. Items with other IDs keep their text. Section must not be Nothing.
        Dim SeriesItems As List(Of DescriptionItem) = Section.Segments.GetItemsByName(ItemName)
        For Each Item As DescriptionItem In SeriesItems
            If Item.ValueID = ValueIDCheck Then
                Item.ValueDisplay = NewValueDisplay
            End If
        Next
    End Sub

#End Region

End Class
