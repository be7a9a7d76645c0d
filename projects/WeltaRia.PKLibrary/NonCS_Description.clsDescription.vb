' Builds line-item description text from collected parts. clsDescription holds the description
' groups, product header values, restricted sub-units and a map of clsCustomDescription objects
' keyed by attribute table number, plus the table identifiers that SetAttrTable can replace. Each
' clsCustomDescription collects ordered items, then BuildDescription sorts them, merges or
' prefixes items that share an order, and joins them under an optional length limit.
' clsDescriptionGroup reads its display switches from attribute lookups when it is created.
' DescriptionGroup and DescriptionGroupList gather per-unit text joined by a delimiter and sort it
' by unit, order and direction.
Option Strict Off
Option Explicit On

Imports System.Text
Imports WeltaRia
Imports ZALDETIA.DataAccessObject.Interface
Imports System.Linq

Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

    Public Class clsDescription
        ''' <summary>
        ''' Sub-units are matched by RestrictedUnitsContainSub on name and start position, so the
        ''' entries need not be the same AWindow instances that are later tested.
        ''' </summary>
        Private _restrictedUnits As New List(Of AWindow)
        ''' <summary>
        ''' Set only by the three-argument constructor or the OriginalCommon setter; otherwise it
        ''' stays Nothing.
        ''' </summary>
        Private _origCommon As AVSACommon = Nothing

        Public DescGroupList As List(Of clsDescriptionGroup) = New List(Of clsDescriptionGroup)
        Public FullLineItemDescription As String
        ''' <summary>
        ''' Starting order values 30 and 999; nothing in this class changes them after construction.
        ''' </summary>
        Public NextQuestionGroupOrder As Integer = 30
        Public NextWrappingGroupOrder As Integer = 999
        ''' <summary>
        ''' Becomes True only inside SetAttrTable, and nothing here sets it back to False.
        ''' </summary>
        Public IsAdditionalDescription As Boolean = False
        Public StoreTo As String

        ''' <summary>
        ''' Left Nothing by the first two constructors; the CustomDescriptionList getter creates it
        ''' on first use.
        ''' </summary>
        Private CustomDescList As Dictionary(Of Integer, clsCustomDescription)
        ''' <summary>
        ''' Default table identifiers are kept as strings, and SetAttrTable compares new values
        ''' against these same literals.
        ''' </summary>
        Public AttrTableOverallSettings As String = "7"
        Public AttrTableGroupSettings As String = "8"
        Public AttrTableOptionSettings As String = "9"
        ''' <summary>
        ''' Maps a header key to its value text; repeated keys build a comma-separated list.
        ''' </summary>
        Private ProductHeaderInfo As New Dictionary(Of String, String)

        ''' <summary>
        ''' Without a location, the description is stored to LINE_ITEM_DESCRIPTION_FIELD_NAME and no
        ''' custom descriptions exist until the property is read.
        ''' </summary>
        Public Sub New()
            StoreTo = LINE_ITEM_DESCRIPTION_FIELD_NAME
        End Sub

        ''' <summary>
        ''' A blank or all-space sLoc falls back to the default field name; sLoc must not be
        ''' Nothing, because Trim is called on it.
        ''' </summary>
        Public Sub New(ByVal sLoc As String)
            If Len(sLoc.Trim) > 0 Then
                StoreTo = sLoc
            Else
                StoreTo = LINE_ITEM_DESCRIPTION_FIELD_NAME
            End If
        End Sub

        ''' <summary>
        ''' Each dict value is parsed as a table number, and its key becomes the StoreTo of a new
        ''' clsCustomDescription built from that table. Values that are not integers are skipped,
        ''' and when two keys share a number, whichever key is enumerated first wins. For example,
        ''' {"A":"12","B":"12","C":"x"} yields one entry, 12, stored to "A" if A comes first.
        ''' </summary>
        Public Sub New(ByVal sLoc As String, ByVal dict As IDictionary(Of String, String), ByVal SourceCommon As AVSACommon)
            If Len(sLoc.Trim) > 0 Then
                StoreTo = sLoc
            Else
                StoreTo = LINE_ITEM_DESCRIPTION_FIELD_NAME
            End If
            CustomDescList = New Dictionary(Of Integer, clsCustomDescription)
            Dim iLoc As Integer
            For Each s As String In dict.Keys
                If Integer.TryParse(dict(s), iLoc) Then
                    If Not CustomDescList.ContainsKey(iLoc) Then
                        CustomDescList.Add(iLoc, New clsCustomDescription(s, iLoc, SourceCommon))
                    End If
                End If
            Next
            ' Kept so OriginalCommon can return the same AVSACommon that configured the custom
            ' descriptions.
            _origCommon = SourceCommon
        End Sub

        ''' <summary>
        ''' The getter never returns Nothing, because a missing map is replaced with an empty one.
        ''' Assigning Nothing therefore only lasts until the next read.
        ''' </summary>
        Public Property CustomDescriptionList() As Dictionary(Of Integer, clsCustomDescription)
            Get
                If CustomDescList Is Nothing Then
                    CustomDescList = New Dictionary(Of Integer, clsCustomDescription)
                End If
                Return CustomDescList
            End Get
            Set(value As Dictionary(Of Integer, clsCustomDescription))
                CustomDescList = value
            End Set
        End Property

        ''' <summary>
        ''' Exposes the list itself, so callers can add to it and RestrictedUnitsContainSub will see
        ''' the new entries.
        ''' </summary>
        Public Property RestrictedUnits() As List(Of AWindow)
            Get
                Return _restrictedUnits
            End Get
            Set(ByVal value As List(Of AWindow))
                _restrictedUnits = value
            End Set
        End Property

        Public Property OriginalCommon() As AVSACommon
            Get
                Return _origCommon
            End Get
            Set(ByVal value As AVSACommon)
                _origCommon = value
            End Set
        End Property

        ''' <summary>
        ''' The code is trimmed and upper-cased before it is compared with the three table-name
        ''' constants; unknown codes change nothing. The table value is compared untrimmed, so " 7"
        ''' counts as a non-default table and sets IsAdditionalDescription.
        ''' </summary>
        Public Sub SetAttrTable(ByVal sCode As String, ByVal sTable As String)
            Dim sCode1 As String = sCode.Trim.ToUpper
            If sCode1 = FULL_DESC_OVERALL_TABLE_NAME Then
                AttrTableOverallSettings = sTable
                If sTable <> "7" Then
                    IsAdditionalDescription = True
                End If
            ElseIf sCode1 = FULL_DESC_SECTION_TABLE_NAME Then
                AttrTableGroupSettings = sTable
                If sTable <> "8" Then
                    IsAdditionalDescription = True
                End If
            ElseIf sCode1 = FULL_DESC_ITEM_TABLE_NAME Then
                AttrTableOptionSettings = sTable
                If sTable <> "9" Then
                    IsAdditionalDescription = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' A repeated key appends to the existing value: adding "Red" and then "Blue" under one key
        ''' stores "Red, Blue". Keys use the default case-sensitive comparer.
        ''' </summary>
        Public Sub AddProductHeaderInfo(ByVal sKey As String, ByVal sVal As String)
            If Not ProductHeaderInfo.ContainsKey(sKey) Then
                ProductHeaderInfo.Add(sKey, sVal)
            Else
                ProductHeaderInfo(sKey) &= ", " & sVal
            End If
        End Sub

        ''' <summary>
        ''' A missing key returns an empty string instead of throwing.
        ''' </summary>
        Public Function GetProductHeaderInfo(ByVal sKey As String) As String
            Dim sVal As String = ""
            If ProductHeaderInfo.ContainsKey(sKey) Then
                sVal = ProductHeaderInfo(sKey)
            End If
            Return sVal
        End Function

        ''' <summary>
        ''' Returns True on the first entry whose SubUnitName, StartX and StartY all equal those of
        ''' SubUnit. An empty list gives False.
        ''' </summary>
        Public Function RestrictedUnitsContainSub(ByVal SubUnit As AWindow) As Boolean
            Dim bReturn As Boolean = False
            For Each su As AWindow In _restrictedUnits
                If su.SubUnitName = SubUnit.SubUnitName AndAlso _
                   su.StartX = SubUnit.StartX AndAlso su.StartY = SubUnit.StartY Then
                    bReturn = True
                    Exit For
                End If
            Next
            Return bReturn
        End Function
    End Class

    ''' <summary>
    ''' Collects ordered text items for one storage location and joins them into one string. The
    ''' delimiter, length limit, prefix and duplicate rule come from the constructor arguments or
    ''' from a table's attributes.
    ''' </summary>
    Public Class clsCustomDescription
        Public Items As New List(Of CustomItem)
        Public StoreTo As String
        Public LengthLimit As Integer
        Public CurrentLength As Integer = 0
        Public Delim As String
        Public Prefix As String
        Public RemoveDuplicates As Boolean

        ''' <summary>
        ''' Defaults: LengthLimit 0 means no limit, the delimiter is a single space, the prefix is
        ''' SEGMENT_PREFIX_DEFAULT, and identical items that share an order are merged.
        ''' </summary>
        Public Sub New(ByVal sLoc As String)
            StoreTo = sLoc
            LengthLimit = 0
            Delim = " "
            Prefix = SEGMENT_PREFIX_DEFAULT
            RemoveDuplicates = True
        End Sub

        Public Sub New(ByVal sLoc As String, ByVal iLimit As Integer, ByVal sDelim As String)
            StoreTo = sLoc
            LengthLimit = iLimit
            Delim = sDelim
            Prefix = SEGMENT_PREFIX_DEFAULT
            RemoveDuplicates = True
        End Sub

        Public Sub New(ByVal sLoc As String, ByVal iLimit As Integer, ByVal sDelim As String, ByVal sPrefix As String, ByVal bRemoveDups As Boolean)
            StoreTo = sLoc
            LengthLimit = iLimit
            Delim = sDelim
            Prefix = sPrefix
            RemoveDuplicates = bRemoveDups
        End Sub

        ''' <summary>
        ''' If LineLimit is missing or not an integer, TryParse leaves LengthLimit at 0, which means
        ''' no limit, and negative values are clamped to 0. AllEndLines "true" (any case) sets CRLF
        ''' as the delimiter and Delimeter is then ignored; otherwise a non-blank Delimeter gets a
        ''' trailing space, so "," becomes ", ". RemoveDuplicates is turned off only by "false" in
        ''' any case.
        ''' </summary>
        Public Sub New(ByVal sLoc As String, ByVal iTable As Integer, ByVal SourceCommon As AVSACommon)
            StoreTo = sLoc
            Dim val As String = SourceCommon.LookupAttribute(iTable, "LineLimit", "N/A", "N/A")
            Integer.TryParse(val, LengthLimit)
            If LengthLimit < 0 Then LengthLimit = 0
            Delim = " "
            val = SourceCommon.LookupAttribute(iTable, "AllEndLines", "N/A", "N/A")
            If val.Trim.ToUpper = "TRUE" Then
                Delim = vbCrLf
            Else
                val = SourceCommon.LookupAttribute(iTable, "Delimeter", "N/A", "N/A").Trim
                If Len(val) > 0 Then
                    Delim = val & " "
                End If
            End If
            Prefix = SEGMENT_PREFIX_DEFAULT
            val = SourceCommon.LookupAttribute(iTable, "LocationPrefix", "N/A", "N/A").Trim
            If Len(val) > 0 Then
                Prefix = val
            End If
            RemoveDuplicates = True
            val = SourceCommon.LookupAttribute(iTable, "RemoveDuplicates", "N/A", "N/A")
            If val.Trim.ToUpper = "FALSE" Then
                RemoveDuplicates = False
            End If
        End Sub

        ''' <summary>
        ''' Items with an order of zero or less, or with empty or Nothing text, are dropped
        ''' silently; Len returns 0 for Nothing.
        ''' </summary>
        Public Sub AddItem(ByVal iOrder As Integer, ByVal sItem As String, Optional ByVal iUnit As Integer = 1)
            If iOrder > 0 AndAlso Len(sItem) > 0 Then
                Items.Add(New CustomItem(iOrder, sItem, iUnit))
            End If
        End Sub

        ''' <summary>
        ''' Items are changed in place here. Merged duplicates are removed from Items and prefixes
        ''' are written into DisplayText, so a later call starts from the altered list. Sorting
        ''' first puts items with the same Order next to each other, with lower UnitIndex first.
        ''' </summary>
        Public Function BuildDescription() As String
            Dim sbDesc As New StringBuilder
            Dim TestItems As List(Of CustomItem)
            Items.Sort()
            Dim iOverallCounter As Integer = 0
            Dim iLocalCounter As Integer = 1
            Dim iCount As Integer = 0
            Dim bSameSeg As Boolean
            Dim sFirst As String

            ' Each pass handles one run of items with equal Order, starting at iOverallCounter.
            Do While iOverallCounter < Items.Count
                TestItems = FindAllMatchesByOrder(iOverallCounter)
                ' A run of one item is left as it is and gets no prefix.
                If TestItems.Count > 1 Then
                    sFirst = TestItems(0).DisplayText
                    iCount = 1
                    bSameSeg = True
                    ' The loop stops at the first text that differs from the run's first text.
                    Do While iCount < TestItems.Count AndAlso bSameSeg
                        If TestItems(iCount).DisplayText <> sFirst Then
                            bSameSeg = False
                        End If
                        iCount += 1
                    Loop
                    ' When every text in the run is the same, only the first item (lowest
                    ' UnitIndex) is kept. For example, units 1 and 2 at order 5, both "Oak",
                    ' become one "Oak". Otherwise each item in the run is prefixed, giving text
                    ' such as "P 1: Oak" and "P 2: Pine", where P is the Prefix.
                    If bSameSeg AndAlso RemoveDuplicates Then
                        ' Removal starts just after the kept item, so the counter moves on by one.
                        Items.RemoveRange(iOverallCounter + 1, TestItems.Count - 1)
                        iOverallCounter += 1
                    Else
                        ' TestItems holds the same item objects as Items, so AddPrefix changes the
                        ' entries that the join loop below reads.
                        For Each ci As CustomItem In TestItems
                            ci.AddPrefix(Prefix)
                        Next
                        iOverallCounter += TestItems.Count
                    End If
                Else
                    iOverallCounter += 1
                End If
            Loop

            Dim sDisplay As String
            For Each ci As CustomItem In Items
                sDisplay = ci.DisplayText
                ' An item is appended only if the current length plus the item plus one delimiter
                ' stays strictly under the limit, and the delimiter is counted even for the first
                ' item. With a limit of 20, "Oak" already written (3) and a one-character
                ' delimiter, a 9-character item gives 13 and fits. An item that does not fit is
                ' skipped, but a shorter item after it may still be added.
                If LengthLimit = 0 Or sbDesc.Length + sDisplay.Length + Delim.Length < LengthLimit Then
                    If sbDesc.Length > 0 Then
                        sbDesc.Append(Delim)
                        sbDesc.Append(sDisplay)
                    Else
                        sbDesc.Append(sDisplay)
                    End If
                End If
            Next
            Return sbDesc.ToString
        End Function

        ''' <summary>
        ''' Starting at iStart, which must be a valid index, the run grows while Order matches
        ''' Items(iStart). The result is a shallow GetRange copy, so it holds the same item objects.
        ''' </summary>
        Private Function FindAllMatchesByOrder(ByVal iStart As Integer) As List(Of CustomItem)
            Dim lstRet As New List(Of CustomItem)
            Dim iEnd As Integer = iStart
            Dim bMore As Boolean = True
            Do While iEnd < Items.Count AndAlso bMore
                If Items(iStart).Order = Items(iEnd).Order Then
                    iEnd += 1
                Else
                    bMore = False
                End If
            Loop
            lstRet = Items.GetRange(iStart, iEnd - iStart)
            Return lstRet
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>
        ''' One text entry with its order and unit index. Sorting looks at order and unit, while
        ''' equality looks at order and text.
        ''' </summary>
        Public Class CustomItem
            Implements IComparable(Of CustomItem), IEquatable(Of CustomItem)
            Public Order As Integer
            Public DisplayText As String
            Public UnitIndex As Integer

            Public Sub New(ByVal iOrder As Integer, ByVal sDisplay As String, Optional ByVal iUnit As Integer = 1)
                Order = iOrder
                DisplayText = sDisplay
                UnitIndex = iUnit
            End Sub

            ''' <summary>
            ''' Rewrites the text as "&lt;prefix&gt; &lt;unit&gt;: &lt;text&gt;", for example "P 2:
            ''' Pine".
            ''' </summary>
            Public Sub AddPrefix(ByVal sPrefix As String)
                DisplayText = sPrefix & " " & UnitIndex.ToString & ": " & DisplayText
            End Sub

            Public Function OrderEquals(ByVal ci As CustomItem) As Boolean
                Return ci.Order = Me.Order
            End Function

            ''' <summary>
            ''' Compares by Order and then UnitIndex; DisplayText is not used. Items equal on both
            ''' may end up in either order, because List.Sort is not stable.
            ''' </summary>
            Public Function CompareTo(ByVal other As CustomItem) As Integer Implements System.IComparable(Of CustomItem).CompareTo
                Dim iReturn As Integer = 0
                If Order < other.Order Then
                    iReturn = -1
                ElseIf Order > other.Order Then
                    iReturn = 1
                ElseIf UnitIndex < other.UnitIndex Then
                    iReturn = -1
                ElseIf UnitIndex > other.UnitIndex Then
                    iReturn = 1
                Else
                    iReturn = 0
                End If
                Return iReturn
            End Function

            ''' <summary>
            ''' Two items are equal when Order and DisplayText match, whatever their UnitIndex.
            ''' </summary>
            Public Overloads Function Equals(ByVal other As CustomItem) As Boolean Implements System.IEquatable(Of CustomItem).Equals
                Dim bReturn As Boolean = False
                If other.Order = Order AndAlso other.DisplayText = DisplayText Then
                    bReturn = True
                End If
                Return bReturn
            End Function
        End Class
    End Class

    ''' <summary>
    ''' One section of a description. Its display switches are read from an overall attribute table
    ''' when it is constructed.
    ''' </summary>
    Public Class clsDescriptionGroup
        Public HeaderDisplayName As String
        Public HeaderBackEndName As String
        Public ShowHeaderName As Boolean = True
        Public SubDescList As New List(Of clsSubDescription)
        Public SubStringUniqueList As New Dictionary(Of String, clsSubDescription)
        Public LocationPrefix As String = SEGMENT_PREFIX_DEFAULT
        Public ShowLocationPrefix As Boolean = True
        Public ShowPrefixOnSingleEntry As Boolean = False
        Public AddToLineItemShortDescription As Boolean = True
        Public Order As Integer
        Public FormattedGroupDescription As String
        Public RemoveDuplicates As Boolean = True
        Public SplitLines As Boolean = False
        Public QuestionOrderAsShown As Boolean = False

        ''' <summary>
        ''' The four switches are read through BaseClass.Desc_LookupAttribute when BaseClass is
        ''' given, and directly from SourceCommon otherwise. ShowPrefixOnSingleEntry reacts only to
        ''' the exact, case-sensitive "True" or "False", and any other value keeps False.
        ''' </summary>
        Public Sub New(ByVal SourceCommon As AVSACommon, ByVal AttrOverallTable As String, ByVal BaseClass As NonCS_Description)
            Dim val As String = Nothing
            If BaseClass IsNot Nothing Then
                val = BaseClass.Desc_LookupAttribute(SourceCommon, "ShowPrefixOnSingleEntry", "N/A", "N/A", AttrOverallTable)
            Else
                val = SourceCommon.LookupAttribute(AttrOverallTable, "ShowPrefixOnSingleEntry", "N/A", "N/A")
            End If
            If Len(val) > 0 Then
                If val = "True" Then
                    ShowPrefixOnSingleEntry = True
                ElseIf val = "False" Then
                    ShowPrefixOnSingleEntry = False
                End If
            End If
            val = Nothing
            If BaseClass IsNot Nothing Then
                val = BaseClass.Desc_LookupAttribute(SourceCommon, "ShowHeaderNames", "N/A", "N/A", AttrOverallTable)
            Else
                val = SourceCommon.LookupAttribute(AttrOverallTable, "ShowHeaderNames", "N/A", "N/A")
            End If
            ' Any value other than "false" (any case, ignoring spaces) keeps headers shown,
            ' including an empty value.
            ShowHeaderName = val.Trim.ToUpper <> "FALSE"

            If BaseClass IsNot Nothing Then
                val = BaseClass.Desc_LookupAttribute(SourceCommon, "AllEndLines", "N/A", "N/A", AttrOverallTable)
            Else
                val = SourceCommon.LookupAttribute(AttrOverallTable, "AllEndLines", "N/A", "N/A")
            End If
            ' Only "true" (any case) turns SplitLines or QuestionOrderAsShown on.
            SplitLines = val.Trim.ToUpper = "TRUE"

            If BaseClass IsNot Nothing Then
                val = BaseClass.Desc_LookupAttribute(SourceCommon, "QuestionOrderAsShown", "N/A", "N/A", AttrOverallTable)
            Else
                val = SourceCommon.LookupAttribute(AttrOverallTable, "QuestionOrderAsShown", "N/A", "N/A")
            End If
            QuestionOrderAsShown = val.Trim.ToUpper = "TRUE"
        End Sub

        Public Sub New(ByVal SourceCommon As AVSACommon)
            ' Uses table "7" and no BaseClass, so lookups go straight to SourceCommon.
            Me.New(SourceCommon, "7", Nothing)
        End Sub

        Public Sub New(ByVal SourceCommon As AVSACommon, ByVal AttrOverallTable As String)
            Me.New(SourceCommon, AttrOverallTable, Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' Plain data holder for one sub-description; it has no behaviour.
    ''' </summary>
    Public Class clsSubDescription
        Public Desc As String
        Public Location As Location
        Public ID As String
        Public Unique_IDs As String
    End Class

    ''' <summary>
    ''' Orders description groups by Order, and the direction is fixed when the comparer is created.
    ''' Equal orders compare as 0; Descending swaps the -1 and 1 results.
    ''' </summary>
    Public Class SortDescGroupByOrder
        Implements IComparer(Of NonCS_Description.clsDescriptionGroup)

        Private _eSortOrder As eSortOrder

        Public Sub New(ByVal SortOrder As eSortOrder)
            _eSortOrder = SortOrder
        End Sub

        Public Function Compare(ByVal x As NonCS_Description.clsDescriptionGroup, ByVal y As NonCS_Description.clsDescriptionGroup) As Integer Implements System.Collections.Generic.IComparer(Of NonCS_Description.clsDescriptionGroup).Compare
            If x.Order = y.Order Then Return 0
            Select Case _eSortOrder
                Case eSortOrder.Ascending
                    If x.Order < y.Order Then
                        Return -1
                    Else
                        Return 1
                    End If

                Case eSortOrder.Descending
                    If x.Order < y.Order Then
                        Return 1
                    Else
                        Return -1
                    End If

            End Select
        End Function
    End Class

    ''' <summary>
    ''' Two-level map from sub-unit type and name to an index. Reading an unknown pair stores 1 and
    ''' returns it, so every read also creates the entry.
    ''' </summary>
    Protected Class SubUnitInformation
        Private m_SubunitIndex As New Dictionary(Of SubUnitTypes, Dictionary(Of String, Integer))

        Default Public Property SubunitIndex(ByVal SubunitType As SubUnitTypes, ByVal SubunitName As String) As Integer
            Get
                If m_SubunitIndex.ContainsKey(SubunitType) Then
                    If m_SubunitIndex(SubunitType).ContainsKey(SubunitName) Then
                        Return m_SubunitIndex(SubunitType)(SubunitName)
                    End If
                    ' The assignment goes through this property's setter, which creates the inner
                    ' entry; the following read then finds it.
                    Me.SubunitIndex(SubunitType, SubunitName) = 1
                    Return m_SubunitIndex(SubunitType)(SubunitName)
                End If
                Me.SubunitIndex(SubunitType, SubunitName) = 1
                Return m_SubunitIndex(SubunitType)(SubunitName)
            End Get
            Set(ByVal value As Integer)
                ' Creates the inner dictionary for a new type, or adds or overwrites the name
                ' inside an existing one.
                If m_SubunitIndex.ContainsKey(SubunitType) Then
                    If m_SubunitIndex(SubunitType).ContainsKey(SubunitName) Then
                        m_SubunitIndex(SubunitType)(SubunitName) = value
                    Else
                        m_SubunitIndex(SubunitType).Add(SubunitName, value)
                    End If
                Else
                    Dim myDict As New Dictionary(Of String, Integer)
                    myDict.Add(SubunitName, value)
                    m_SubunitIndex.Add(SubunitType, myDict)
                End If
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Pairs a unit type name with its display order.
    ''' </summary>
    Public Class UnitTypeDisplayOrder
        Private mUnitType As String
        Private mOrder As Integer

        Public Property UnitType() As String
            Get
                Return mUnitType
            End Get
            Set(ByVal value As String)
                mUnitType = value
            End Set
        End Property

        Public Property DisplayOrder() As Integer
            Get
                Return mOrder
            End Get
            Set(ByVal value As Integer)
                mOrder = value
            End Set
        End Property

        Public Sub New(ByVal UnitTypeName As String, ByVal UnitTypeDisplayOrder As Integer)
            mUnitType = UnitTypeName
            mOrder = UnitTypeDisplayOrder
        End Sub
    End Class

    ''' <summary>
    ''' Typed wrapper over CollectionBase. The indexer casts each stored object back to
    ''' UnitTypeDisplayOrder.
    ''' </summary>
    Public Class UnitTypeDisplayOrderCollection : Inherits System.Collections.CollectionBase
        Default Overridable ReadOnly Property Item(ByVal index As Integer) As UnitTypeDisplayOrder
            Get
                Return CType(List(index), UnitTypeDisplayOrder)
            End Get
        End Property

        Public Sub Add(ByVal UnitTypeDispOrder As UnitTypeDisplayOrder)
            List.Add(UnitTypeDispOrder)
        End Sub
    End Class

    ''' <summary>
    ''' Text for one unit and order, built from entries joined by OptionDelimiter. Its sort key
    ''' depends on GroupCommonDescriptions and SortOrder.
    ''' </summary>
    Public Class DescriptionGroup : Implements IComparable(Of DescriptionGroup)
        Private mHeaderName As String
        Private mOptionDelimiter As String
        Private mUnitIndex As String
        Private mUnitIndexKey As String
        Private mOrgUnitIndex As String
        Private mDescription As StringBuilder
        Private mOrder As Integer
        Private mTeir As Integer
        Private mUnitType As String
        Private mParentDescGroup As DescriptionGroup
        Private mUniqueID As Integer
        Private mSortOrder As SortelvoTecum
        Private mGroupCommonDesc As Boolean
        Private mUniqueUnitIndex As Integer

        Public Property HeaderName() As String
            Get
                Return mHeaderName
            End Get
            Set(ByVal value As String)
                mHeaderName = value
            End Set
        End Property

        Public Property OptionDelimiter() As String
            Get
                Return mOptionDelimiter
            End Get
            Set(ByVal value As String)
                mOptionDelimiter = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return mDescription.ToString
            End Get
            Set(ByVal value As String)
                ' Assigning replaces the builder, so any text added earlier with AddToDesc is
                ' lost.
                mDescription = New StringBuilder
                mDescription.Append(value)
            End Set
        End Property

        Public Property Order() As Integer
            Get
                Return mOrder
            End Get
            Set(ByVal value As Integer)
                mOrder = value
            End Set
        End Property

        Public Property Teir() As Integer
            Get
                Return mTeir
            End Get
            Set(ByVal value As Integer)
                mTeir = value
            End Set
        End Property

        Public Property UnitType() As String
            Get
                Return mUnitType
            End Get
            Set(ByVal value As String)
                mUnitType = value
            End Set
        End Property

        Public Property UnitIndex() As String
            Get
                Return mUnitIndex
            End Get
            Set(ByVal value As String)
                mUnitIndex = value
            End Set
        End Property

        Public Property UnitIndexKey() As String
            Get
                Return mUnitIndexKey
            End Get
            Set(ByVal value As String)
                mUnitIndexKey = value
            End Set
        End Property

        Public Property OrginalUnitIndex() As String
            Get
                Return mOrgUnitIndex
            End Get
            Set(ByVal value As String)
                mOrgUnitIndex = value
            End Set
        End Property

        Public Property AssociatedDescGroup() As DescriptionGroup
            Get
                Return mParentDescGroup
            End Get
            Set(ByVal value As DescriptionGroup)
                mParentDescGroup = value
            End Set
        End Property

        Public Property UniqueID() As Integer
            Get
                Return mUniqueID
            End Get
            Set(ByVal value As Integer)
                mUniqueID = value
            End Set
        End Property

        Public Property SortOrder() As SortelvoTecum
            Get
                Return mSortOrder
            End Get
            Set(ByVal value As SortelvoTecum)
                mSortOrder = value
            End Set
        End Property

        Public Property GroupCommonDescriptions() As Boolean
            Get
                Return mGroupCommonDesc
            End Get
            Set(ByVal value As Boolean)
                mGroupCommonDesc = value
            End Set
        End Property

        Public Property UniqueUnitIndex() As Integer
            Get
                Return mUniqueUnitIndex
            End Get
            Set(ByVal value As Integer)
                mUniqueUnitIndex = value
            End Set
        End Property

        ''' <summary>
        ''' OptionDelimiter defaults to "", so entries added with AddToDesc are joined with nothing
        ''' between them unless a delimiter is given.
        ''' </summary>
        Public Sub New(ByVal sUnitIndex As String, ByVal sUnitType As String, _
                       ByVal iOrder As Integer, ByVal sHeaderName As String, _
                       Optional ByVal sOptionDelimiter As String = "")
            mUnitIndex = sUnitIndex
            mUnitType = sUnitType
            mOrder = iOrder
            mHeaderName = sHeaderName
            mOptionDelimiter = sOptionDelimiter
            mDescription = New StringBuilder
        End Sub

        ''' <summary>
        ''' The delimiter goes only between entries: "a" and then "b" with ", " gives "a, b".
        ''' </summary>
        Public Sub AddToDesc(ByVal value As String)
            If mDescription.Length = 0 Then
                mDescription.Append(value)
            Else
                mDescription.Append(mOptionDelimiter)
                mDescription.Append(value)
            End If
        End Sub

        ''' <summary>
        ''' Only this instance's GroupCommonDescriptions and SortOrder decide the comparison; the
        ''' other group's settings are ignored. Without grouping, keys such as "Window #1-10" are
        ''' compared as strings, so "Window #1-10" sorts before "Window #1-9". With grouping, Order
        ''' is compared as a number and ties fall back to comparing UnitIndex as a string.
        ''' </summary>
        Public Function CompareTo(ByVal other As DescriptionGroup) As Integer Implements IComparable(Of DescriptionGroup).CompareTo
            Dim x, y As String
            Dim myStr As New StringBuilder
            If Not mGroupCommonDesc Then
                myStr.Append(UnitType.ToString())
                myStr.Append(" #")
                myStr.Append(UnitIndex)
                myStr.Append("-")
                myStr.Append(Order)
                x = myStr.ToString
                myStr = New StringBuilder
                myStr.Append(other.UnitType.ToString())
                myStr.Append(" #")
                myStr.Append(other.UnitIndex)
                myStr.Append("-")
                myStr.Append(other.Order)
                y = myStr.ToString
                Select Case mSortOrder
                    Case SortelvoTecum.Ascending
                        Return x.CompareTo(y)
                    Case SortelvoTecum.Descending
                        Return y.CompareTo(x)
                End Select
            Else
                Dim result As Integer
                Select Case mSortOrder
                    Case SortelvoTecum.Ascending
                        result = Me.Order.CompareTo(other.Order)
                        If result = 0 Then
                            result = Me.UnitIndex.CompareTo(other.UnitIndex)
                        End If
                        Return result
                    Case SortelvoTecum.Descending
                        result = other.Order.CompareTo(Me.Order)
                        If result = 0 Then
                            result = other.UnitIndex.CompareTo(UnitIndex)
                        End If
                        Return result
                End Select
            End If
        End Function
    End Class

    Partial Public Class DescriptionGroupList : Inherits CollectionBase
        ''' <summary>
        ''' Rebuilt by UpdateDescription on every read of Description.
        ''' </summary>
        Private mDescription As StringBuilder
        Private mGroupCommonDesc As Boolean
        Private mCounter As Integer
        ''' <summary>
        ''' DescriptionLength starts at 35 and mIndent at three spaces; IndentCharLength reports
        ''' mIndent.Length.
        ''' </summary>
        Private mDescLength As Integer
        Private mIndent As String
        Private mSortOrder As SortelvoTecum

        ''' <summary>
        ''' Each read calls UpdateDescription first, so the text reflects the groups currently in
        ''' the list.
        ''' </summary>
        Public ReadOnly Property Description() As String
            Get
                UpdateDescription()
                Return mDescription.ToString
            End Get
        End Property

        Public Property GroupCommonDescriptions() As Boolean
            Get
                ' return if the common description should be grouped together
                Return mGroupCommonDesc
            End Get
            Set(ByVal value As Boolean)
                mGroupCommonDesc = value
            End Set
        End Property

        Public Property DescriptionLength() As Integer
            Get
                Return mDescLength
            End Get
            Set(ByVal Value As Integer)
                mDescLength = Value
            End Set
        End Property

        Public Property IndentCharLength() As Integer
            Get
                ' idents the seperator value, used in marginalizing the description
                Return mIndent.Length
            End Get
            Set(ByVal value As Integer)
                ' The setter passes the length to ApplyIndentLength instead of storing it
                ' directly.
                ApplyIndentLength(value)
            End Set
        End Property

        Public Property SortOrder() As SortelvoTecum
            Get
                Return mSortOrder
            End Get
            Set(ByVal value As SortelvoTecum)
                ' SetSortOrder runs right after the new value is stored, so it sees the updated
                ' direction.
                mSortOrder = value
                SetSortOrder()
            End Set
        End Property

        ''' <summary>
        ''' Defaults: grouping off unless requested, an empty description, length 35, a three-space
        ''' indent and ascending order.
        ''' </summary>
        Public Sub New(Optional ByVal GroupCommonDesc As Boolean = False)
            mGroupCommonDesc = GroupCommonDesc
            mDescription = New StringBuilder
            mCounter = 0
            mDescLength = 35
            mIndent = "   "
            mSortOrder = SortelvoTecum.Ascending
        End Sub

        ''' <summary>
        ''' Add and both AddRange overloads go through AddDescriptionGroup, so each group is handled
        ''' the same way however it is added.
        ''' </summary>
        Public Sub Add(ByVal DescGroup As DescriptionGroup)
            AddDescriptionGroup(DescGroup)
        End Sub

        Public Sub AddRange(ByVal DescList As List(Of DescriptionGroup))
            ' A Nothing or empty list is ignored without error.
            If DescList IsNot Nothing AndAlso DescList.Count > 0 Then
                For Each desc As DescriptionGroup In DescList
                    AddDescriptionGroup(desc)
                Next
            End If
        End Sub

        Public Sub AddRange(ByVal DescList As DescriptionGroupList)
            If DescList IsNot Nothing AndAlso DescList.Count > 0 Then
                For Each desc As DescriptionGroup In DescList
                    AddDescriptionGroup(desc)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Casts the stored object back to DescriptionGroup, the only type the Add methods put into
        ''' the list.
        ''' </summary>
        Default Overridable ReadOnly Property Item(ByVal index As Integer) As DescriptionGroup
            Get
                Return CType(List(index), DescriptionGroup)
            End Get
        End Property
    End Class
End Class
