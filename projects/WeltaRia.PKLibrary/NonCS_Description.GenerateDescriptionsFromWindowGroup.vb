' Builds the text descriptions for a window group and writes them back into the group's report
' values. GenerateDescriptionsFromWindowGroup wraps the group in a DescriptionSource, passes it to
' ModifyDescriptionSource, then runs a fixed pipeline: define the descriptions (one standard
' description plus any ancillary ones), build their items, modify them, and print them. Building
' walks windowsets, window group dimensions, windows, wrappings, mulls and static text, in that
' order. Full descriptions get every product item in one product section, while other descriptions
' get each product item in its own section, and only when they use that item. The generated texts
' are copied into ReportValues by name, and the entry at index 0 becomes the short description.
Imports System.Text

Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

#Region "Constant Definitions"
    'Section Names

    'Item Keys

    'Item Displays

    'Full Description Answer To Exclude

    'Token Replacements

    'Line Item Description Field
#End Region

    'Main Functions-----------------------------------------------------------------------------------------------------

    Public Overridable Sub GenerateDescriptionsFromWindowGroup(ByVal sourceWindowGroup As AWindowGroup)

        ' The source is created from the group and adjusted by ModifyDescriptionSource before any
        ' description is generated, so changes made there affect every step below.
        Dim DescriptionSource As New DescriptionSource(sourceWindowGroup)
        ModifyDescriptionSource(DescriptionSource, sourceWindowGroup)
        ' A new PKDataAccess bound to this library instance is made on each call and handed to
        ' every description that gets defined.
        GenerateDescriptionsFromSource(DescriptionSource, New PKDataAccess(Me))

        ' Stuff the generated descriptions back into the WindowGroup's report values.
        For Each desc As Description In DescriptionSource.GeneratedDescriptions
            ' Each generated description is stored under its own name, so one call yields one
            ' report value per generated description name.
            SharedLibrary.SetNameValueSafe(sourceWindowGroup.ReportValues, desc.Name, desc.Text)
        Next

        ' Stuff the first report value into the ShortDescription
        If sourceWindowGroup.ReportValues.Count > 0 Then
            ' ShortDescription takes whatever entry sits at index 0 after the loop above, which is
            ' not necessarily one written by this call if ReportValues already held entries.
            sourceWindowGroup.ShortDescription = sourceWindowGroup.ReportValues(0).Value
        Else
            ' With no report values at all, the short description is cleared rather than left at
            ' its old value.
            sourceWindowGroup.ShortDescription = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Runs define, build, modify and print in that order; each later step expects the sections and
    ''' items filled by the steps before it.
    ''' </summary>
    Protected Sub GenerateDescriptionsFromSource(ByVal Source As DescriptionSource, ByVal DescDataAccess As PKDataAccess)
        Dim DescriptionSectionsToPopulate As DescriptionList = DefineDescriptions(Source, DescDataAccess)

        ' When DefineDescriptions returns an empty list (for example when a depth setting fails to
        ' parse), no build, modify or print step runs.
        If DescriptionSectionsToPopulate.Count > 0 Then
            BuildDescriptions(DescriptionSectionsToPopulate, Source)
            ModifyDescriptions(DescriptionSectionsToPopulate, Source)
            PrintDescriptions(DescriptionSectionsToPopulate, Source)
        End If
    End Sub

    'Main Functions - Build Functions-----------------------------------------------------------------------------------

    Private Function DefineDescriptions(ByVal Source As DescriptionSource, ByVal DescDataAccess As PKDataAccess) As DescriptionList
        ' These integers receive the parsed values of the string settings below and are only
        ' meaningful when every TryParse succeeds.
        Dim IncludeCategory As Integer
        Dim QuestionSubSectionMaxDepth As Integer
        Dim MainDescriptionSectionMaxDepth As Integer
        Dim AnswerSubSectionMaxDepth As Integer
        Dim DescriptionsToPopulate As New DescriptionList

        ' Settings are held as strings and parsed below: "7", "8" and "9" become the three depths
        ' and "-1" becomes the include category.
        Dim MainDescriptionSectionMaxDepthSetting As String = "7"
        Dim AnswerSubSectionMaxDepthSetting As String = "8"
        Dim QuestionSubSectionMaxDepthSetting As String
        Dim IncludeCategorySetting As String
        QuestionSubSectionMaxDepthSetting = "9"
        IncludeCategorySetting = "-1"

        'Issue 198
        Dim StandardDescription As Description

        ' All four settings must parse and the main depth must be above zero; otherwise the empty
        ' list is returned. With the values above, 7 > 0, so the branch is taken.
        If Integer.TryParse(MainDescriptionSectionMaxDepthSetting, MainDescriptionSectionMaxDepth) AndAlso MainDescriptionSectionMaxDepth > 0 AndAlso _
           Integer.TryParse(AnswerSubSectionMaxDepthSetting, AnswerSubSectionMaxDepth) AndAlso _
           Integer.TryParse(QuestionSubSectionMaxDepthSetting, QuestionSubSectionMaxDepth) AndAlso _
           Integer.TryParse(IncludeCategorySetting, IncludeCategory) Then

            'The main description is obviously not a delta description.
            StandardDescription = New Description(STANDARD_DESCRIPTION_NAME, MainDescriptionSectionMaxDepth, AnswerSubSectionMaxDepth, QuestionSubSectionMaxDepth, IncludeCategory, DescDataAccess)
            ' Restricted units are applied before the description is added, so later build steps
            ' see them.
            SetRestrictedUnits(StandardDescription, Source)

            DescriptionsToPopulate.Add(StandardDescription)

            'Issue 23 Now we have a standard desc just look up the ancillaries
            '---------------------------------------------------------------------------
            Dim ancillaryDescriptionsToCreate As Dictionary(Of String, Dictionary(Of Integer, Integer))
            ' The standard description reports which ancillary descriptions it needs, as a map
            ' from description name to a small map of integer positions to integer values.
            ancillaryDescriptionsToCreate = StandardDescription.GetOtherDescriptionsToCreate()

            Dim ancillaryDescription As Description
            ' Only names returned by GetOtherDescriptionsToCreate for this source that also appear
            ' in the standard description's map are created.
            For Each descriptionName As String In GetOtherDescriptionsToCreate(Source, ancillaryDescriptionsToCreate.Keys.ToList())
                If ancillaryDescriptionsToCreate.Keys.Contains(descriptionName) Then
                    ' A map of four entries supplies the values at positions 0 to 3 in the same
                    ' order as the standard description's four numeric arguments; a map of two
                    ' entries uses the two-value constructor; any other size is skipped and no
                    ' description is added.
                    If ancillaryDescriptionsToCreate(descriptionName).Count = 4 Then
                        ancillaryDescription = New Description(descriptionName, ancillaryDescriptionsToCreate(descriptionName)(0), ancillaryDescriptionsToCreate(descriptionName)(1), ancillaryDescriptionsToCreate(descriptionName)(2), ancillaryDescriptionsToCreate(descriptionName)(3), DescDataAccess)
                    ElseIf ancillaryDescriptionsToCreate(descriptionName).Count = 2 Then
                        ancillaryDescription = New Description(descriptionName, ancillaryDescriptionsToCreate(descriptionName)(0), ancillaryDescriptionsToCreate(descriptionName)(1), DescDataAccess)
                    Else
                        Continue For
                    End If
                    ' Ancillary descriptions get the same restricted-unit treatment as the
                    ' standard one before being added.
                    SetRestrictedUnits(ancillaryDescription, Source)
                    DescriptionsToPopulate.Add(ancillaryDescription)
                End If
            Next

            ' When no ancillary description carries the line item field name, the standard
            ' description is marked to serve as the line item description instead.
            If Not DescriptionsToPopulate.ContainsKey(LINE_ITEM_DESCRIPTION_FIELD_NAME) Then
                StandardDescription.IsLineItemDescription = True
            End If
        End If

        Return DescriptionsToPopulate
    End Function

    ''' <summary>
    ''' Fills every description with items in a fixed order: windowsets, window group dimensions,
    ''' windows, wrappings, mulls and static text; the line feed reset at the end runs only after
    ''' all sections exist.
    ''' </summary>
    Private Sub BuildDescriptions(ByVal Descriptions As DescriptionList, ByVal Source As DescriptionSource)

        'Product Sections.  These sections are built from QIDs and string literals.
        '---------------------------------------------------------------------------------------------------------------------
        For index As Integer = 0 To Source.Windowsets.Count - 1
            Dim windowset As AWindowset = Source.Windowsets(index)
            ' Segment numbers are 1-based, so the first windowset is segment 1; window group
            ' dimensions use segment 0.
            Dim windowsetNumber As Integer = index + 1

            'Item data...
            AddProductData(Descriptions, windowset, windowsetNumber, Source)

            'Dimension data...
            AddWindowsetDimensionData(Descriptions, windowset, windowsetNumber)
        Next

        'The windowgroup dimensions should really only be once per description at the main level
        'Jira 371 - Windowgroup dimensions are a part of the full part numbers, so they should be added to all descriptions.
        AddWindowGroupDimensionData(Descriptions, Source)

        '  The windows and any product question information.
        '-------------------------------------------------------
        Dim i As Integer
        ' Windows are numbered from 1 in the order of Source.Windows, and that number is the
        ' segment key for their dimension, question and grille data.
        For i = 0 To Source.Windows.Count - 1
            Dim window As AWindow = Source.Windows(i)
            Dim ii As Integer = i + 1


            'Dimensions 
            Dim windowsStack As New Stack(Of KeyValuePair(Of AWindow, Integer))
            ' Each add call gets its own new empty stack, so the window chain built while walking
            ' dimensions does not carry over into the question walk.
            AddWindowDimensionData(Descriptions, window, ii, windowsStack)

            'Window Questions
            windowsStack = New Stack(Of KeyValuePair(Of AWindow, Integer))
            ' The stack is replaced, not cleared, before the question walk, so this call starts
            ' with an empty window chain just as the dimension walk did.
            AddWindowQuestionData(Descriptions, window, ii, windowsStack)

            AddGrilleData(Descriptions, window, ii)
        Next

        '  Process the wrappings, adding the question group information to the description.
        '--------------------------------------------------------------------------------------
        For i = 0 To Source.Wrappings.Count - 1
            Dim wrap As AVSAWrapping = Source.Wrappings(i)
            For Each qGrp As QuestionGroup In wrap.QuestionGroups
                ' Every question group of one wrapping shares the same 1-based wrapping number.
                AddWrappingQuestionData(Descriptions, qGrp, wrap, i + 1)
            Next
        Next

        '  The Mulls.
        '----------------------------------
        For i = 0 To Source.Mulls.Count - 1
            ' Add the data for the mull.
            '--------------------------------
            AddMullData(Descriptions, Source.Mulls(i), i + 1)
        Next

        '  The static text items.
        '--------------------------------------
        AddStaticText(Descriptions)

        ' Descriptions that are not full descriptions have their segments joined with no line
        ' feeds, so each prints as continuous text.
        For Each desc As Description In Descriptions
            If Not desc.IsFullDescription Then
                For Each descSect As DescriptionSection In desc.Sections
                    descSect.LineFeedsBetweenSegments = 0
                Next
            End If
        Next
    End Sub

    'Build Functions - Add Product Item Data----------------------------------------------------------------------------

    Private Sub AddProductData(ByVal Descriptions As DescriptionList, ByVal SourceWindowset As AWindowset, ByVal WindowsetIndex As Integer, ByVal Source As DescriptionSource)
        'Make Visible Variables
        Dim OperationVisible As Boolean
        ' UnitTypeVisible and OperationVisible are set by reference by the two helper calls below;
        ' their starting values are what those helpers leave in place when they do not assign.
        Dim UnitTypeVisible As Boolean

        Dim FacingType As FacingTypes
        Dim ShapeType As WindowTypes

        Dim SegmentKey As Integer

        Dim SingleWindowsWindowList As WindowList
        Dim TempWindow As AWindow = Nothing
        SingleWindowsWindowList = New WindowList

        ' With full windowsets every window of the set is used and the first window supplies the
        ' display names; otherwise only windows also listed in the source are used, and the first
        ' of those supplies the names.
        If Source.ContainsFullWindowsets = True Then
            TempWindow = SourceWindowset.Windows(0)
            SingleWindowsWindowList.AddRange(SourceWindowset.Windows)
        Else
            For Each window As AWindow In SourceWindowset.Windows
                If Source.Windows.Contains(window) Then
                    If TempWindow Is Nothing Then TempWindow = window
                    SingleWindowsWindowList.Add(window)
                End If
            Next
        End If

        'Collect Data
        Dim TempBaseType As String
        Dim BaseTypeDisplay As String
        Dim TempProductConfiguration As String
        Dim ProductConfigurationDisplay As String
        Dim TempFacing As String
        Dim TempOperationConfiguration As String
        Dim TempOverallSize As String
        Dim TempProductType As String
        Dim ProductTypeDisplay As String
        Dim SeriesDisplay As String
        Dim TempShape As String
        Dim ShapeDisplay As String
        Dim TempUnitType As String

        ' Each translation key is the template type's numeric value, an underscore, then the ID;
        ' for a series ID of 12 it is the Series enum value followed by "_12".
        SeriesDisplay = DataAccess.TranslateMessage(TempWindow.SeriesDisplayName, String.Format("{0:d}_{1}", TemplateTypes.Series, TempWindow.SeriesID), TranslationTables.UserSpecifiedLabels, "DisplayName")
        TempProductType = TempWindow.ProductType.ToString()
        ProductTypeDisplay = DataAccess.TranslateMessage(BreakSentenceCaseString(TempWindow.ProductTypeDisplayName), String.Format("{0:d}_{1}", TemplateTypes.Product, TempWindow.ProductTypeID), TranslationTables.UserSpecifiedLabels, "DisplayName")
        TempBaseType = TempWindow.BaseProductType.ToString()
        BaseTypeDisplay = DataAccess.TranslateMessage(BreakSentenceCaseString(TempWindow.BaseProductTypeDisplayName), String.Format("{0:d}_{1}", TemplateTypes.BaseProductType, TempWindow.BaseProductTypeID), TranslationTables.UserSpecifiedLabels, "DisplayName")
        ' The shape key comes from the windowset, while the shape display name comes from the
        ' representative window.
        ShapeType = SourceWindowset.Shape
        TempShape = SourceWindowset.Shape.ToString()
        ShapeDisplay = DataAccess.TranslateMessage(BreakSentenceCaseString(TempWindow.ShapeDisplayName), String.Format("{0:d}_{1}", TemplateTypes.Shape, TempWindow.ShapeID), TranslationTables.UserSpecifiedLabels, "DisplayName")
        TempProductConfiguration = SourceWindowset.ProductConfiguration.ToString()
        ProductConfigurationDisplay = DataAccess.TranslateMessage(BreakSentenceCaseString(TempWindow.ProductConfigurationDisplayName), String.Format("{0:d}_{1}", TemplateTypes.ProductConfiguration, TempWindow.ProductConfigurationID), TranslationTables.UserSpecifiedLabels, "DisplayName")
        ' The unit type helper leaves the flag at False when the unit type question group,
        ' question or answer is missing.
        UnitTypeVisible = False
        TempUnitType = GetUnitTypeFromWindow(TempWindow, UnitTypeVisible)
        ' Starts True, but GetOperationConfiguration always overwrites it with whether every
        ' window gave a shown, non-blank operation answer.
        OperationVisible = True

        TempOperationConfiguration = GetOperationConfiguration(SingleWindowsWindowList, OperationVisible)

        TempOverallSize = String.Empty
        ' Full windowsets report their own width and height; otherwise the size is the bounding
        ' box of only the included windows.
        If Source.ContainsFullWindowsets = True Then
            TempOverallSize = GetOverallSizeByWindowsetProperties(SourceWindowset)
        Else
            TempOverallSize = GetOverallSizeByWindowList(SingleWindowsWindowList)
        End If

        'Determine Facing
        FacingType = SourceWindowset.Facing
        ' Facing stays the literal "None" unless the windowset faces left or right, in which case
        ' a translated message is used, with the enum name passed as the second argument.
        TempFacing = "None"
        Select Case FacingType
            Case FacingTypes.Left
                TempFacing = DataAccess.GetStandardPKMessageTranslation(149, FacingType.ToString)
            Case FacingTypes.Right
                TempFacing = DataAccess.GetStandardPKMessageTranslation(150, FacingType.ToString)
        End Select

        ' The product segment key is the 1-based windowset index passed in by BuildDescriptions.
        SegmentKey = WindowsetIndex

        ' Item Data for FULL Descriptions
        For Each Description As Description In Descriptions
            ' Full descriptions receive all nine product items in the main product section.
            ' Series, base type and overall size are shown; product type, facing and product
            ' configuration are hidden; shape is shown unless it is Opening; unit type and
            ' operation follow the computed flags.
            If Description.IsFullDescription Then

                Description.AddItem(PRODUCT_SECTION_NAME, PRODUCT_SECTION_NAME, Nothing, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, "Series", SeriesDisplay, "Series", SeriesDisplay, True, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                Description.AddItem(PRODUCT_SECTION_NAME, PRODUCT_SECTION_NAME, Nothing, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, ITEM_KEY_PRODUCT_TYPE, TempProductType, ITEM_DISPLAY_PRODUCT_TYPE, ProductTypeDisplay, False, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                Description.AddItem(PRODUCT_SECTION_NAME, PRODUCT_SECTION_NAME, Nothing, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, ITEM_KEY_BASE_TYPE, TempBaseType, ITEM_DISPLAY_BASE_TYPE, BaseTypeDisplay, True, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                Description.AddItem(PRODUCT_SECTION_NAME, PRODUCT_SECTION_NAME, Nothing, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, "Shape", TempShape, "Shape", ShapeDisplay, ShapeType <> WindowTypes.Opening, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                Description.AddItem(PRODUCT_SECTION_NAME, PRODUCT_SECTION_NAME, Nothing, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, ITEM_KEY_UNIT_TYPE, TempUnitType, ITEM_DISPLAY_UNIT_TYPE, TempUnitType, UnitTypeVisible, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                Description.AddItem(PRODUCT_SECTION_NAME, PRODUCT_SECTION_NAME, Nothing, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, "Operation", TempOperationConfiguration, "Operation", TempOperationConfiguration, OperationVisible, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                Description.AddItem(PRODUCT_SECTION_NAME, PRODUCT_SECTION_NAME, Nothing, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, ITEM_KEY_OVERALL_SIZE, TempOverallSize, ITEM_DISPLAY_OVERALL_SIZE, TempOverallSize, True, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                Description.AddItem(PRODUCT_SECTION_NAME, PRODUCT_SECTION_NAME, Nothing, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, "Facing", TempFacing, "Facing", TempFacing, False, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                Description.AddItem(PRODUCT_SECTION_NAME, PRODUCT_SECTION_NAME, Nothing, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, ITEM_KEY_PRODUCT_CONFIG, TempProductConfiguration, ITEM_DISPLAY_PRODUCT_CONFIG, ProductConfigurationDisplay, False, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)

            Else
                ' For other descriptions, each item is added only when UsesItem reports the
                ' description uses it in the product section. It goes into its own partial
                ' section, always visible, with SectionNumber handed to AddItem.
                Dim SectionNumber As Integer = 0

                If Description.UsesItem(PRODUCT_SECTION_NAME, "Series", SectionNumber) Then
                    Description.AddItem(PARTIAL_DESC_PRODUCT_SERIES_SECTION_NAME, PARTIAL_DESC_PRODUCT_SERIES_SECTION_NAME, SectionNumber, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, "Series", SeriesDisplay, "Series", SeriesDisplay, True, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                End If

                ' SectionNumber is reset to 0 before each lookup, so a number from the previous
                ' item's lookup is never reused for the next one.
                SectionNumber = 0
                If Description.UsesItem(PRODUCT_SECTION_NAME, ITEM_KEY_PRODUCT_TYPE, SectionNumber) Then
                    Description.AddItem(PARTIAL_DESC_PRODUCT_PRODUCT_TYPE_SECTION_NAME, PARTIAL_DESC_PRODUCT_PRODUCT_TYPE_SECTION_NAME, SectionNumber, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, ITEM_KEY_PRODUCT_TYPE, TempProductType, ITEM_DISPLAY_PRODUCT_TYPE, ProductTypeDisplay, True, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                End If

                SectionNumber = 0
                If Description.UsesItem(PRODUCT_SECTION_NAME, ITEM_KEY_BASE_TYPE, SectionNumber) Then
                    Description.AddItem(PARTIAL_DESC_PRODUCT_BASE_TYPE_SECTION_NAME, PARTIAL_DESC_PRODUCT_BASE_TYPE_SECTION_NAME, SectionNumber, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, ITEM_KEY_BASE_TYPE, TempBaseType, ITEM_DISPLAY_BASE_TYPE, BaseTypeDisplay, True, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                End If

                SectionNumber = 0
                If Description.UsesItem(PRODUCT_SECTION_NAME, "Shape", SectionNumber) Then
                    Description.AddItem(PARTIAL_DESC_PRODUCT_SHAPE_SECTION_NAME, PARTIAL_DESC_PRODUCT_SHAPE_SECTION_NAME, SectionNumber, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, "Shape", TempShape, "Shape", ShapeDisplay, True, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                End If

                SectionNumber = 0
                If Description.UsesItem(PRODUCT_SECTION_NAME, ITEM_KEY_UNIT_TYPE, SectionNumber) Then
                    Description.AddItem(PARTIAL_DESC_PRODUCT_UNIT_TYPE_SECTION_NAME, PARTIAL_DESC_PRODUCT_UNIT_TYPE_SECTION_NAME, SectionNumber, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, ITEM_KEY_UNIT_TYPE, TempUnitType, ITEM_DISPLAY_UNIT_TYPE, TempUnitType, True, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                End If

                SectionNumber = 0
                If Description.UsesItem(PRODUCT_SECTION_NAME, "Operation", SectionNumber) Then
                    Description.AddItem(PARTIAL_DESC_PRODUCT_OPERATION_SECTION_NAME, PARTIAL_DESC_PRODUCT_OPERATION_SECTION_NAME, SectionNumber, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, "Operation", TempOperationConfiguration, "Operation", TempOperationConfiguration, True, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                    ' The operation text is joined with OPERATION_DELIMITER_TOKEN; this
                    ' replacement makes the partial section print it with "/", so two answers
                    ' print as "first/second".
                    Dim descSect As DescriptionSection = Description.Sections.GetSectionByName(PARTIAL_DESC_PRODUCT_OPERATION_SECTION_NAME)
                    If descSect IsNot Nothing Then
                        descSect.AddTokenReplacement(OPERATION_DELIMITER_TOKEN, "/")
                    End If
                End If

                SectionNumber = 0
                If Description.UsesItem(PRODUCT_SECTION_NAME, ITEM_KEY_OVERALL_SIZE, SectionNumber) Then
                    Description.AddItem(PARTIAL_DESC_PRODUCT_OVERALL_SIZE_SECTION_NAME, PARTIAL_DESC_PRODUCT_OVERALL_SIZE_SECTION_NAME, SectionNumber, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, ITEM_KEY_OVERALL_SIZE, TempOverallSize, ITEM_DISPLAY_OVERALL_SIZE, TempOverallSize, True, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                    ' Overall size is built as width, token, height; this replacement prints a 36
                    ' by 48 size as "36x48" in the partial section.
                    Dim descSect As DescriptionSection = Description.Sections.GetSectionByName(PARTIAL_DESC_PRODUCT_OVERALL_SIZE_SECTION_NAME)
                    If descSect IsNot Nothing Then
                        descSect.AddTokenReplacement(OVERALL_SIZE_DELIMITER_TOKEN, "x")
                    End If
                End If

                SectionNumber = 0
                If Description.UsesItem(PRODUCT_SECTION_NAME, "Facing", SectionNumber) Then
                    Description.AddItem(PARTIAL_DESC_PRODUCT_FACING_SECTION_NAME, PARTIAL_DESC_PRODUCT_FACING_SECTION_NAME, SectionNumber, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, "Facing", TempFacing, "Facing", TempFacing, True, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                End If

                SectionNumber = 0
                If Description.UsesItem(PRODUCT_SECTION_NAME, ITEM_KEY_PRODUCT_CONFIG, SectionNumber) Then
                    Description.AddItem(PARTIAL_DESC_PRODUCT_PRODUCT_CONFIG_SECTION_NAME, PARTIAL_DESC_PRODUCT_PRODUCT_CONFIG_SECTION_NAME, SectionNumber, SourceWindowset, SegmentKeyType.Windowset, SegmentKey, ITEM_KEY_PRODUCT_CONFIG, TempProductConfiguration, ITEM_DISPLAY_PRODUCT_CONFIG, ProductConfigurationDisplay, True, ItemDisplayType.ValueOnly, Nothing, ItemType.Product)
                End If
            End If
        Next

    End Sub


    ''' <summary>
    ''' Reads the unit type answer from the question group and question both keyed by
    ''' ITEM_DISPLAY_UNIT_TYPE. Returns an empty string if the group, question or answer is missing,
    ''' and in that case does not touch Visible.
    ''' </summary>
    Private Function GetUnitTypeFromWindow(ByVal SourceWindow As AWindow, ByRef Visible As Boolean) As String
        Dim UnitTypeQuestionGrp As QuestionGroup
        Dim ReturnValue As String = String.Empty
        UnitTypeQuestionGrp = SourceWindow.QuestionGroups.Item(ITEM_DISPLAY_UNIT_TYPE)

        If UnitTypeQuestionGrp IsNot Nothing Then
            Dim UnitTypeQuestion As Question = UnitTypeQuestionGrp.Questions.Item(ITEM_DISPLAY_UNIT_TYPE)
            If UnitTypeQuestion IsNot Nothing Then
                If UnitTypeQuestion.CurrentAnswer IsNot Nothing Then
                    ReturnValue = UnitTypeQuestion.CurrentAnswer.DisplayName
                    ' Visible only when the question is visible or forced shown by common logic,
                    ' and the answer text does not contain the excluded full-description answer.
                    If (UnitTypeQuestion.Visible OrElse UnitTypeQuestion.CommonLogicValue = CommonLogicValues.Show) AndAlso Not ReturnValue.Contains(FULL_DESC_UNIT_TYPE_ANSWER_TO_EXCLUDE) Then
                        Visible = True
                    Else
                        Visible = False
                    End If
                    ' A shown "Replacement Part Location" answer is appended after a space,
                    ' whether or not the unit type itself is visible.
                    Dim ReplacementLocationQuestion As Question = UnitTypeQuestionGrp.Questions.Item("Replacement Part Location")
                    If ReplacementLocationQuestion IsNot Nothing Then
                        If ReplacementLocationQuestion.Visible OrElse ReplacementLocationQuestion.CommonLogicValue = CommonLogicValues.Show Then
                            If ReplacementLocationQuestion.CurrentAnswer IsNot Nothing Then
                                ReturnValue &= " " & ReplacementLocationQuestion.CurrentAnswer.DisplayName
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Joins the operation answers of the given windows in list order, separated by
    ''' OPERATION_DELIMITER_TOKEN. Visible ends True only if every window had a visible or shown
    ''' operation question with a non-blank answer; an empty list gives "" and True.
    ''' </summary>
    Private Function GetOperationConfiguration(ByVal Windows As WindowList, ByRef Visible As Boolean) As String
        Dim AllWindowsVisible As Boolean
        Dim ReturnText As New StringBuilder
        AllWindowsVisible = True

        For Each CurrentWindow As AWindow In Windows
            Dim OperationQuestion As Question = SharedLibrary.GetOperationQuestion(CurrentWindow)
            ' A window whose operation question is missing or hidden adds no text but makes
            ' Visible False; the other windows are still joined.
            If OperationQuestion IsNot Nothing AndAlso (OperationQuestion.Visible OrElse OperationQuestion.CommonLogicValue = CommonLogicValues.Show) Then
                Dim OperationAnswer As Answer = OperationQuestion.CurrentAnswer
                If OperationAnswer IsNot Nothing AndAlso OperationAnswer.DisplayName.Trim <> String.Empty Then
                    ' The delimiter goes only between answers, so three answers give answer,
                    ' token, answer, token, answer with no leading or trailing token.
                    If ReturnText.Length > 0 Then ReturnText.Append(OPERATION_DELIMITER_TOKEN)
                    ReturnText.Append(OperationAnswer.DisplayName)
                Else
                    AllWindowsVisible = False
                End If
            Else
                AllWindowsVisible = False
            End If
        Next
        Visible = AllWindowsVisible
        Return ReturnText.ToString
    End Function

    ''' <summary>
    ''' Formats the windowset's own width and height with default ToString formatting, separated by
    ''' OVERALL_SIZE_DELIMITER_TOKEN.
    ''' </summary>
    Private Function GetOverallSizeByWindowsetProperties(ByVal SourceWindowset As AWindowset) As String
        Dim SizeInfo As New StringBuilder
        SizeInfo.Append(SourceWindowset.Width.ToString())
        SizeInfo.Append(OVERALL_SIZE_DELIMITER_TOKEN)
        SizeInfo.Append(SourceWindowset.Height.ToString())
        Return SizeInfo.ToString()
    End Function

    ''' <summary>
    ''' Computes the bounding box of the windows: the smallest start and largest end on each axis.
    ''' Windows spanning X 0 to 30 and 30 to 60, and Y 0 to 40, give width 60 and height 40.
    ''' </summary>
    Private Function GetOverallSizeByWindowList(ByVal Windows As WindowList) As String
        Dim SizeInfo As New StringBuilder
        Dim Height As Single
        Dim Width As Single
        ' Minimums start at Single.MaxValue and maximums at Single.MinValue, so the first window
        ' always replaces all four.
        Dim MinX As Single = Single.MaxValue
        Dim MaxX As Single = Single.MinValue
        Dim MinY As Single = Single.MaxValue
        Dim MaxY As Single = Single.MinValue
        For Each SourceWindow As AWindow In Windows
            If SourceWindow.StartX < MinX Then MinX = SourceWindow.StartX
            If SourceWindow.EndX > MaxX Then MaxX = SourceWindow.EndX
            If SourceWindow.StartY < MinY Then MinY = SourceWindow.StartY
            If SourceWindow.EndY > MaxY Then MaxY = SourceWindow.EndY
        Next
        Width = MaxX - MinX
        Height = MaxY - MinY
        SizeInfo.Append(Width.ToString())
        SizeInfo.Append(OVERALL_SIZE_DELIMITER_TOKEN)
        SizeInfo.Append(Height.ToString())
        Return SizeInfo.ToString()
    End Function

    ''' <summary>
    ''' Adds window group dimensions only when the source is a window group and at least one
    ''' description exists; every dimension goes to every description, not just applicable ones.
    ''' </summary>
    Private Sub AddWindowGroupDimensionData(ByVal descriptions As DescriptionList, ByVal source As DescriptionSource)
        'Windowgroups are only at the main description level.  They're added to every description.
        'JIRA 371
        If source.SourceType = DescriptionSourceType.Windowgroup _
        AndAlso descriptions.Count > 0 Then

            'The windowgroup dimensions should really only be once per description at the main level
            Dim windowgroup As AWindowGroup = DirectCast(source.Source, AWindowGroup)
            For Each dim1 As Dimension In windowgroup.Dimensions
                For Each desc As Description In descriptions
                    ' Each call gets segment key 0, a new empty window stack and no parent, since
                    ' window group dimensions sit above any window.
                    desc.AddDimension(WINDOWGROUP_DIMENSIONS_SECTION_NAME, windowgroup, SegmentKeyType.Windowgroup, 0, dim1, New Stack(Of KeyValuePair(Of AWindow, Integer)), Nothing, False)
                Next
            Next

        End If
    End Sub

    ''' <summary>
    ''' Unlike window group dimensions, windowset dimensions go only to the descriptions
    ''' GetApplicableDescriptions returns for this windowset, keyed by the 1-based windowset index.
    ''' </summary>
    Private Sub AddWindowsetDimensionData(ByVal Descriptions As DescriptionList, ByVal SourceWindowset As AWindowset, ByVal WindowsetIndex As Integer)
        'Get Applicable Descriptions
        Dim TempDescriptions As DescriptionList = GetApplicableDescriptions(Descriptions, SourceWindowset)
        'Add Data
        If TempDescriptions.Count > 0 Then
            For Each Dimension As Dimension In SourceWindowset.Dimensions
                For Each Description As Description In TempDescriptions
                    ' Every dimension is added to each applicable description with its own fresh
                    ' empty window stack.
                    Description.AddDimension(WINDOWSET_DIMENSIONS_SECTION_NAME, SourceWindowset, SegmentKeyType.Windowset, WindowsetIndex, Dimension, New Stack(Of KeyValuePair(Of AWindow, Integer)), Nothing, False)
                Next
            Next
        End If
    End Sub

End Class
