' Builds a text description from question and dimension values, grouped into named sections and
' filtered and ordered by attribute tables loaded from a data source. The constructors load the
' overall, section, item and condition tables. In full mode, AddQuestion and AddDimension add
' every value; in partial mode they first ask UsesItem, which searches the overall table, whether
' the value is included and at what order. Every item goes through AddItem and GetOrCreateSection
' into a section. Sort orders the sections and their items, and PrintDescription then joins the
' visible sections into the stored text, using delimiters from GetSectionDelimiter and an optional
' character limit. GetOtherDescriptionsToCreate and GetCopyToField remove the special rows they
' read from the overall table, which changes what later UsesItem lookups can match.
Option Explicit On
Option Strict On

Imports System.Text

Imports WeltaRia
Imports WeltaRia.VSAPKLibrary

Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

#Region "Description object"
    Partial Public Class Description

#Region "Member variables"
        ''' <summary>
        ''' Starts as LINE_ITEM_DESCRIPTION_FIELD_NAME from the parameterless constructor. The named
        ''' constructors replace it, and for the standard description a copy-to row in the overall
        ''' table can replace it again.
        ''' </summary>
        Private m_sName As String = String.Empty
        ''' <summary>
        ''' Holds the result of the last PrintDescription call; each call overwrites it completely.
        ''' </summary>
        Private m_sText As String = String.Empty

#End Region

#Region "Properties"
        ''' <summary>
        ''' Number of line breaks GetSectionDelimiter puts between sections. It is 1 by default and
        ''' 0 for the additional-description constructor, which then relies on the delimiter text
        ''' instead.
        ''' </summary>
        Public Property LineFeedsBetweenSections() As Integer
            Get
                Return m_iLineFeedsBetweenSections
            End Get
            Set(ByVal value As Integer)
                m_iLineFeedsBetweenSections = value
            End Set
        End Property
        ''' <summary>
        ''' Replacing this list discards every section and item collected so far, because
        ''' GetOrCreateSection and PrintDescription work only on the current list.
        ''' </summary>
        Public Property Sections() As DescriptionSectionList
            Get
                Return m_lstSections
            End Get
            Set(ByVal value As DescriptionSectionList)
                m_lstSections = value
            End Set
        End Property
        ''' <summary>
        ''' Passed straight to each section's PrintSection call when the description is printed.
        ''' </summary>
        Public Property ShowSectionHeaders() As Boolean
            Get
                Return m_bShowSectionHeaders
            End Get
            Set(ByVal value As Boolean)
                m_bShowSectionHeaders = value
            End Set
        End Property
        ''' <summary>
        ''' Passed to each section's PrintSection call together with the header flag.
        ''' </summary>
        Public Property AllEndLines() As Boolean
            Get
                Return m_bAllEndLines
            End Get
            Set(ByVal value As Boolean)
                m_bAllEndLines = value
            End Set
        End Property
        ''' <summary>
        ''' Text written at the start of every delimiter between sections, before any line breaks.
        ''' It is empty by default and a single space for additional descriptions.
        ''' </summary>
        Public Property SectionDelimeter() As String
            Get
                Return m_sSectionDelimeter
            End Get
            Set(ByVal value As String)
                m_sSectionDelimeter = value
            End Set
        End Property
        ''' <summary>
        ''' Only the reference is read-only; the list itself is changed in place when
        ''' GetOtherDescriptionsToCreate and GetCopyToField remove rows from it.
        ''' </summary>
        Public ReadOnly Property OverallTable() As List(Of PKDataAccess.AttributeRecord)
            Get
                Return m_lstOverallTable
            End Get
        End Property
        Public ReadOnly Property SectionTable() As List(Of PKDataAccess.AttributeRecord)
            Get
                Return m_lstSectionTable
            End Get
        End Property
        Public ReadOnly Property ItemTable() As List(Of PKDataAccess.AttributeRecord)
            Get
                Return m_lstItemsTable
            End Get
        End Property
        Public ReadOnly Property ConditionTable() As List(Of PKDataAccess.AttributeRecord)
            Get
                Return m_lstConditionsTable
            End Get
        End Property
        ''' <summary>
        ''' Maximum number of output characters for a partial description, counted on the built
        ''' string including newline characters. Zero or a negative value turns the limit off, and
        ''' full descriptions ignore it.
        ''' </summary>
        Public Property LineLimit() As Integer
            Get
                Return m_iLineLimit
            End Get
            Set(ByVal value As Integer)
                m_iLineLimit = value
            End Set
        End Property
#End Region

#Region "Constructors"

        ''' <summary>
        ''' Sets up an unnamed full description with empty attribute tables. That is workable
        ''' because full mode never consults the tables when items are added.
        ''' </summary>
        Public Sub New()
            Me.m_sName = LINE_ITEM_DESCRIPTION_FIELD_NAME
            Me.m_bIsLineItemDescription = False
            Me.m_bIsFullDescription = True
            Me.m_lstSections = New DescriptionSectionList
            Me.m_bShowSectionHeaders = True
            Me.m_bAllEndLines = False
            Me.m_iLineFeedsBetweenSections = 1
            Me.m_lstOverallTable = New List(Of PKDataAccess.AttributeRecord)
            Me.m_lstSectionTable = New List(Of PKDataAccess.AttributeRecord)
            Me.m_lstItemsTable = New List(Of PKDataAccess.AttributeRecord)
            Me.m_lstConditionsTable = New List(Of PKDataAccess.AttributeRecord)
            Me.m_lstRestrictedUnits = New List(Of AWindow)
            Me.m_lstRestrictedWindowsets = New List(Of AWindowset)
            Me.m_lstRestrictedWrappings = New List(Of AVSAWrapping)
            Me.m_sSectionDelimeter = String.Empty
            ' A negative limit makes PrintDescription output every visible section.
            Me.m_iLineLimit = -1
        End Sub
        ''' <summary>
        ''' Named description constructor
        ''' </summary>
        ''' <param name="DescriptionName"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal DescriptionName As String)
            ' Runs the defaults first so that every list is allocated before the name is set.
            Me.New()
            Me.m_sName = DescriptionName
        End Sub
        'Additional Description
        Public Sub New(ByVal descriptionName As String, ByVal overallTableID As Integer, _
                          ByVal conditionalTableID As Integer, _
                          ByVal descDataAccess As PKDataAccess)
            ' Builds a partial description from only the overall and condition tables. The section
            ' and item tables stay as the empty lists created by the default constructor.
            MyClass.New(descriptionName)
            Me.m_bIsFullDescription = False
            ' With zero line feeds and a single-space delimiter, sections are joined on one line
            ' separated by a space, unless the printing flag asks GetSectionDelimiter for a single
            ' line break.
            Me.m_iLineFeedsBetweenSections = 0
            Me.m_bShowSectionHeaders = False
            Me.m_lstOverallTable = LoadAttributeTable(overallTableID, descDataAccess)
            Me.m_lstConditionsTable = LoadAttributeTable(conditionalTableID, descDataAccess)

            Me.m_sSectionDelimeter = " "

            ' Must run after the overall table is loaded, because for the standard description it
            ' reads copy-to rows from that table and removes them.
            UpdateNameAndIsLIDescription(descriptionName)
        End Sub
        'Full Description 
        Public Sub New(ByVal descriptionName As String, ByVal overallTableID As Integer, _
                ByVal sectionTableID As Integer, _
                ByVal itemTableID As Integer, _
                ByVal conditionalTableID As Integer, _
                ByVal descDataAccess As PKDataAccess)
            ' Keeps full-description mode from the default constructor and only replaces the four
            ' empty tables with loaded ones.
            MyClass.New(descriptionName)

            Me.m_lstOverallTable = LoadAttributeTable(overallTableID, descDataAccess)
            Me.m_lstSectionTable = LoadAttributeTable(sectionTableID, descDataAccess)
            Me.m_lstItemsTable = LoadAttributeTable(itemTableID, descDataAccess)
            Me.m_lstConditionsTable = LoadAttributeTable(conditionalTableID, descDataAccess)
            ' Runs last for the same reason as in the other constructor: GetCopyToField needs the
            ' overall table to be loaded already.
            UpdateNameAndIsLIDescription(descriptionName)
        End Sub

#End Region

        ''' <summary>
        ''' Collects further descriptions declared in the overall table, keyed by name, each mapping
        ''' a slot to a table ID: 0 overall, 1 section, 2 item and 3 condition. The first row form
        ''' has Attr3 written as "Type:Key" and a numeric AttrValue. For example, Attr3 "Ship:K"
        ''' with value "12" puts 12 in slot 0 of "Ship" if the upper-cased "K" equals the
        ''' overall-table constant. Every row it reads is removed from the overall table, so a
        ''' second call returns an empty dictionary.
        ''' </summary>
        Public Function GetOtherDescriptionsToCreate() As Dictionary(Of String, Dictionary(Of Integer, Integer))
            Dim lstOtherDescriptions As New Dictionary(Of String, Dictionary(Of Integer, Integer))
            Dim lstRows, lstRowsToAdd As IEnumerable(Of PKDataAccess.AttributeRecord)
            Dim lstAllRecordsToRemove As New List(Of PKDataAccess.AttributeRecord)
            Dim iIndex, iTableID As Integer
            Dim oRow As PKDataAccess.AttributeRecord
            Dim sTemp, sKey, sTypeName, sValue As String
            Dim dDic As Dictionary(Of Integer, Integer)
            Dim iTableName As Integer
            Dim dCurDic As Dictionary(Of Integer, Integer)

            ' This query uses a literal attribute name, while the second row form further down is
            ' matched through FULL_DESC_ADDITIONAL_DESCRIPTION_TABLE_KEY.
            lstRows = From oAttrRow As PKDataAccess.AttributeRecord In Me.m_lstOverallTable _
                        Where oAttrRow.Attr1 = "AdditionalDescription" _
                         Select oAttrRow
            For Each oRow In lstRows
                sTemp = oRow.Attr3
                iIndex = sTemp.IndexOf(":")
                ' A missing colon, or a colon as the first character, gives no type name. Such a
                ' row is not parsed but is still queued for removal.
                If iIndex > 0 Then
                    sTypeName = sTemp.Substring(0, iIndex)
                    sKey = sTemp.Substring(iIndex + 1)

                    ' The type entry is created before the value is checked, so a type whose rows
                    ' all have non-numeric values ends up with an empty slot dictionary.
                    If lstOtherDescriptions.ContainsKey(sTypeName) Then
                        dDic = lstOtherDescriptions(sTypeName)
                    Else
                        dDic = New Dictionary(Of Integer, Integer)
                        lstOtherDescriptions.Add(sTypeName, dDic)
                    End If

                    sValue = oRow.AttrValue

                    ' Rows whose value is not an integer add no slot. Keys that match none of the
                    ' four table-name constants are dropped silently.
                    If Int32.TryParse(sValue, iTableID) Then
                        'Check the table name
                        Select Case sKey.ToUpper
                            Case FULL_DESC_OVERALL_TABLE_NAME
                                ' The first row for a slot wins, and later duplicates for the same
                                ' type and slot are ignored instead of raising an error.
                                If Not dDic.ContainsKey(0) Then
                                    dDic.Add(0, iTableID)
                                End If
                            Case FULL_DESC_SECTION_TABLE_NAME
                                If Not dDic.ContainsKey(1) Then
                                    dDic.Add(1, iTableID)
                                End If
                            Case FULL_DESC_ITEM_TABLE_NAME
                                If Not dDic.ContainsKey(2) Then
                                    dDic.Add(2, iTableID)
                                End If
                            Case FULL_DESC_CONDITION_TABLE_NAME
                                If Not dDic.ContainsKey(3) Then
                                    dDic.Add(3, iTableID)
                                End If
                        End Select
                    End If
                End If

                ' Removal is postponed because the LINQ query is evaluated lazily over
                ' m_lstOverallTable. Removing rows while enumerating it would raise an
                ' InvalidOperationException.
                lstAllRecordsToRemove.Add(oRow)
            Next oRow

            ' A type that ends up with exactly three slots and lacks slot 3 gets condition table
            ' 0. For example, slots 0, 1 and 2 gain 3→0. A type with slots 0, 1 and 3 also has
            ' three entries but is left unchanged.
            For Each dCurDic In lstOtherDescriptions.Values
                If dCurDic.Count = 3 Then
                    If Not dCurDic.ContainsKey(3) Then
                        dCurDic.Add(3, 0)
                    End If
                End If
            Next

            ' The second row form: Attr3 is the description name, AttrValue is the ID stored in
            ' slot 0, and Attr2 is a number stored in slot 1.
            lstRowsToAdd = From oAttrRow As PKDataAccess.AttributeRecord In Me.m_lstOverallTable _
                        Where oAttrRow.Attr1 = FULL_DESC_ADDITIONAL_DESCRIPTION_TABLE_KEY _
                         Select oAttrRow
            For Each oRow In lstRowsToAdd
                sKey = oRow.Attr3

                ' A name already created from the first form takes precedence, and the row is then
                ' only removed.
                If Not lstOtherDescriptions.ContainsKey(sKey) Then
                    If Int32.TryParse(oRow.AttrValue, iTableID) Then
                        ' If Attr2 is not numeric, TryParse sets iTableName to 0, so slot 1
                        ' becomes 0 instead of keeping the previous row's value.
                        Int32.TryParse(oRow.Attr2, iTableName)
                        dDic = New Dictionary(Of Integer, Integer)
                        dDic.Add(0, iTableID)
                        dDic.Add(1, iTableName)
                        lstOtherDescriptions.Add(sKey, dDic)
                    End If
                End If

                lstAllRecordsToRemove.Add(oRow)
            Next oRow

            ' Runs after both loops have finished, for the lazy-query reason given above. This
            ' leaves the overall table without any additional-description rows.
            For Each oRow In lstAllRecordsToRemove
                Me.m_lstOverallTable.Remove(oRow)
            Next oRow
            Return lstOtherDescriptions
        End Function

#Region "Add Fields To Description"
        ''' <summary>
        ''' Adds a question object to the description
        ''' </summary>
        ''' <param name="SourceGroup"></param>
        ''' <param name="SegmentKey"></param>
        ''' <param name="KeyType"></param>
        ''' <param name="SegmentIndex"></param>
        ''' <param name="PrevPrefixes"></param>
        ''' <param name="QuestionToAdd"></param>
        ''' <param name="Order"></param>
        ''' <param name="Visibility"></param>
        ''' <remarks></remarks>
        Public Sub AddQuestion(ByVal SourceGroup As QuestionGroup, _
                               ByVal SegmentKey As Object, _
                               ByVal KeyType As SegmentKeyType, _
                               ByVal SegmentIndex As Integer, _
                               ByVal PrevPrefixes As Stack(Of KeyValuePair(Of AWindow, Integer)), _
                               ByVal QuestionToAdd As Question, _
                               ByVal Order As Nullable(Of Integer), _
                               ByVal Visibility As Nullable(Of Boolean))
            ' Wrapping sources get WRAPPING_SECTION_NAME_PREFIX on both the backend and the
            ' display section name, so that their sections are kept apart from same-named groups.
            ' The Order argument is not passed on.
            Dim sourceBackendName As String = SourceGroup.BackendName
            Dim sourceName As String = SourceGroup.Name
            If KeyType = SegmentKeyType.Wrapping Then
                sourceBackendName = String.Concat(WRAPPING_SECTION_NAME_PREFIX, sourceBackendName)
                sourceName = String.Concat(WRAPPING_SECTION_NAME_PREFIX, sourceName)
            End If
            AddQuestion(sourceBackendName, sourceName, QuestionToAdd, SegmentKey, KeyType, SegmentIndex, PrevPrefixes, Visibility)
        End Sub
        ''' <summary>
        ''' Adds a given question to the description.
        ''' </summary>
        ''' <param name="SectionName"></param>
        ''' <param name="SegmentKey"></param>
        ''' <param name="KeyType"></param>
        ''' <param name="SegmentIndex"></param>
        ''' <param name="QuestionToAdd"></param>
        ''' <param name="Visibility"></param>
        ''' <remarks></remarks>
        Public Sub AddQuestion(ByVal SectionName As String, _
                               ByVal SegmentKey As Object, _
                               ByVal KeyType As SegmentKeyType, _
                               ByVal SegmentIndex As Integer, _
                               ByVal QuestionToAdd As Question, _
                               ByVal Order As Nullable(Of Integer), _
                               ByVal Visibility As Nullable(Of Boolean))
            ' Uses the section name as both backend and display name and passes an empty parent
            ' stack. The Order argument is not passed on here either.
            AddQuestion(SectionName, SectionName, QuestionToAdd, SegmentKey, KeyType, SegmentIndex, New Stack(Of KeyValuePair(Of AWindow, Integer)), Visibility)
        End Sub
        ''' <summary>
        ''' Adds a given question to the description.
        ''' </summary>
        ''' <param name="SectionBackendName"></param>
        ''' <param name="SectionName"></param>
        ''' <param name="QuestionToAdd"></param>
        ''' <param name="QuestionSource"></param>
        ''' <param name="QuestionSourceType"></param>
        ''' <param name="QuestionSourceIndex"></param>
        ''' <param name="Visibility"></param>
        ''' <remarks></remarks>
        Public Sub AddQuestion(ByVal SectionBackendName As String, _
                              ByVal SectionName As String, _
                              ByVal QuestionToAdd As Question, _
                              ByVal QuestionSource As Object, _
                              ByVal QuestionSourceType As SegmentKeyType, _
                              ByVal QuestionSourceIndex As Integer, _
                              ByVal PrevPrefixes As Stack(Of KeyValuePair(Of AWindow, Integer)), _
                              ByVal Visibility As Nullable(Of Boolean))
            ' Starts at 0, which UsesItem needs, because it only accepts an order while the
            ' incoming value is 0 or less.
            Dim QuestionItemOrder As Integer
            Dim itemKey As String = QuestionToAdd.BackendName
            Dim itemName As String = QuestionToAdd.DisplayName

            ' Full descriptions take every question. Partial ones take only questions that have a
            ' row for this section and item in the overall table with a numeric value.
            If m_bIsFullDescription OrElse UsesItem(SectionBackendName, itemKey, QuestionItemOrder) Then
                Dim sKeyValue As String = String.Empty
                Dim sDisplayKeyValue As String = String.Empty
                Dim oAnswer As Answer
                ' Combo and radio questions use the selected answer's backend and display names,
                ' and stay empty when nothing is selected. Numeric and text questions use the same
                ' string for key and display, and any other type leaves both empty.
                Select Case QuestionToAdd.QuestionType
                    Case QuestionTypes.ComboBox, QuestionTypes.RadioButtons
                        oAnswer = QuestionToAdd.CurrentAnswer
                        If oAnswer IsNot Nothing Then
                            sKeyValue = oAnswer.BackendName
                            sDisplayKeyValue = oAnswer.DisplayName
                        Else
                            'item implies no answer
                        End If
                    Case QuestionTypes.TextNumeric
                        Dim sngValue As Single = QuestionToAdd.CurrentFloatValue
                        ' Single.ToString formats with the current culture, so the decimal
                        ' separator in the output depends on the thread culture.
                        sKeyValue = sngValue.ToString
                        sDisplayKeyValue = sKeyValue
                    Case QuestionTypes.Text
                        sKeyValue = QuestionToAdd.CurrentStringValue
                        sDisplayKeyValue = sKeyValue
                End Select
                ' Holds the order found by UsesItem. In full mode that is still 0, and it is
                ' cleared just below so that GetOrCreateSection assigns the next order in
                ' sequence.
                Dim iOrder As Nullable(Of Integer) = QuestionItemOrder
                Dim bVisibility As Boolean
                If Visibility.HasValue Then
                    bVisibility = Visibility.Value
                Else
                    bVisibility = QuestionToAdd.Visible
                End If
                ' In partial mode each item gets its own section, named for example "Product -
                ' Width", so that the order from the overall table orders it among the other
                ' sections. Such items are always visible, whatever the caller asked for.
                If m_bIsFullDescription Then
                    iOrder = Nothing
                Else
                    bVisibility = True
                    SectionBackendName = String.Format("{0} - {1}", SectionBackendName, itemKey)
                    SectionName = SectionBackendName
                End If
                ' The item's own order is passed as Nothing; ordering in partial mode comes only
                ' from the section order.
                AddItem(SectionBackendName, SectionName, iOrder, QuestionSource, QuestionSourceType, QuestionSourceIndex, PrevPrefixes, _
                        itemKey, sKeyValue, itemName, sDisplayKeyValue, bVisibility, ItemDisplayType.KeyAndValue, Nothing, ItemType.Question)
            End If
        End Sub
        ''' <summary>
        ''' Adds a given dimension to the group
        ''' </summary>
        ''' <param name="SectionName"></param>
        ''' <param name="SegmentKey"></param>
        ''' <param name="KeyType"></param>
        ''' <param name="SegmentIndex"></param>
        ''' <param name="DimensionToAdd"></param>
        ''' <param name="Order"></param>
        ''' <param name="Visibility"></param>
        ''' <remarks></remarks>
        Public Sub AddDimension(ByVal SectionName As String, _
                           ByVal SegmentKey As Object, _
                           ByVal KeyType As SegmentKeyType, _
                           ByVal SegmentIndex As Integer, _
                           ByVal DimensionToAdd As Dimension, _
                           ByVal PrevPrefixes As Stack(Of KeyValuePair(Of AWindow, Integer)), _
                           ByVal Order As Nullable(Of Integer), _
                           ByVal Visibility As Nullable(Of Boolean))
            ' Starts at 0 for the same reason as QuestionItemOrder: UsesItem only writes an order
            ' while the incoming value is 0 or less.
            Dim DimItemOrder As Integer
            Dim itemKey As String = DimensionToAdd.BackendName
            Dim itemName As String = DimensionToAdd.DisplayName
            ' Same filter as for questions, except that the section name given by the caller is
            ' used directly for the lookup.
            If m_bIsFullDescription OrElse UsesItem(SectionName, itemKey, DimItemOrder) Then
                Dim sKeyValue As String = String.Empty
                Dim sDisplayKeyValue As String = String.Empty
                Select Case DimensionToAdd.QuestionType
                    Case QuestionTypes.ComboBox, QuestionTypes.RadioButtons
                        Dim oAnswer As Answer = DimensionToAdd.CurrentAnswer
                        If oAnswer IsNot Nothing Then
                            sKeyValue = oAnswer.BackendName
                            sDisplayKeyValue = oAnswer.DisplayName
                        Else
                            'item implies no answer
                        End If
                    Case QuestionTypes.TextNumeric
                        Dim VSValue As Single = DimensionToAdd.Value
                        sKeyValue = VSValue.ToString
                        sDisplayKeyValue = sKeyValue
                    ' Text dimensions add an item with empty key and display values.
                    Case QuestionTypes.Text
                        'NA
                End Select
                ' In full mode, an explicit visibility argument wins. Otherwise the dimension's
                ' own flag is used, except that it is hidden when the segment key is a window
                ' whose SubUnitType is not None.
                If m_bIsFullDescription Then
                    Dim bVisibility As Boolean = DimensionToAdd.Visible
                    If Visibility.HasValue Then
                        bVisibility = Visibility.Value
                    Else
                        If KeyType = SegmentKeyType.Window Then
                            Dim window As AWindow = TryCast(SegmentKey, AWindow)
                            If window IsNot Nothing Then
                                If window.SubUnitType <> SubUnitTypes.None Then
                                    bVisibility = False
                                End If
                            End If
                        End If
                    End If
                    AddItem(SectionName, SectionName, Nothing, SegmentKey, KeyType, SegmentIndex, PrevPrefixes, _
                             itemKey, sKeyValue, itemName, sDisplayKeyValue, bVisibility, ItemDisplayType.KeyAndValue, Nothing, ItemType.Dimension)
                Else
                    ' Partial mode mirrors AddQuestion: a per-item section such as "Frame -
                    ' Width", ordered by DimItemOrder and always visible.
                    Dim sLabel As String = String.Concat(SectionName, " - ", itemKey)
                    AddItem(sLabel, sLabel, DimItemOrder, SegmentKey, KeyType, SegmentIndex, PrevPrefixes, _
                            itemKey, sKeyValue, itemName, sDisplayKeyValue, True, ItemDisplayType.KeyAndValue, Nothing, ItemType.Dimension)
                End If
            End If
        End Sub

        ''' <summary>
        ''' The section order only takes effect if the section does not exist yet; an existing
        ''' section keeps its first order. The arguments are passed to the section with Order before
        ''' KeyValueDisplay.
        ''' </summary>
        Public Sub AddItem(ByVal SectionBackendName As String, ByVal SectionDisplayName As String, ByVal SectionOrder As Nullable(Of Integer), _
                           ByVal SegmentKey As Object, _
                           ByVal KeyType As SegmentKeyType, _
                           ByVal SegKeyIndex As Integer, _
                           ByVal ItemKeyID As String, _
                           ByVal ItemValueID As String, _
                           ByVal ItemKeyDisplay As String, _
                           ByVal ItemValueDisplay As String, _
                           ByVal ItemVisible As Boolean, _
                           ByVal KeyValueDisplay As ItemDisplayType, _
                           ByVal Order As Nullable(Of Integer), _
                           ByVal ItType As ItemType)
            Dim aSection As DescriptionSection = Me.GetOrCreateSection(SectionBackendName, SectionDisplayName, SectionOrder)
            aSection.AddItem(SegmentKey, KeyType, SegKeyIndex, ItemKeyID, ItemValueID, _
                             ItemKeyDisplay, ItemValueDisplay, ItemVisible, Order, KeyValueDisplay, ItType)
        End Sub

        ''' <summary>
        ''' Same as the overload above, but it also passes the stack of parent windows and their
        ''' indexes to the section.
        ''' </summary>
        Public Sub AddItem(ByVal SectionBackendName As String, ByVal SectionDisplayName As String, ByVal SectionOrder As Nullable(Of Integer), _
                          ByVal SegmentKey As Object, _
                          ByVal KeyType As SegmentKeyType, _
                          ByVal SegKeyIndex As Integer, _
                          ByVal ParentUnits As Stack(Of KeyValuePair(Of AWindow, Integer)), _
                          ByVal ItemKeyID As String, _
                          ByVal ItemValueID As String, _
                          ByVal ItemKeyDisplay As String, _
                          ByVal ItemValueDisplay As String, _
                          ByVal ItemVisible As Boolean, _
                          ByVal KeyValueDisplay As ItemDisplayType, _
                          ByVal Order As Nullable(Of Integer), _
                          ByVal ItType As ItemType)
            Dim aSection As DescriptionSection = Me.GetOrCreateSection(SectionBackendName, SectionDisplayName, SectionOrder)
            aSection.AddItem(SegmentKey, KeyType, SegKeyIndex, ParentUnits, _
                             ItemKeyID, ItemValueID, ItemKeyDisplay, ItemValueDisplay, ItemVisible, Order, KeyValueDisplay, ItType)
        End Sub

        ''' <summary>
        ''' Adds a ready-made item and always files it under the Window key type, with the name used
        ''' as both backend and display section name.
        ''' </summary>
        Public Sub AddItem(ByVal SectionName As String, ByVal SegmentKey As Object, ByVal Item As DescriptionItem, ByVal SectionOrder As Nullable(Of Integer))
            Dim section As DescriptionSection = Me.GetOrCreateSection(SectionName, SectionName, SectionOrder)
            section.AddItem(SegmentKey, SegmentKeyType.Window, Item)
        End Sub
#End Region

#Region "Dimension functions"
        ''' <summary>
        ''' The group's backend name acts as the section name in the overall-table lookup.
        ''' </summary>
        Public Function UsesQuestion(ByVal SourceGroup As QuestionGroup, ByVal SourceQuestion As Question, ByRef Order As Integer) As Boolean
            Return UsesItem(SourceGroup.BackendName, SourceQuestion.BackendName, Order)
        End Function
        Public Function UsesDimension(ByVal DimensionGroupName As String, ByVal SourceDimension As Dimension, ByRef Order As Integer) As Boolean
            Return UsesItem(DimensionGroupName, SourceDimension.BackendName, Order)
        End Function
        ''' <summary>
        ''' Looks for overall-table rows whose Attr1 is the section and whose Attr2 is the item, or
        ''' for the product section PRODUCT_SECTION_INCLUDE_COMMAND followed by the item. Order is
        ''' ByRef and is only written while it is 0 or less, so callers must pass 0 or a negative
        ''' value, or the result is False.
        ''' </summary>
        Public Function UsesItem(ByVal SectionName As String, ByVal ItemName As String, ByRef Order As Integer) As Boolean
            Dim bIsUsed As Boolean = False
            Dim sProdInclude As String = String.Empty
            ' Only the product section accepts the include-command form, so sProdInclude stays
            ' empty otherwise and the second condition never matches.
            If SectionName = PRODUCT_SECTION_NAME Then
                sProdInclude = String.Concat(PRODUCT_SECTION_INCLUDE_COMMAND, ItemName)
            End If
            Dim rgRows As IEnumerable(Of PKDataAccess.AttributeRecord)
            Dim lstOfRows As New List(Of PKDataAccess.AttributeRecord)
            rgRows = From oAttrRow As PKDataAccess.AttributeRecord In Me.m_lstOverallTable _
                      Where oAttrRow.Attr1 = SectionName AndAlso _
                            (oAttrRow.Attr2 = ItemName OrElse _
                            (sProdInclude <> String.Empty AndAlso oAttrRow.Attr2 = sProdInclude)) _
                       Select oAttrRow

            ' Each matching row is tried while Order is still 0 or less. For example, with rows
            ' "x" and "20", the first TryParse fails and sets Order to 0, and the second sets 20
            ' and returns True. A value that parses to 0 also counts as used but lets a later row
            ' replace it.
            For Each oRow As PKDataAccess.AttributeRecord In rgRows
                'Get the currentorder
                If Order <= 0 AndAlso Int32.TryParse(oRow.AttrValue, Order) Then bIsUsed = True
                lstOfRows.Add(oRow)
            Next
            For Each oRow As PKDataAccess.AttributeRecord In lstOfRows
            Next


            Return bIsUsed
        End Function
        ''' <summary>
        ''' Sorts the descriptions into their respective sections.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Sort()
            ' Sorts the sections first and then the items within each section. PrintDescription
            ' prints in list order, so this must be called before printing for the configured
            ' order to appear.
            Me.m_lstSections.Sort()

            For Each oSect As DescriptionSection In Me.m_lstSections
                oSect.Sort()
            Next
        End Sub
#End Region

        ''' <summary>
        ''' Builds m_sText from the visible sections in their current list order. lastLineBlank is
        ''' passed to each PrintSection call and to GetSectionDelimiter as its single-line flag.
        ''' </summary>
        Public Sub PrintDescription()
            Dim sbOutput As New StringBuilder
            Dim lastLineBlank As Boolean = False

            ' Full descriptions, and partial ones with a limit of 0 or less, print every visible
            ' section without checking length.
            If Me.m_bIsFullDescription OrElse Me.m_iLineLimit <= 0 Then
                'In this case, we will not be concerned with the line limits - just display the entire description.

                For Each oSect As DescriptionSection In Me.m_lstSections
                    If oSect.Visible Then
                        ' Testing the builder length, rather than the loop position, means that
                        ' hidden sections at the start never produce a leading delimiter.
                        If sbOutput.Length > 0 Then
                            sbOutput.Append(GetSectionDelimiter(lastLineBlank))
                        End If

                        sbOutput.Append(oSect.PrintSection(Me.m_bShowSectionHeaders, Me.m_bAllEndLines, lastLineBlank))
                    End If
                Next
            Else
                'In this case, we will stop when we hit the line limit or there are no more sections.
                Dim bInProgress As Boolean = (Me.m_lstSections.Count > 0)
                ' The Count check above stops the loop from starting on an empty list, which would
                ' otherwise index position 0.
                Dim iSectIdx As Integer = 0
                Dim oSect As DescriptionSection = Nothing
                Dim iCurrentLength As Integer = 0

                While bInProgress
                    oSect = Me.m_lstSections(iSectIdx)
                    If oSect.Visible Then
                        Dim sSectionOutput As String = oSect.PrintSection(Me.m_bShowSectionHeaders, Me.m_bAllEndLines, lastLineBlank)
                        Dim sSectionDelimiter As String = String.Empty

                        If iCurrentLength > 0 Then
                            sSectionDelimiter = GetSectionDelimiter(lastLineBlank)
                        End If

                        ' The delimiter counts against the limit. For example, with a limit of 40
                        ' and 30 characters so far, a one-character delimiter plus an 8-character
                        ' section makes 39 and fits, while a 10-character section makes 41 and
                        ' ends printing. Later, shorter sections are not tried.
                        If (iCurrentLength + sSectionOutput.Length + sSectionDelimiter.Length) <= Me.m_iLineLimit Then
                            ' This section fits.
                            sbOutput.Append(sSectionDelimiter)
                            sbOutput.Append(sSectionOutput)
                            ' Uses the real builder length, so the next comparison includes
                            ' everything appended so far.
                            iCurrentLength = sbOutput.Length
                        Else
                            'We have reached our limit
                            bInProgress = False
                        End If
                    End If
                    ' Hidden sections advance the index without adding to the length.
                    iSectIdx += 1

                    'Once we hit the end of our sections we are done.
                    If iSectIdx >= Me.m_lstSections.Count Then
                        bInProgress = False
                    End If
                End While
            End If

            ' Overwrites any earlier text, including with an empty string when no section is
            ' visible.
            Me.m_sText = sbOutput.ToString
        End Sub

#Region "Debug XML"
        ''' <summary>
        ''' Writes one element named EXTRA_FIELD_PREFIX with the settings and table row counts as
        ''' attributes, followed by a nested Sections element filled by each section. The caller
        ''' owns the writer, and it must be positioned where an element is allowed.
        ''' </summary>
        Public Sub PrintDebugInfo(ByVal DebugXML As System.Xml.XmlWriter)
            DebugXML.WriteStartElement(EXTRA_FIELD_PREFIX)
            DebugXML.WriteAttributeString("Name", Me.m_sName)
            DebugXML.WriteAttributeString("AllEndLines", Me.m_bAllEndLines.ToString)
            DebugXML.WriteAttributeString("ConditionTableRowCount", Me.m_lstConditionsTable.Count.ToString)
            DebugXML.WriteAttributeString("IsFullDescription", Me.m_bIsFullDescription.ToString)
            DebugXML.WriteAttributeString("IsLineItemDescription", Me.m_bIsLineItemDescription.ToString)
            DebugXML.WriteAttributeString("ItemTableRowCount", Me.m_lstItemsTable.Count.ToString)
            DebugXML.WriteAttributeString("LineFeedsBetweenSections", Me.m_iLineFeedsBetweenSections.ToString)
            DebugXML.WriteAttributeString("LineLimit", Me.m_iLineLimit.ToString)
            DebugXML.WriteAttributeString("OverallTableRowCount", Me.m_lstOverallTable.Count.ToString)
            DebugXML.WriteAttributeString("PartialSectionDelimieter", Me.m_sSectionDelimeter)
            DebugXML.WriteAttributeString("RestrictedUnitsCount", Me.m_lstRestrictedUnits.Count.ToString)
            DebugXML.WriteAttributeString("RestrictedWindowsetsCount", Me.m_lstRestrictedWindowsets.Count.ToString)
            DebugXML.WriteAttributeString("RestrictedWrappingsCount", Me.m_lstRestrictedWrappings.Count.ToString)
            DebugXML.WriteAttributeString("SectionTableRowCount", Me.m_lstSectionTable.Count.ToString)
            DebugXML.WriteAttributeString("ShowSectionHeaders", Me.m_bShowSectionHeaders.ToString)

            DebugXML.WriteStartElement("Sections")
            DebugXML.WriteAttributeString("Count", Me.m_lstSections.Count.ToString)

            For Each oSect As DescriptionSection In Me.m_lstSections
                oSect.PrintDebugInfo(DebugXML)
            Next

            ' The first WriteEndElement closes Sections and the second closes the outer element,
            ' so their order matters.
            DebugXML.WriteEndElement()

            DebugXML.WriteEndElement()
        End Sub
#End Region

#Region "Private Functions"
        ''' <summary>
        ''' Keeps only active records from the data access layer, in the order they are returned,
        ''' and wraps each one in a new AttributeRecord.
        ''' </summary>
        Private Function LoadAttributeTable(ByVal TableID As Integer, ByVal oDA As PKDataAccess) As List(Of PKDataAccess.AttributeRecord)
            Dim attrs = From oRow As WeltaRia.FullAttributeRecord _
                            In oDA.DataAccess.GetAttributeRecords(TableID) _
                        Where oRow.Active _
                        Select oRow
            Dim result As New List(Of PKDataAccess.AttributeRecord)
            For Each attr As WeltaRia.FullAttributeRecord In attrs
                result.Add(New PKDataAccess.AttributeRecord(attr))
            Next
            Return result
        End Function
        ''' <summary>
        ''' Examples: one line feed with an empty delimiter gives one newline. Zero line feeds with
        ''' delimiter " " gives " ". Zero line feeds with an empty delimiter gives " ". Zero line
        ''' feeds with AddSingleLine and delimiter " " gives " " followed by one newline.
        ''' </summary>
        Private Function GetSectionDelimiter(ByVal AddSingleLine As Boolean) As String
            Dim LineCount As Integer
            Dim sbDelimiter As New StringBuilder

            'Set the linecount.
            LineCount = Me.m_iLineFeedsBetweenSections
            ' The single-line flag only matters when no line feeds are configured; otherwise the
            ' configured count is used.
            If LineCount = 0 AndAlso AddSingleLine Then
                LineCount = 1
            End If

            'Add specified delimeter
            sbDelimiter.Append(Me.m_sSectionDelimeter)

            If LineCount = 0 Then
                'WI 460: Support multi-line description for partial city, state and zip.
                'This part of the code handles the issue where the first part of the If has two lines so partial
                'section delimeter is not required. Spaces are getting lost in the multi-lines of the city is present 
                'with partial city, state zip options.
                If m_sSectionDelimeter.Length = 0 Then
                    'Add space so wordwrap does not lose the spaces between values
                    sbDelimiter.Append(" ")
                End If
            Else
                'Add required blank lines.
                For iIndex As Integer = 1 To LineCount
                    ' AppendLine adds Environment.NewLine, which counts as two characters toward
                    ' LineLimit on Windows.
                    sbDelimiter.AppendLine()
                Next
            End If

            Return sbDelimiter.ToString
        End Function
        ''' <summary>
        ''' Returns the AttrValue of the first copy-parameters row, or an empty string if there is
        ''' none. Every such row is then removed from the overall table.
        ''' </summary>
        Private Function GetCopyToField() As String
            Dim sName As String = String.Empty
            Dim old_lstRows As IEnumerable(Of PKDataAccess.AttributeRecord)
            Dim lstRows As New List(Of PKDataAccess.AttributeRecord)

            old_lstRows = From oAttrRow As PKDataAccess.AttributeRecord In Me.m_lstOverallTable _
                            Where oAttrRow.Attr1 = FULL_DESC_COPY_PARAMETERS_KEY _
                            Select oAttrRow

            For Each oRow As PKDataAccess.AttributeRecord In old_lstRows
                If sName = String.Empty Then
                    sName = oRow.AttrValue
                End If
                lstRows.Add(oRow)
            Next

            ' Rows are removed only after the lazy query has been fully read into lstRows.
            For Each oRow As PKDataAccess.AttributeRecord In lstRows
                Me.m_lstOverallTable.Remove(oRow)
            Next

            Return sName
        End Function
        ''' <summary>
        ''' Looks up the section by backend name. An existing section keeps its original display
        ''' name and order. A new one gets the given order, or (Count + 1) × ORDER_INCREMENT; for
        ''' example, with two sections already present it gets 3 × ORDER_INCREMENT.
        ''' </summary>
        Private Function GetOrCreateSection(ByVal SectionBackendName As String, ByVal SectionDisplayName As String, ByVal SectionOrder As Nullable(Of Integer)) As DescriptionSection
            Dim aSection As DescriptionSection = Me.m_lstSections.GetSectionByName(SectionBackendName)

            If aSection Is Nothing Then
                Dim iOrder As Integer
                If SectionOrder.HasValue Then
                    iOrder = SectionOrder.Value
                Else
                    iOrder = (Me.m_lstSections.Count + 1) * ORDER_INCREMENT
                End If
                aSection = New DescriptionSection(SectionBackendName, SectionDisplayName, iOrder)
                Me.m_lstSections.Add(aSection)
            End If

            Return aSection
        End Function
        ''' <summary>
        ''' The standard description may take its name from a copy-to row; the line-item name sets
        ''' the line-item flag instead. Any other name leaves both unchanged.
        ''' </summary>
        Private Sub UpdateNameAndIsLIDescription(ByVal name As String)
            Select Case name
                Case STANDARD_DESCRIPTION_NAME
                    Dim sName As String = GetCopyToField()
                    If sName <> String.Empty Then
                        Me.m_sName = sName
                    End If
                Case LINE_ITEM_DESCRIPTION_FIELD_NAME
                    m_bIsLineItemDescription = True
            End Select
        End Sub
#End Region

    End Class
#End Region

End Class
