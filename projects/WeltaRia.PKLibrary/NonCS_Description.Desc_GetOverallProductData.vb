' Builds the text description lines for a set of windows: a product line for each window set and a
' dimension line for each window. Desc_GetOverallProductData walks the window sets of a common and
' assembles series, product type, shape, unit type, operation and overall size into one
' sub-description per set. Desc_GetWindowDimensionData walks the common's windows and hands each
' to Desc_GetDimensionAnswerData, which appends one sub-description per window to a single shared
' dimensions group. Both pass every segment through the Desc_OverrideValues and
' Desc_OverrideSettings lookups, whose overloads are chosen by
' DescriptionClass.IsAdditionalDescription, and treat an override result of "!" as a request to
' drop that text.
Option Explicit On
Imports System.Math
Imports WeltaRia.DataAccessInterface
Imports WeltaRia.WindowClassLibrary
Imports WeltaRia.ClassLibrary
Imports WeltaRia.Interface
Imports WeltaRia.DataAccess
Imports WeltaRia.CommonLibrary
Imports TormeVex
Imports TormeVex.GeneralMath

Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

#Region "declarations"

    'Common section names

    'Segments

    'Answers to exclude

    'lists of window object

#End Region 'Declarations

#Region "Product"
    ''' <summary>
    ''' Fills the supplied DescGroup with one product sub-description per window set and returns
    ''' that same group. A window set only partly inside SourceCommon is still described, but only
    ''' from its windows that are in the common.
    ''' </summary>
    Public Function Desc_GetOverallProductData(ByVal SourceCommon As AVSACommon, ByVal DescriptionClass As clsDescription, ByVal DescGroup As clsDescriptionGroup) As clsDescriptionGroup

        'set the parent section name
        DescGroup.HeaderBackEndName = PRODUCT_SECTION_NAME
        ' Product lines for different sets may be identical text, so duplicates must survive.
        DescGroup.RemoveDuplicates = False ' leave the setting for previous products false to not remove duplicates
        DescGroup.LocationPrefix = "Row" ' set a special location prefix

        'make it individual for now for single window sets, for multi make one line
        If DescriptionClass Is Nothing Then DescriptionClass = New clsDescription

        ' One-based counter that becomes both ID and Unique_IDs of each set's sub-description, so
        ' the first set is "1", the second "2" and so on.
        Dim WindowSetCounter As Integer = 1
        'now loop through each windowset
        For Each WindowSet As AWindowset In SourceCommon.WindowSets
            'first check to see if this whole window is included

            'use the first window of the Windowset in this common for series and product type and shape
            Dim WinList As New WindowList
            ' Stays True only if every window of the set is in the common; this later decides
            ' whether the set's own size or a size computed from the included windows is reported.
            Dim AllInGroup As Boolean = True 'flag to track whether the whole windowSet is in this common or not
            For Each Win As AWindow In WindowSet.Windows
                If SourceCommon.Windows.Contains(Win) Then
                    WinList.Add(Win) ' make a comprehensive list of windows that are in the sourcecommon
                Else
                    AllInGroup = False
                End If
            Next Win

            'get the series and product type and shape
            Dim ProductSeries As String
            ' The translation key is the template type formatted as its integer ("{0:d}") joined
            ' by "_" to the first included window's series ID. The first included window stands
            ' for the whole set, so WinList must not be empty here.
            ProductSeries = DataAccess.TranslateMessage(WinList(0).CurrentTemplates.SeriesBackendName, String.Format("{0:d}_{1}", TemplateTypes.Series, WinList(0).SeriesID), translationTables.CustomDescriptionAttributes, "DisplayName")

            'add to product settings for description storage
            DescriptionClass.AddProductHeaderInfo("Series", ProductSeries)
            'allow for override of product segments
            If DescriptionClass.IsAdditionalDescription Then
                ' The header info above keeps the translated value; only the displayed text passes
                ' through the override.
                ProductSeries = Desc_OverrideValues("SeriesDisplay", ProductSeries, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon, Nothing)
            Else
                ProductSeries = Desc_OverrideValues("SeriesDisplay", ProductSeries, DescGroup, SourceCommon, Nothing)
            End If

            ' The enum name of the base product type is split into words before translation, and
            ' the translation key is built the same way as the series key.
            Dim ProductType As String = DataAccess.TranslateMessage(BreakSentenceCaseString([Enum].GetName(GetType(ProductTypes), WinList(0).BaseProductType)), String.Format("{0:d}_{1}", TemplateTypes.BaseProductType, WinList(0).BaseProductTypeID), translationTables.CustomDescriptionAttributes, "DisplayName")

            ' UseFirstProductTypeAlways wins; UseProductTypeOneWide only applies to sets one
            ' window wide. Either replaces the translated base type with the raw enum name of the
            ' first window's product type, which is spaced out again further down.
            If Desc_OverrideSettings("UseFirstProductTypeAlways", False, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon) Then
                ProductType = [Enum].GetName(GetType(ProductTypes), WinList(0).ProductType)
            ElseIf Desc_OverrideSettings("UseProductTypeOneWide", False, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon) AndAlso WindowSet.NumberWide = 1 Then
                ProductType = [Enum].GetName(GetType(ProductTypes), WinList(0).ProductType)
            End If
            'add to product settings for description storage
            DescriptionClass.AddProductHeaderInfo(ITEM_KEY_PRODUCT_TYPE, ProductType)

            ' The header info has already been stored, so it holds the product type before this
            ' display override.
            If DescriptionClass.IsAdditionalDescription Then
                ProductType = Desc_OverrideValues("ProductTypeDisplay", ProductType, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon, Nothing)
            Else
                ProductType = Desc_OverrideValues("ProductTypeDisplay", ProductType, DescGroup, SourceCommon, Nothing)
            End If
            ' Runs after the override, so raw enum names from the settings above also get word
            ' breaks.
            ProductType = AddSpacesBetweenUCaseSegments(ProductType)
            ' "!" from the override suppresses the product type entirely.
            If ProductType = "!" Then ProductType = Nothing

            'Product shape
            Dim ShapeType As String = DataAccess.TranslateMessage(BreakSentenceCaseString(WindowSet.Shape.ToString), String.Format("{0:d}_{1}", TemplateTypes.Shape, WinList(0).ShapeID), translationTables.CustomDescriptionAttributes, "DisplayName")
            'add product shape to product settings for descriptions storage
            DescriptionClass.AddProductHeaderInfo("Shape", ShapeType)
            If DescriptionClass.IsAdditionalDescription Then
                ShapeType = Desc_OverrideValues("ShapeDisplay", ShapeType, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon, Nothing)
            Else
                ShapeType = Desc_OverrideValues("ShapeDisplay", ShapeType, DescGroup, SourceCommon, Nothing)
            End If

            ' Word breaks are added after the override so override values in run-together case
            ' also display spaced.
            ShapeType = AddSpacesBetweenUCaseSegments(ShapeType)

            ' For Steel and Vinyl shapes the shape text is cleared, even after translation and
            ' override, so no shape appears in the line.
            Select Case WindowSet.Shape
                Case WeltaRia.WindowTypes.Steel
                    ShapeType = Nothing
                Case WeltaRia.WindowTypes.Vinyl
                    ShapeType = Nothing
            End Select

            'unit type
            Dim UnitType As String = Nothing
            ' The unit type comes only from the first included window, and only when its question
            ' is shown or has the Qex common logic value and has an answer.
            If SharedLibrary.QnAHelpers.QuestionExists(WinList(0), ITEM_DISPLAY_UNIT_TYPE, ITEM_DISPLAY_UNIT_TYPE) Then
                With WinList(0).QuestionGroups.Item(ITEM_DISPLAY_UNIT_TYPE).Questions.Item(ITEM_DISPLAY_UNIT_TYPE)
                    If .Visible Or .CommonLogicValue = CommonLogicValues.Qex Then
                        If Not .CurrentAnswer Is Nothing Then
                            UnitType = .CurrentAnswer.DisplayName
                        End If
                    End If
                    ' Any answer containing the exclusion text drops the unit type, and with it
                    ' the replacement part location below.
                    If Len(UnitType) > 0 Then
                        If UnitType.Contains(FULL_DESC_UNIT_TYPE_ANSWER_TO_EXCLUDE) Then UnitType = Nothing
                    End If
                    If Len(UnitType) > 0 Then
                        ' The replacement part location answer is appended with a space, for
                        ' example a unit type "Sash" with location "Top" gives "Sash Top".
                        If SharedLibrary.QnAHelpers.QuestionExists(WinList(0), ITEM_DISPLAY_UNIT_TYPE, "Replacement Part Location") Then
                            With WinList(0).QuestionGroups.Item(ITEM_DISPLAY_UNIT_TYPE).Questions.Item("Replacement Part Location")
                                If .Visible Or .CommonLogicValue = CommonLogicValues.Qex Then
                                    If Not .CurrentAnswer Is Nothing Then
                                        UnitType &= " " & .CurrentAnswer.DisplayName
                                    End If
                                End If
                            End With
                        End If
                    End If
                End With
            End If

            ' Joins the operation answers of several windows; the override can change it, and "!"
            ' means join with a single space only.
            Dim MultiSeparator As String = "/"
            If DescriptionClass.IsAdditionalDescription Then
                MultiSeparator = Desc_OverrideValues("OperationDelimiter", MultiSeparator, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon, Nothing)
            Else
                MultiSeparator = Desc_OverrideValues("OperationDelimiter", MultiSeparator, DescGroup, SourceCommon, Nothing)
            End If
            ' Builds one operation text across all included windows, for example "Casement" and
            ' "Fixed" with "/" give "Casement / Fixed".
            Dim ProductOperation As String = Nothing
            For Each Win As AWindow In WinList
                Dim OpPartAdded As Boolean = False
                Dim OpQuestion As Question = SharedLibrary.GetOperationQuestion(Win)
                If Not OpQuestion Is Nothing Then
                    If OpQuestion.Visible Or OpQuestion.CommonLogicValue = CommonLogicValues.Qex Then
                        If Not OpQuestion.CurrentAnswer Is Nothing Then
                            OpPartAdded = True
                            ' The separator goes in only before the second and later parts, so
                            ' there is no leading delimiter.
                            If Len(ProductOperation) > 0 Then
                                ProductOperation &= " "
                                If MultiSeparator <> "!" Then ProductOperation &= (MultiSeparator & " ")
                            End If
                            Dim PrePartOp As String = OpQuestion.CurrentStringValue
                            If DescriptionClass.IsAdditionalDescription Then
                                PrePartOp = Desc_OverrideValues("OperationAnswer", PrePartOp, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon, Nothing)
                            Else
                                PrePartOp = Desc_OverrideValues("OperationAnswer", PrePartOp, DescGroup, SourceCommon, Nothing)
                            End If
                            ' An operation override of "!" blanks this window's part, which then
                            ' counts as missing.
                            If PrePartOp = "!" Then PrePartOp = Nothing
                            If Len(PrePartOp) > 0 Then
                                ProductOperation &= PrePartOp
                            Else
                                OpPartAdded = False
                            End If
                        End If
                    End If
                End If
                ' If any window has no usable operation answer, the operation for the whole set is
                ' dropped, not left partial.
                If Not OpPartAdded Then
                    'make the operation empty and exit for
                    ProductOperation = Nothing
                    Exit For
                End If
            Next Win

            'Overall OA Size
            'if the whole window set is within this window,  get the overall height and width
            Dim OverallHeight As Single = 0
            ' Starts at zero so a set with no size leaves both values at zero and skips the size
            ' text.
            Dim OverallWidth As Single = 0
            ' When the whole set is in the common, its stored width and height are used directly.
            If AllInGroup Then
                OverallWidth = WindowSet.Width
                OverallHeight = WindowSet.Height
            Else
                For Each Win As AWindow In WinList
                    ' The extent is measured from the first included window's origin to the far
                    ' edge of each window. For example, a first window at StartX 0 with width 30
                    ' and a second at StartX 30 with width 24 give an overall width of 54.
                    If Win.StartY + Win.Height - WinList(0).StartY > OverallHeight Then OverallHeight = Win.StartY + Win.Height - WinList(0).StartY
                    If Win.StartX + Win.Width - WinList(0).StartX > OverallWidth Then OverallWidth = Win.StartX + Win.Width - WinList(0).StartX
                Next Win
            End If

            Dim OAString As String = Nothing
            'now put together the OA Size for the whole windowset, but only if height and width are greater than zero
            If OverallWidth > 0 AndAlso OverallHeight > 0 Then
                Dim FirstDim As String = Nothing
                Dim SecondDim As String = Nothing
                Dim Jx As String = "x"
                If DescriptionClass.IsAdditionalDescription Then
                    Jx = Desc_OverrideValues("DimensionSeparator", Jx, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon, Nothing)
                Else
                    Jx = Desc_OverrideValues("DimensionSeparator", Jx, DescGroup, SourceCommon, Nothing)
                End If

                'next set whether to round and reportdecimal
                Dim ReportDec As Boolean = True
                ' By default sizes are shown as decimals and not rounded; both can be changed by
                ' settings for the product section.
                ReportDec = Desc_OverrideSettings("ReportAsDecimal", ReportDec, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon)
                Dim RoundValues As Boolean = False
                RoundValues = Desc_OverrideSettings("RoundDimensions", RoundValues, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon)

                'finally get the fractional tolerance to use for evaluating
                Dim FractionTolerance As String = "1/64"
                ' The tolerance is a fraction string, "1/64" by default, and it drives both
                ' rounding and fraction conversion below.
                If DescriptionClass.IsAdditionalDescription Then
                    FractionTolerance = Desc_OverrideValues("FractionTolerance", FractionTolerance, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon, Nothing)
                Else
                    FractionTolerance = Desc_OverrideValues("FractionTolerance", FractionTolerance, DescGroup, SourceCommon, Nothing)
                End If
                Dim dTolerance As Single = 0.0F
                ' If the tolerance cannot be read as a number, dTolerance stays 0.
                If IsNumeric(ConvertFractionToDecimal(FractionTolerance)) Then
                    dTolerance = ConvertFractionToDecimal(FractionTolerance)
                End If

                'now set the values appropriate to the settings
                If ReportDec Then
                    If RoundValues Then
                        OverallWidth = SharedLibrary.MathHelpers.Round(OverallWidth, dTolerance, RoundDirection.Nearest)
                        OverallHeight = SharedLibrary.MathHelpers.Round(OverallHeight, dTolerance, RoundDirection.Nearest)
                    End If
                    FirstDim = OverallWidth.ToString
                    SecondDim = OverallHeight.ToString
                Else
                    FirstDim = ConvertDecimalToFraction(OverallWidth, dTolerance, RoundDirection.Nearest)
                    SecondDim = ConvertDecimalToFraction(OverallHeight, dTolerance, RoundDirection.Nearest)
                End If

                ' Width comes first, then height, for example "36 x 48" with the default
                ' separator.
                OAString = FirstDim & " " & Jx & " " & SecondDim
                'here the OA Size needs to continue with directional dimensions

                Dim WindCount As Integer = 1
                Dim LoopBoolean As Boolean = True
                Dim Output As String = ""

                ' Reads the numbered AdditionalWindowsetDimensions settings 1, 2, 3 and so on from
                ' the first window, stopping at the first empty one, and joins the values with
                ' ":".
                While LoopBoolean

                    Dim Val2 As String = Nothing
                    Val2 = WinList(0).LookupAttribute(DescriptionClass.AttrTableGroupSettings, PRODUCT_SECTION_NAME, "AdditionalWindowsetDimensions", WindCount.ToString)

                    If Len(Val2) = 0 Then
                        LoopBoolean = False
                    Else
                        If Len(Output) > 0 Then Output &= ":"
                        Output &= Val2
                    End If

                    WindCount += 1
                End While
                ' A ":" inside a setting value would also split here, so each piece is treated as
                ' a separate dimension name.
                Dim DimList() As String = Split(Output, ":")

                Dim DimensionString As String = Nothing
                For Each DimensionItem As String In DimList
                    ' Looks up each listed name among the window set's dimensions; names with no
                    ' match are skipped by the check below.
                    Dim WinDim As Dimension = WindowSet.Dimensions(DimensionItem)

                    If Not WinDim Is Nothing Then

                        If WinDim.Visible Then

                            Dim DimDescription As String = Nothing
                            If DescriptionClass.IsAdditionalDescription Then
                                DimDescription = Desc_Dimension_AnswerDisplay(WinDim, SourceCommon, DescGroup, DescriptionClass)
                            Else
                                DimDescription = Desc_Dimension_AnswerDisplay(WinDim, SourceCommon, DescGroup)
                            End If

                            ' Empty answers and answers overridden to "!" are left out, and the
                            ' rest are joined with ", ".
                            If Len(DimDescription) > 0 AndAlso DimDescription <> "!" Then

                                If Len(DimensionString) > 0 Then DimensionString &= ", "

                                DimensionString &= DimDescription
                            End If

                        End If

                    End If
                Next DimensionItem

                ' The extra dimensions follow the overall size, for example "36 x 48, " followed
                ' by the listed dimension texts.
                If Len(DimensionString) > 0 Then OAString &= ", " & DimensionString

            End If

            'add the product name to the first element of the windowset
            Dim SubDescItem As New clsSubDescription
            'now turn what if any of the pieces will get stored in the description log array
            'by default, include all
            Dim IncludeSeries As Boolean = True
            ' Each segment has its own include setting that defaults to True. The value also goes
            ' through a per-window-set segment override before it is tested for length.
            IncludeSeries = Desc_OverrideSettings("IncludeSeries", IncludeSeries, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon)
            ProductSeries = Desc_OverrideDescriptionProductSegment("Series", ProductSeries, WindowSet, SourceCommon)
            If Len(ProductSeries) > 0 AndAlso IncludeSeries Then
                ' Segments are joined with single spaces in a fixed order: series, product type,
                ' shape, unit type, operation, size.
                If Len(SubDescItem.Desc) > 0 Then SubDescItem.Desc &= " "
                SubDescItem.Desc &= ProductSeries
            End If

            Dim IncludeProductType As Boolean = True
            IncludeProductType = Desc_OverrideSettings("IncludeProductType", IncludeProductType, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon)
            ProductType = Desc_OverrideDescriptionProductSegment(ITEM_DISPLAY_PRODUCT_TYPE, ProductType, WindowSet, SourceCommon)
            If Len(ProductType) > 0 AndAlso IncludeProductType Then
                If Len(SubDescItem.Desc) > 0 Then SubDescItem.Desc &= " "
                SubDescItem.Desc &= ProductType
            End If

            Dim IncludeShape As Boolean = True
            IncludeShape = Desc_OverrideSettings("IncludeShape", IncludeShape, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon)
            ShapeType = Desc_OverrideDescriptionProductSegment("Shape", ShapeType, WindowSet, SourceCommon)
            If Len(ShapeType) > 0 AndAlso IncludeShape Then
                If Len(SubDescItem.Desc) > 0 Then SubDescItem.Desc &= " "
                SubDescItem.Desc &= ShapeType
            End If
            'unit Type is always included if it exists
            UnitType = Desc_OverrideDescriptionProductSegment(ITEM_DISPLAY_UNIT_TYPE, UnitType, WindowSet, SourceCommon)
            If Len(UnitType) > 0 Then
                If Len(SubDescItem.Desc) > 0 Then SubDescItem.Desc &= " "
                SubDescItem.Desc &= UnitType
            End If
            Dim IncludeOperation As Boolean = True
            IncludeOperation = Desc_OverrideSettings("IncludeOperation", IncludeOperation, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon)
            ProductOperation = Desc_OverrideDescriptionProductSegment("Operation", ProductOperation, WindowSet, SourceCommon)
            ' Unlike series, type and shape, the operation is recorded in the header info after
            ' the segment override.
            DescriptionClass.AddProductHeaderInfo("Operation", ProductOperation)

            If Len(ProductOperation) > 0 AndAlso IncludeOperation Then
                If Len(SubDescItem.Desc) > 0 Then SubDescItem.Desc &= " "
                SubDescItem.Desc &= ProductOperation
            End If

            Dim IncludeOASize As Boolean = True
            IncludeOASize = Desc_OverrideSettings("IncludeOASize", IncludeOASize, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon)
            OAString = Desc_OverrideDescriptionProductSegment("Size", OAString, WindowSet, SourceCommon)
            ' The size is also recorded after its segment override, and it is recorded even when
            ' IncludeOASize hides it from the line.
            DescriptionClass.AddProductHeaderInfo("OASize", OAString)
            If Len(OAString) > 0 AndAlso IncludeOASize Then
                If Len(SubDescItem.Desc) > 0 Then SubDescItem.Desc &= " "
                SubDescItem.Desc &= OAString
            End If

            'Unique_IDs and IDs will both be the number of unit
            SubDescItem.ID = WindowSetCounter.ToString
            SubDescItem.Unique_IDs = WindowSetCounter.ToString
            ' One sub-description is added per window set, including sets whose text ended up
            ' empty.
            DescGroup.SubDescList.Add(SubDescItem)
            WindowSetCounter += 1
        Next WindowSet

        ' The same group object that was passed in is returned, now holding the added
        ' sub-descriptions.
        Return DescGroup

    End Function
#End Region 'Product

#Region "UnitInfo"
    ''' <summary>
    ''' Collects dimension descriptions for every window in the common, or only for those in
    ''' RestrictedUnits when that list is not empty, and appends the resulting groups to
    ''' DescGroupList.
    ''' </summary>
    Public Function Desc_GetWindowDimensionData(ByVal SourceCommon As AVSACommon, ByVal DescriptionClass As clsDescription, ByVal DescGroupList As List(Of clsDescriptionGroup)) As List(Of clsDescriptionGroup)

        ' Desc_GetDimensionAnswerData always uses WINDOW_DIMENSIONS_SECTION_NAME as its key, so in
        ' practice this dictionary ends up holding at most one group, shared by all windows.
        Dim WindowDimensionGroupDictionary As New Dictionary(Of String, clsDescriptionGroup)
        'dictionary key is the section name

        If DescriptionClass Is Nothing Then DescriptionClass = New clsDescription


        'start with the windows
        Dim WinCounter As Integer = 1
        ' WinIndex is one-based and doubles as the window number in the descriptions, while the
        ' collection is read zero-based, hence the minus one.
        For WinIndex As Integer = WinCounter To SourceCommon.Windows.Count
            Dim Win As AWindow = SourceCommon.Windows(WinIndex - 1)
            ' An empty RestrictedUnits list means no restriction; otherwise only listed windows
            ' are described.
            If DescriptionClass.RestrictedUnits.Count = 0 OrElse DescriptionClass.RestrictedUnits.Contains(Win) Then
                WindowDimensionGroupDictionary = Desc_GetDimensionAnswerData(ParentObjectType.Window, WinIndex, SourceCommon, Win, WindowDimensionGroupDictionary, DescriptionClass)
            End If
        Next WinIndex

        'load the descriptions into the main DescriptionDictionary
        For Each pair As KeyValuePair(Of String, clsDescriptionGroup) In WindowDimensionGroupDictionary
            ' The caller's list is changed in place and also returned.
            DescGroupList.Add(pair.Value)
        Next

        Return DescGroupList

    End Function

    ''' <summary>
    ''' Adds one dimension sub-description for window oW to the dimensions group in DictionaryList,
    ''' creating the group on first use. Along the way it feeds matching dimensions into any custom
    ''' descriptions and returns the updated dictionary.
    ''' </summary>
    Public Function Desc_GetDimensionAnswerData(ByVal ParentObject As ParentObjectType, ByVal WindowCounter As Integer, ByVal SourceCommon As AVSACommon, ByVal oW As AWindow,
                    ByVal DictionaryList As Dictionary(Of String, clsDescriptionGroup), ByVal DescriptionClass As clsDescription) As Dictionary(Of String, clsDescriptionGroup)

        Dim oSW As AWindow = Nothing
        ' oSW is only set for sub-units, and only the sub-unit branch below reads it.
        If ParentObject = ParentObjectType.SubUnit Then
            oSW = oW
        End If

        'set the section name first
        Dim SectionName As String = WINDOW_DIMENSIONS_SECTION_NAME
        Dim NewGroup As Boolean = True
        'now find out if it exists yet
        Dim DescGroup As New clsDescriptionGroup(SourceCommon, DescriptionClass.AttrTableOverallSettings, Me)
        ' Reusing the group found in the dictionary lets every window's line gather under one
        ' section.
        If DictionaryList.ContainsKey(SectionName) Then
            DescGroup = DictionaryList(SectionName)
            NewGroup = False

        Else
            DescGroup = New clsDescriptionGroup(SourceCommon, DescriptionClass.AttrTableOverallSettings, Me)
            DescGroup.HeaderBackEndName = SectionName
        End If

        'this will create the default dimension group based on windows or subunits
        'this will be overwritten by any of the other custom description dimension items
        Dim DimensionSubDescItem As New clsSubDescription
        ' Windows are identified by their number; sub-units by their number followed by the
        ' sub-unit name with the SEGMENT_PREFIX_GLASS text removed and the result trimmed.
        If ParentObject = ParentObjectType.Window Then
            DimensionSubDescItem.ID = WindowCounter.ToString
            DimensionSubDescItem.Unique_IDs = WindowCounter.ToString
        ElseIf ParentObject = ParentObjectType.SubUnit Then
            DimensionSubDescItem.ID = WindowCounter & " " & Replace(oSW.SubUnitName, SEGMENT_PREFIX_GLASS, "", 1)
            DimensionSubDescItem.ID = Trim(DimensionSubDescItem.ID)
            DimensionSubDescItem.Unique_IDs = WindowCounter & " " & Replace(oSW.SubUnitName, SEGMENT_PREFIX_GLASS, "", 1)
            DimensionSubDescItem.Unique_IDs = Trim(DimensionSubDescItem.Unique_IDs)
        End If

        ' Records whether the previous dimension asked to end the line, so the next one starts
        ' after a comma and line break.
        Dim EndOfLine As Boolean = False

        For Each oDim As Dimension In oW.Dimensions
            'first look for an entry that may have been in the custom description
            'first keep looping through the custom display until we've exhausted the list
            If DescriptionClass.CustomDescriptionList.Count > 0 Then

                ' For each custom description key, a numeric lookup result for this dimension
                ' gives the position at which its answer is added to that custom description.
                For Each Key As Integer In DescriptionClass.CustomDescriptionList.Keys
                    'first do the lookup value
                    Dim KeyValue As String = HierarchyTableLookup(KeysList(oW), Key, DescGroup.HeaderBackEndName, oDim.BackendName, SourceCommon)
                    Dim KeyCounter As Integer
                    If Integer.TryParse(KeyValue, KeyCounter) Then 'if this is numeric and thus a windownumber
                        'this dimension matches one of the overrides, get the additional options if present

                        'create AllLevels as workaround for setting GlassLight or GlassDark to first value
                        Dim AllLevels As List(Of String) = KeysList(oW)
                        Dim TableHeader As String = ""
                        Dim TableCount As Integer = 0
                        Dim Found As Boolean = False
                        Dim SaveOption As String = DescriptionClass.AttrTableOptionSettings
                        ' AttrTableOptionSettings is switched to the key for the lookup below and
                        ' restored afterwards. Without the restore, later lookups would read the
                        ' custom description's table.
                        DescriptionClass.AttrTableOptionSettings = Key.ToString
                        If oDim.Visible Or oDim.CommonLogicValue = CommonLogicValues.Qex Then
                            'add it
                            Dim MainDimLevel As String = ""
                            Dim MainDimName As String = ""
                            GetDimensionAndAnswerLookupValues(oDim, MainDimLevel, MainDimName, Nothing)
                            ' The first matching table entry across all of the window's levels is
                            ' used when formatting this answer.
                            Dim GlassTable As String = GetFirstTableEntry(AllLevels, Key, MainDimLevel, MainDimName)
                            Dim DimAnswer As String = Desc_Dimension_AnswerDisplay(oDim, SourceCommon, GlassTable, DescriptionClass)
                            'now load the item
                            DescriptionClass.CustomDescriptionList(Key).AddItem(KeyCounter, DimAnswer, WindowCounter)
                        End If
                        DescriptionClass.AttrTableOptionSettings = SaveOption
                    End If
                Next Key

            End If

            ' The same visibility rule as the custom pass decides whether the dimension goes into
            ' the window's own line.
            If oDim.Visible Or oDim.CommonLogicValue = CommonLogicValues.Qex Then


                Dim DimAnswerDescription As String = ""
                If DescriptionClass.IsAdditionalDescription Then
                    DimAnswerDescription = Desc_Dimension_AnswerDisplay(oDim, SourceCommon, DescGroup.HeaderBackEndName, DescriptionClass)
                Else
                    DimAnswerDescription = Desc_Dimension_AnswerDisplay(oDim, SourceCommon, DescGroup)
                End If

                ' Any "!" anywhere in the answer suppresses it, not only an exact "!".
                If InStr(DimAnswerDescription, "!") = 0 Then
                    ' The joiner goes in only when both the existing text and the new answer are
                    ' non-empty. It is a bare line break when the group splits lines, "," plus a
                    ' line break after a line-ending dimension, and ", " otherwise.
                    If Len(DimAnswerDescription) > 0 AndAlso Len(DimensionSubDescItem.Desc) > 0 Then
                        'if we are splitting lines for dims then we need a newline between dims

                        If DescGroup.SplitLines Then
                            DimensionSubDescItem.Desc &= vbCrLf
                        ElseIf EndOfLine Then
                            DimensionSubDescItem.Desc &= "," & vbCrLf
                        Else
                            DimensionSubDescItem.Desc &= ", "
                        End If
                    End If
                    DimensionSubDescItem.Desc &= DimAnswerDescription
                    ' An empty answer that follows a line-ending dimension leaves EndOfLine set,
                    ' so the break carries over to the next non-empty answer. For example, Width
                    ' ends the line, Mullion is empty and Height is shown, which gives "Width,"
                    ' then a line break, then "Height".
                    If Not DescGroup.SplitLines AndAlso (Len(DimAnswerDescription) > 0 Or Not EndOfLine) Then
                        'set whether we end this line or not
                        If DescriptionClass.IsAdditionalDescription Then EndOfLine = (Desc_OverrideValues("EndsLine", oDim.BackendName, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon, Nothing).Trim.ToUpper = "TRUE")
                        If Not DescriptionClass.IsAdditionalDescription Then EndOfLine = (Desc_OverrideValues("EndsLine", oDim.BackendName, DescGroup, SourceCommon, Nothing).Trim.ToUpper = "TRUE")
                    End If

                End If

            End If
        Next oDim

        'finally add the subdescription to the desc group
        'set the order
        DescGroup.Order = 20
        ' Every call adds one sub-description, even when no dimension produced text and Desc stays
        ' empty.
        DescGroup.SubDescList.Add(DimensionSubDescItem)
        If NewGroup Then
            DictionaryList.Add(SectionName, DescGroup)
        Else
            DictionaryList(SectionName) = DescGroup
        End If

        Return DictionaryList

    End Function

#End Region 'UnitInfo

End Class
