Option Strict Off
Option Explicit On

Imports System.Collections.ObjectModel
Imports ZALDETIA.PK3.PKLibrary
Imports ZALDETIA.PK1.PKLibrary
Imports WeltaRia
Imports TormeVex

Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

#Region "Inner Classes"
    ''' <summary>
    ''' Simple class that handles the details of an Item/ID In the Description while
    ''' Also holding the value for the ID specified. 
    ''' </summary>
    Public Class DescriptionItem
        Implements IComparable(Of DescriptionItem)

#Region "Data Members"
        Private m_sKeyID As String = String.Empty
        Private m_sValueID As String = String.Empty
        Private m_sKeyDisplay As String = String.Empty
        Private m_sValueDisplay As String = String.Empty
        ''' <summary>
        ''' Items built with the shorter constructors all keep Order 1, compare equal to each other,
        ''' and get no set order from Sort.
        ''' </summary>
        Private m_iOrder As Int32 = 1
        Private m_eIDType As ItemType = ItemType.Question
        Private m_bVisible As Boolean = True
        Private m_sDelimeter As String = KEY_VALUE_DELIMITER
        Private m_bEndOfLine As Boolean = False
        Private m_eDisplayType As ItemDisplayType = ItemDisplayType.KeyAndValue
        Private m_bShowBlankValue As Boolean = True
        Private m_sItemPrefix As String = String.Empty
        Private m_sItemSuffix As String = String.Empty
        Private m_sKeyPrefix As String = String.Empty
        Private m_sKeySuffix As String = String.Empty
        Private m_sValuePrefix As String = String.Empty
        Private m_sValueSuffix As String = String.Empty

        ''' <summary>
        ''' These defaults print numbers exactly as entered: decimal output with no rounding.
        ''' </summary>
        Private m_bReportAsDecimal As Boolean = True
        Private m_bRoundValues As Boolean = False
        Private m_fRoundingTolerance As [Single] = ROUNDING_TOLERANCE_DEFAULT
#End Region

#Region "Properties"
        ''' <summary>
        ''' The ID for the key
        ''' </summary>
        Public Property KeyID As String
            Get
                Return m_sKeyID
            End Get
            Set(value As String)
                m_sKeyID = value
            End Set
        End Property

        ''' <summary>
        ''' The ID for the value
        ''' </summary>
        Public Property ValueID As String
            Get
                Return m_sValueID
            End Get
            Set(value As String)
                m_sValueID = value
            End Set
        End Property

        ''' <summary>
        ''' The Item to display (before a delimeter)
        ''' </summary>
        Public Property KeyDisplay As String
            Get
                Return m_sKeyDisplay
            End Get
            Set(value As String)
                m_sKeyDisplay = value
            End Set
        End Property

        ''' <summary>
        ''' The Value to display after the delimeter
        ''' </summary>
        Public Property ValueDisplay As String
            Get
                Return m_sValueDisplay
            End Get
            Set(value As String)
                m_sValueDisplay = value
            End Set
        End Property

        ''' <summary>
        ''' The Order in which to List this ID/Value set
        ''' </summary>
        Public Property Order As Int32
            Get
                Return m_iOrder
            End Get
            Set(value As Int32)
                m_iOrder = value
            End Set
        End Property

        ''' <summary>
        ''' Let's us know if the ID we're passed is a Question or a Parameter.
        ''' </summary>
        Public Property IDType As ItemType
            Get
                Return m_eIDType
            End Get
            Set(value As ItemType)
                m_eIDType = value
            End Set
        End Property

        ''' <summary>
        ''' Is this Item/Value set visible?
        ''' </summary>
        Public Property Visible As Boolean
            Get
                Return m_bVisible
            End Get
            Set(value As Boolean)
                m_bVisible = value
            End Set
        End Property

        ''' <summary>
        ''' Delimeter to use between the Item and Value Display
        ''' </summary>
        Public Property Delimeter As String
            Get
                Return m_sDelimeter
            End Get
            Set(value As String)
                m_sDelimeter = value
            End Set
        End Property

        ''' <summary>
        ''' Does this Item/Value set end the line?
        ''' </summary>
        Public Property EndOfLine As Boolean
            Get
                Return m_bEndOfLine
            End Get
            Set(value As Boolean)
                m_bEndOfLine = value
            End Set
        End Property

        ''' <summary>
        '''  Determines display method for the item.
        ''' </summary>
        Public Property DisplayType As ItemDisplayType
            Get
                Return m_eDisplayType
            End Get
            Set(value As ItemDisplayType)
                m_eDisplayType = value
            End Set
        End Property

        ''' <summary>
        ''' Set to true to show the item when the value is left-blank (Such as Traversible forms)
        ''' </summary>
        Public Property ShowBlankValue As Boolean
            Get
                Return m_bShowBlankValue
            End Get
            Set(value As Boolean)
                m_bShowBlankValue = value
            End Set
        End Property

        ''' <summary>
        ''' Prefix to the item to be added when displaying it
        ''' </summary>
        Public Property ItemPrefix As String
            Get
                Return m_sItemPrefix
            End Get
            Set(value As String)
                m_sItemPrefix = value
            End Set
        End Property

        ''' <summary>
        ''' Suffix to the item to be added when displaying it.
        ''' </summary>
        Public Property ItemSuffix As String
            Get
                Return m_sItemSuffix
            End Get
            Set(value As String)
                m_sItemSuffix = value
            End Set
        End Property

        ''' <summary>
        ''' Prefix to the Key to be added when displaying it
        ''' </summary>
        Public Property KeyPrefix As String
            Get
                Return m_sKeyPrefix
            End Get
            Set(value As String)
                m_sKeyPrefix = value
            End Set
        End Property

        ''' <summary>
        ''' Suffix to the Key to be added when displaying it
        ''' </summary>
        Public Property KeySuffix As String
            Get
                Return m_sKeySuffix
            End Get
            Set(value As String)
                m_sKeySuffix = value
            End Set
        End Property

        ''' <summary>
        ''' Prefix to the Value to be added when displaying it
        ''' </summary>
        Public Property ValuePrefix As String
            Get
                Return m_sValuePrefix
            End Get
            Set(value As String)
                m_sValuePrefix = value
            End Set
        End Property

        ''' <summary>
        ''' Suffix to the Value to be added when displaying it
        ''' </summary>
        Public Property ValueSuffix As String
            Get
                Return m_sValueSuffix
            End Get
            Set(value As String)
                m_sValueSuffix = value
            End Set
        End Property

        ''' <summary>
        ''' Flag for whether to report fractional values as decimals or fractions
        ''' </summary>
        Public Property ReportAsDecimal As Boolean
            Get
                Return m_bReportAsDecimal
            End Get
            Set(value As Boolean)
                m_bReportAsDecimal = value
            End Set
        End Property

        ''' <summary>
        ''' Flag to get whether real number values should be rounded
        ''' </summary>
        Public Property RoundValues As Boolean
            Get
                Return m_bRoundValues
            End Get
            Set(value As Boolean)
                m_bRoundValues = value
            End Set
        End Property

        ''' <summary>
        ''' The tolerance to which real number values should be rounded
        ''' </summary>
        Public Property RoundingTolerance As [Single]
            Get
                Return m_fRoundingTolerance
            End Get
            Set(value As [Single])
                m_fRoundingTolerance = value
            End Set
        End Property
#End Region

#Region "Constructors"
        Public Sub New()

        End Sub

        ''' <summary>
        ''' This keeps the default Order of 1, KeyAndValue display and Question type.
        ''' </summary>
        Public Sub New(ByVal NewKeyID As String, ByVal NewValueID As String, ByVal NewKeyDisplay As String, ByVal NewValueDisplay As String, ByVal NewVisible As Boolean)
            m_sKeyID = NewKeyID
            m_sValueID = NewValueID
            m_sKeyDisplay = NewKeyDisplay
            m_sValueDisplay = NewValueDisplay
            m_bVisible = NewVisible
        End Sub

        Public Sub New(ByVal NewKeyID As String, ByVal NewValueID As String, ByVal NewKeyDisplay As String, ByVal NewValueDisplay As String, ByVal NewVisible As Boolean, ByVal Order As Int32)
            m_sKeyID = NewKeyID
            m_sValueID = NewValueID
            m_sKeyDisplay = NewKeyDisplay
            m_sValueDisplay = NewValueDisplay
            m_bVisible = NewVisible
            m_iOrder = Order
        End Sub

        Public Sub New(ByVal NewKeyID As String, ByVal NewValueID As String, ByVal NewKeyDisplay As String, ByVal NewValueDisplay As String, ByVal NewVisible As Boolean, ByVal Order As Int32, ByVal ItemDisplay As ItemDisplayType, ByVal ItType As ItemType)
            m_sKeyID = NewKeyID
            m_sValueID = NewValueID
            m_sKeyDisplay = NewKeyDisplay
            m_sValueDisplay = NewValueDisplay
            m_bVisible = NewVisible
            m_iOrder = Order
            m_eDisplayType = ItemDisplay
            m_eIDType = ItType
        End Sub
#End Region

#Region "Functions"
        ''' <summary>
        ''' Assembles the Item into it's proper display order
        ''' </summary>
        ''' <returns>The Item, formatted and ready to use</returns>
        Public Function PrintItem() As String
            Dim sbDescription As New System.Text.StringBuilder
            sbDescription.Append(m_sItemPrefix)
            ' Only KeyAndValue writes the delimiter. Any other DisplayType value writes just
            ' ItemPrefix and ItemSuffix. Example: KeyDisplay "Width", Delimeter ": ", ValueDisplay
            ' "36" and ValueSuffix " in" print "Width: 36 in".
            Select Case m_eDisplayType
                Case ItemDisplayType.KeyAndValue
                    sbDescription.Append(m_sKeyPrefix)
                    sbDescription.Append(m_sKeyDisplay)
                    sbDescription.Append(m_sKeySuffix)
                    sbDescription.Append(m_sDelimeter)
                    sbDescription.Append(m_sValuePrefix)
                    sbDescription.Append(FormatValueForDisplay())
                    sbDescription.Append(m_sValueSuffix)
                Case ItemDisplayType.KeyOnly
                    sbDescription.Append(m_sKeyPrefix)
                    sbDescription.Append(m_sKeyDisplay)
                    sbDescription.Append(m_sKeySuffix)
                Case ItemDisplayType.ValueOnly
                    sbDescription.Append(m_sValuePrefix)
                    sbDescription.Append(FormatValueForDisplay())
                    sbDescription.Append(m_sValueSuffix)
            End Select
            sbDescription.Append(m_sItemSuffix)
            Return sbDescription.ToString

        End Function

        ''' <summary>
        ''' Print debug info
        ''' </summary>
        Public Sub PrintDebugInfo(ByVal DebugXML As Xml.XmlWriter)
            DebugXML.WriteStartElement("Item")
            DebugXML.WriteAttributeString("KeyID", m_sKeyID)
            DebugXML.WriteAttributeString("ValueID", m_sValueID)
            DebugXML.WriteAttributeString("KeyDisplay", m_sKeyDisplay)
            DebugXML.WriteAttributeString("ValueDisplay", m_sValueDisplay)
            DebugXML.WriteAttributeString("Delimiter", m_sDelimeter)
            DebugXML.WriteAttributeString("DisplayType", m_eDisplayType.ToString)
            DebugXML.WriteAttributeString("EndOfLine", m_bEndOfLine.ToString)
            DebugXML.WriteAttributeString("IDType", m_eIDType.ToString)
            DebugXML.WriteAttributeString("ItemPrefix", m_sItemPrefix)
            DebugXML.WriteAttributeString("ItemSuffix", m_sItemSuffix)
            DebugXML.WriteAttributeString("KeyPrefix", m_sKeyPrefix)
            DebugXML.WriteAttributeString("KeySuffix", m_sKeySuffix)
            DebugXML.WriteAttributeString("Order", m_iOrder.ToString)
            DebugXML.WriteAttributeString("ReportAsDecimal", m_bReportAsDecimal.ToString)
            ' This uses current-culture formatting, so the decimal separator in the XML varies by
            ' machine.
            DebugXML.WriteAttributeString("RoundingTolerance", m_fRoundingTolerance.ToString)
            DebugXML.WriteAttributeString("RoundValues", m_bRoundValues.ToString)
            DebugXML.WriteAttributeString("ShowBlankValue", m_bShowBlankValue.ToString)
            DebugXML.WriteAttributeString("ValuePrefix", m_sValuePrefix)
            DebugXML.WriteAttributeString("ValueSuffix", m_sValueSuffix)
            DebugXML.WriteAttributeString("Visible", m_bVisible.ToString)
            DebugXML.WriteEndElement()
        End Sub
        ''' <summary>
        ''' IComparer Interface implementation. Used to compare DescriptionItem instances.
        ''' </summary>
        Public Function CompareTo(ByVal other As DescriptionItem) As Integer Implements IComparable(Of DescriptionItem).CompareTo
            ' Sorts ascending by Order. A Nothing other throws NullReferenceException rather than
            ' sorting first. Equal orders return 0, which leaves their relative position to the
            ' unstable sort.
            If other.Order > m_iOrder Then
                Return -1
            End If
            If other.Order < m_iOrder Then
                Return 1
            End If
            Return 0
        End Function

        Private Function FormatValueForDisplay() As String
            ' Apply formatting, if this we have a real number.
            Dim returnValue = m_sValueDisplay
            Dim valueNumeric As [Single]
            ' TryParse uses the current culture, so the accepted separators depend on it. Under
            ' en-US, "1,000" parses as 1000. Text that does not parse is returned as is.
            If [Single].TryParse(m_sValueDisplay, valueNumeric) Then
                ' Check setting that controls whether fractions should be output as decimals.
                If m_bReportAsDecimal Then
                    ' Apply rounding if enabled and value looks like a decimal number.
                    If m_bRoundValues Then
                        valueNumeric = SharedLibrary.MathHelpers.Round(valueNumeric, m_fRoundingTolerance)
                        ' Single holds about seven significant digits, so "1234567.89" comes back
                        ' as "1234568". Output uses current-culture formatting, so "1,000" becomes
                        ' "1000".
                        returnValue = valueNumeric.ToString()
                    End If
                Else
                    ' Convert decimal value to fraction string.
                    returnValue = GeneralMath.ConvertDecimalToFraction(valueNumeric, ROUNDING_TOLERANCE_DEFAULT)
                End If
            End If
            Return returnValue
        End Function

#End Region
    End Class

    ''' <summary>
    ''' Class that holds all of the bits and pieces that make up the Description that we'll be generating
    ''' </summary>
    Partial Public Class DescriptionSegment

#Region "Data Members"
#End Region

        ''' <summary>
        ''' Add an item to the list.
        ''' </summary>
        ''' <param name="KeyID">ItemID. Primarily used to look up values in the Description Process</param>
        ''' <param name="ValueID">Value ID</param>
        ''' <param name="KeyDisplay">Text to display before the value</param>
        ''' <param name="ValueDisplay">Value to display</param>
        ''' <param name="Visible">Whether the item is printed with the segment</param>
        ''' <param name="Order">Specify the order to put the item in. If blank it'll put it at the end.</param>
        Public Sub AddItem(ByVal KeyID As String, ByVal ValueID As String, ByVal KeyDisplay As String, ByVal ValueDisplay As String, ByVal Visible As Boolean, _
                           ByVal Order As Int32?, ByVal ItemDisplay As ItemDisplayType, ByVal ItType As ItemType)

            If Order Is Nothing Then
                ' The default order is one step past the current count. For example, with two
                ' items already in the list, the new one gets 3 * ORDER_INCREMENT. It depends only
                ' on Count, so it can equal an explicit Order given earlier.
                Order = (m_lstItems.Count + 1) * ORDER_INCREMENT
            End If
            ' The lookup key is KeyID, so adding a second item with the same KeyID throws
            ' ArgumentException. Items stay in insertion order until Sort is called.
            m_lstItems.Add(New DescriptionItem(KeyID, ValueID, KeyDisplay, ValueDisplay, Visible, Order, ItemDisplay, ItType))
        End Sub

        ''' <summary>
        ''' Adds static text
        ''' </summary>
        Public Sub AddStaticText(ByVal Text As String, ByVal Order As Int32?)
            Dim iOrder As Int32
            If Order Is Nothing Then
                iOrder = (m_lstItems.Count + 1) * ORDER_INCREMENT
            Else
                iOrder = Order
            End If
            ' Text also serves as the KeyID, so adding the same static text twice to one segment
            ' throws ArgumentException.
            m_lstItems.Add(New DescriptionItem(Text, Text, "", Text, True, iOrder, ItemDisplayType.ValueOnly, ItemType.Text))
        End Sub
        ''' <summary>
        ''' Adds static text
        ''' </summary>
        Public Sub AddStaticText(ByVal Text As String, ByVal PrevItem As String)
            ' If PrevItem is not in the list, nothing is added and no error is raised.
            If m_lstItems.Contains(PrevItem) Then
                Dim descItem = m_lstItems(PrevItem)
                ' The new item is appended at the end and only moves after PrevItem once Sort
                ' runs. It lands before the following item only if ORDER_INSERT_OFFSET is smaller
                ' than the gap to that item's Order.
                m_lstItems.Add(New DescriptionItem(Text, Text, "", Text, True, descItem.Order + ORDER_INSERT_OFFSET, ItemDisplayType.ValueOnly, ItemType.Text))
            End If
        End Sub


        Public Function PrintSegment(ByVal AllEndLines As Boolean, ByRef LastItemEndsLine As Boolean) As String
            Dim sbDescription As New System.Text.StringBuilder
            LastItemEndsLine = False

            ' Items print in list order, so Sort must run first for Order to take effect. Hidden
            ' items are skipped and do not change LastItemEndsLine.
            For Each desc In m_lstItems
                If desc.Visible Then
                    Dim sItem = desc.PrintItem
                    ' The test is on text length, not item count. If the earlier visible items
                    ' printed nothing, the next item gets no leading delimiter.
                    If sbDescription.Length > 0 Then
                        ' The delimiter and space are written before the line break, so they end
                        ' the previous line. With a delimiter of "," and a line-ending item A, the
                        ' output is "A, ", then a new line, then "B".
                        sbDescription.Append(m_sItemDelimeter)
                        sbDescription.Append(" ")
                        If LastItemEndsLine Then
                            sbDescription.AppendLine()
                        End If
                    End If
                    sbDescription.Append(sItem)
                    ' This is passed back ByRef so the caller knows whether the last visible item
                    ' asked to end the line. It stays False when no item is visible.
                    LastItemEndsLine = AllEndLines OrElse desc.EndOfLine
                End If
            Next

            Return sbDescription.ToString
        End Function

        ''' <summary>
        ''' Print debug info
        ''' </summary>
        Public Sub PrintDebugInfo(ByVal DebugXML As Xml.XmlWriter)
            DebugXML.WriteStartElement("Segment")
            DebugXML.WriteAttributeString("SegmentKeyType", m_eKeyType.ToString)
            ' DirectCast throws InvalidCastException if m_oKey does not match m_eKeyType, and a
            ' Nothing key throws when its member is read. Any other key type writes no SegmentKey
            ' attribute.
            Select Case m_eKeyType
                Case SegmentKeyType.Window
                    DebugXML.WriteAttributeString("SegmentKey", DirectCast(m_oKey, AWindow).ShortDescription)
                Case SegmentKeyType.Windowset
                    DebugXML.WriteAttributeString("SegmentKey", DirectCast(m_oKey, AWindowset).ShortDescription)
                Case SegmentKeyType.Glass
                    DebugXML.WriteAttributeString("SegmentKey", DirectCast(m_oKey, Glass).StartX.ToString & "," & DirectCast(m_oKey, Glass).StartY.ToString)
                Case SegmentKeyType.Wrapping
                    DebugXML.WriteAttributeString("SegmentKey", DirectCast(m_oKey, AVSAWrapping).WrapID.ToString)
                Case SegmentKeyType.Mull
                    ' MullType and MullOrientation are joined with no separator between them.
                    DebugXML.WriteAttributeString("SegmentKey", DirectCast(m_oKey, Mull).MullType.ToString & DirectCast(m_oKey, Mull).MullOrientation)
            End Select

            DebugXML.WriteAttributeString("KeyIndex", m_iUnitIndex.ToString)
            DebugXML.WriteAttributeString("ItemDelimiter", m_sItemDelimeter)
            DebugXML.WriteAttributeString("SegmentPrefix", m_sSegmentPrefix)
            DebugXML.WriteAttributeString("Visible", m_bVisible.ToString)

            ' All segment attributes must be written before this child element starts, because
            ' XmlWriter does not accept attributes after element content.
            DebugXML.WriteStartElement("Items")
            DebugXML.WriteAttributeString("Count", m_lstItems.Count.ToString)
            For Each itm In m_lstItems
                itm.PrintDebugInfo(DebugXML)
            Next
            DebugXML.WriteEndElement()

            DebugXML.WriteEndElement()
        End Sub


        ''' <summary>
        ''' Sort the segment's description items
        ''' </summary>
        Public Sub Sort()
            m_lstItems.Sort()
        End Sub

    End Class

    ''' <summary>
    ''' A DescriptionSource class that holds all info about the incoming Description sparks
    ''' </summary>
    Public Class DescriptionSource
#Region "Data Members"
        Private m_eSourceType As DescriptionSourceType
        Private m_oSource As Object
        Private m_lstWindows As WindowList
        Private m_lstWindowsets As WindowSetList
        Private m_lstMulls As MullList
        Private m_lstWrappings As WrappingList
        Private m_lstGeneratedDescriptions As List(Of Description)
        Private m_bContainsFullWindowsets As Boolean
        Private m_oOriginalSource As Object
#End Region

#Region "Properties"
        Public Property SourceType As DescriptionSourceType
            Get
                Return m_eSourceType
            End Get
            Set(value As DescriptionSourceType)
                m_eSourceType = value
            End Set
        End Property

        Public ReadOnly Property Source As Object
            Get
                Return m_oSource
            End Get
        End Property

        Public ReadOnly Property Windows As WindowList
            Get
                Return m_lstWindows
            End Get
        End Property

        Public ReadOnly Property Windowsets As WindowSetList
            Get
                Return m_lstWindowsets
            End Get
        End Property

        Public ReadOnly Property Mulls As MullList
            Get
                Return m_lstMulls
            End Get
        End Property

        Public ReadOnly Property Wrappings As WrappingList
            Get
                Return m_lstWrappings
            End Get
        End Property

        Public ReadOnly Property GeneratedDescriptions As List(Of Description)
            Get
                Return m_lstGeneratedDescriptions
            End Get
        End Property

        Public ReadOnly Property ContainsFullWindowsets As Boolean
            Get
                Return m_bContainsFullWindowsets
            End Get
        End Property

        Public Property OriginalSource As Object
            Get
                Return m_oOriginalSource
            End Get
            Set(value As Object)
                m_oOriginalSource = value
            End Set
        End Property
#End Region

#Region "Constructors"
        Public Sub New()
            m_eSourceType = DescriptionSourceType.Other
            m_oSource = Nothing
            m_lstWindows = New WindowList
            m_lstWindowsets = New WindowSetList
            m_lstMulls = New MullList
            m_lstWrappings = New WrappingList
            m_lstGeneratedDescriptions = New List(Of Description)
            ' An empty source counts as holding full windowsets.
            m_bContainsFullWindowsets = True
            m_oOriginalSource = Nothing
        End Sub

        ''' <summary>
        ''' Create a new DescriptionSource Instance using the information from the selected Common
        ''' </summary>
        ''' <param name="SourceCommon">Common instance</param>
        Public Sub New(ByVal SourceCommon As AVSACommon)
            m_eSourceType = DescriptionSourceType.Common
            m_oSource = SourceCommon
            m_lstWindows = SourceCommon.Windows
            m_lstWindowsets = SourceCommon.WindowSets

            m_lstWrappings = New WrappingList
            ' Only the first window's ParentWrapping is taken. With no windows, Wrappings stays
            ' empty.
            If SourceCommon.Windows.Count > 0 Then
                m_lstWrappings.Add(SourceCommon.Windows(0).ParentWrapping)
            End If
            m_lstMulls = GetMullsForCommon(SourceCommon)

            m_lstGeneratedDescriptions = New List(Of Description)

            m_bContainsFullWindowsets = True
            ' The flag becomes False once any window of any windowset is missing from Windows.
            ' Exit For leaves only the inner loop; the outer loop keeps going but cannot set the
            ' flag back to True.
            For Each ws As AWindowset In m_lstWindowsets
                For Each w As AWindow In ws.Windows
                    If Not m_lstWindows.Contains(w) Then
                        m_bContainsFullWindowsets = False
                        Exit For
                    End If
                Next
            Next
            m_oOriginalSource = Nothing
        End Sub

        ''' <summary>
        ''' Create a new instance of DescriptionSource using an AWindowGroup
        ''' </summary>
        ''' <param name="sourceWindowGroup">The windowgroup to create the description source from</param>
        Public Sub New(ByVal sourceWindowGroup As AWindowGroup)
            ' This must come first so every list exists before Wrappings.Add below.
            ' ContainsFullWindowsets keeps the default True without being checked here.
            Me.New()
            m_eSourceType = DescriptionSourceType.Windowgroup
            m_oSource = sourceWindowGroup
            m_lstWindows = sourceWindowGroup.GetAllWindows
            m_lstWindowsets = sourceWindowGroup.WindowSets
            For Each mwg As AMullWindowGroup In sourceWindowGroup.mullWindowGroups
                m_lstWrappings.Add(mwg.WrappingDLL)
            Next
            m_lstMulls = sourceWindowGroup.mulls
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Class to hold the parameters that are passed to a <see cref="CustomDescriptionCondition">Custom Description Condition</see>
    ''' </summary>
    Public Class CustomDescriptionConditionParam
#Region "Data Members"
        Private m_oCurrentDescription As NonCS_Description.Description
        Private m_oCurrentDescriptionSource As NonCS_Description.DescriptionSource
        Private m_oCurrentDescriptionSegment As NonCS_Description.DescriptionSegment
        Private m_oCurrentDescriptionSection As NonCS_Description.DescriptionSection
#End Region

#Region "Properties"
        Public ReadOnly Property CurrentDescription As NonCS_Description.Description
            Get
                Return m_oCurrentDescription
            End Get
        End Property

        Public ReadOnly Property CurrentDescriptionSource As NonCS_Description.DescriptionSource
            Get
                Return m_oCurrentDescriptionSource
            End Get
        End Property

        Public ReadOnly Property CurrentDescriptionSegment As NonCS_Description.DescriptionSegment
            Get
                Return m_oCurrentDescriptionSegment
            End Get
        End Property

        Public ReadOnly Property CurrentDescriptionSection As NonCS_Description.DescriptionSection
            Get
                Return m_oCurrentDescriptionSection
            End Get
        End Property
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Create a blank instance with all new Sub-objects as well.
        ''' </summary>
        Public Sub New()
            ' Each property gets a new empty object, so none is Nothing after this constructor.
            m_oCurrentDescription = New NonCS_Description.Description
            m_oCurrentDescriptionSource = New NonCS_Description.DescriptionSource
            m_oCurrentDescriptionSegment = New NonCS_Description.DescriptionSegment
            m_oCurrentDescriptionSection = New NonCS_Description.DescriptionSection
        End Sub

        Public Sub New(ByVal Desc As NonCS_Description.Description, ByVal Source As NonCS_Description.DescriptionSource, ByVal Section As NonCS_Description.DescriptionSection, ByVal Segment As NonCS_Description.DescriptionSegment)
            m_oCurrentDescription = Desc
            m_oCurrentDescriptionSource = Source
            m_oCurrentDescriptionSection = Section
            m_oCurrentDescriptionSegment = Segment
        End Sub

        Public Sub New(ByVal Desc As NonCS_Description.Description, ByVal Source As NonCS_Description.DescriptionSource, ByVal Section As NonCS_Description.DescriptionSection)
            m_oCurrentDescription = Desc
            m_oCurrentDescriptionSource = Source
            m_oCurrentDescriptionSection = Section

            ' When no segment is passed, a new blank one is supplied instead of Nothing.
            m_oCurrentDescriptionSegment = New NonCS_Description.DescriptionSegment
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Class to hold the parameters that are passed to a <see cref="CustomDescriptionAction">Custom Description Action</see>
    ''' </summary>
    Public Class CustomDescriptionActionParam
#Region "Data Members"
        Private m_oCurrentDescription As NonCS_Description.Description
        Private m_oCurrentSource As NonCS_Description.DescriptionSource
        Private m_oCurrentSection As NonCS_Description.DescriptionSection
        Private m_oCurrentItem As NonCS_Description.DescriptionItem
#End Region

#Region "Properties"
        Public ReadOnly Property CurrentDescription As NonCS_Description.Description
            Get
                Return m_oCurrentDescription
            End Get
        End Property

        Public ReadOnly Property CurrentSource As NonCS_Description.DescriptionSource
            Get
                Return m_oCurrentSource
            End Get
        End Property

        Public ReadOnly Property CurrentSection As NonCS_Description.DescriptionSection
            Get
                Return m_oCurrentSection
            End Get
        End Property

        Public ReadOnly Property CurrentItem As NonCS_Description.DescriptionItem
            Get
                Return m_oCurrentItem
            End Get
        End Property
#End Region

#Region "Constructors"
        Public Sub New()
            m_oCurrentDescription = New NonCS_Description.Description
            m_oCurrentSource = New NonCS_Description.DescriptionSource
            m_oCurrentSection = New NonCS_Description.DescriptionSection
            m_oCurrentItem = New NonCS_Description.DescriptionItem
        End Sub

        Public Sub New(ByVal Desc As NonCS_Description.Description, ByVal Source As NonCS_Description.DescriptionSource, ByVal Item As NonCS_Description.DescriptionItem)
            m_oCurrentDescription = Desc
            m_oCurrentSource = Source
            m_oCurrentItem = Item
            ' When no section is passed, a new blank one is supplied instead of Nothing.
            m_oCurrentSection = New NonCS_Description.DescriptionSection
        End Sub

        Public Sub New(ByVal Desc As NonCS_Description.Description, ByVal Source As NonCS_Description.DescriptionSource, ByVal Section As NonCS_Description.DescriptionSection, ByVal Item As NonCS_Description.DescriptionItem)
            m_oCurrentDescription = Desc
            m_oCurrentSource = Source
            m_oCurrentSection = Section
            m_oCurrentItem = Item
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Keyed List of Descriptions
    ''' </summary>
    Public Class DescriptionList
        Inherits KeyedCollection(Of String, Description)

        Protected Overrides Function GetKeyForItem(item As Description) As String
            Return item.Name
        End Function

        Public Function ContainsKey(ByVal Key As String) As Boolean
            ' This is a linear scan using the VB = operator, where Nothing equals "". A Nothing
            ' Key therefore matches an item with an empty Name instead of throwing, as the base
            ' Contains would. Case sensitivity follows Option Compare.
            For Each item As Description In Me.Items
                If item.Name = Key Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

    Public Class DescriptionSectionList
        Inherits KeyedCollection(Of String, DescriptionSection)

        Protected Overrides Function GetKeyForItem(item As DescriptionSection) As String
            Return item.Name
        End Function

        Public Function ContainsKey(ByVal Key As String) As Boolean
            ' This follows the same comparison rules as DescriptionList.ContainsKey, including
            ' Nothing matching an empty Name.
            For Each item As DescriptionSection In Me.Items
                If item.Name = Key Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Sort the DescriptionSections
        ''' </summary>
        Public Sub Sort()
            ' This sorts the inner list in place, as DescriptionItemList.Sort does. It needs
            ' DescriptionSection to be comparable, or Sort throws InvalidOperationException.
            Dim tmpList As List(Of DescriptionSection) = CType(Me.Items, List(Of DescriptionSection))
            tmpList.Sort()
        End Sub

        ''' <summary>
        ''' Get a section with the given name
        ''' </summary>
        Public Function GetSectionByName(ByVal Key As String) As DescriptionSection
            Dim descSection As DescriptionSection = Nothing
            ' This guard is needed because Dictionary is Nothing while the list is empty. Without
            ' it an empty list would throw instead of returning Nothing.
            If Dictionary IsNot Nothing Then
                Dictionary.TryGetValue(Key, descSection)
            End If
            Return descSection
        End Function
    End Class

    ''' <summary>
    ''' Keyed List of DescriptionSegments
    ''' </summary>
    Public Class DescriptionSegmentList
        Inherits KeyedCollection(Of Object, DescriptionSegment)

        Protected Overrides Function GetKeyForItem(item As DescriptionSegment) As Object
            ' Keys are compared with the key objects' own equality. A segment whose Key is Nothing
            ' is stored but left out of key lookup.
            Return item.Key
        End Function

        ''' <summary>
        ''' Return the items found with the provided name in each segment
        ''' </summary>
        ''' <param name="ItemName">Name of the item to be fetched</param>
        Public Function GetItemsByName(ByVal ItemName As String) As List(Of DescriptionItem)
            Dim retList As New List(Of DescriptionItem)
            For Each seg In Me.Items
                ' Segments without the named item, including empty ones, are skipped.
                Dim x = seg.Items.GetItemByName(ItemName)
                If x IsNot Nothing Then
                    retList.Add(x)
                End If
            Next
            Return retList
        End Function

        ''' <summary>
        ''' This runs the same search as GetItemsByName but keeps which segment each item came from.
        ''' </summary>
        Public Function GetSegItemsByItemName(ByVal ItemName As String) As Dictionary(Of DescriptionSegment, DescriptionItem)
            Dim retList As New Dictionary(Of DescriptionSegment, DescriptionItem)
            For Each seg In Me.Items
                Dim x = seg.Items.GetItemByName(ItemName)
                If x IsNot Nothing Then
                    retList.Add(seg, x)
                End If
            Next
            Return retList
        End Function
    End Class

    ''' <summary>
    ''' Indexed List of Descriptionitems
    ''' </summary>
    Public Class DescriptionItemList
        Inherits KeyedCollection(Of String, DescriptionItem)

        Protected Overrides Function GetKeyForItem(item As DescriptionItem) As String
            ' KeyID must be unique within one list. An item with a Nothing KeyID is stored but
            ' cannot be found by key.
            Return item.KeyID
        End Function

        ''' <summary>
        ''' Sort the DescriptionItem by order
        ''' </summary>
        Public Sub Sort()
            ' Items is the List(Of DescriptionItem) that Collection wraps by default, so this
            ' sorts the collection in place. The key lookup maps keys to items, not positions, so
            ' it stays valid after sorting. List.Sort is not stable, so items with the same Order
            ' may come out in any relative order.
            Dim tmpList As List(Of DescriptionItem) = CType(Me.Items, List(Of DescriptionItem))
            tmpList.Sort()
        End Sub

        ''' <summary>
        ''' Get an item by its key
        ''' </summary>
        Public Function GetItemByName(ByVal Key As String) As DescriptionItem
            Dim desc As DescriptionItem = Nothing
            ' The base Dictionary stays Nothing until the first item is added, so an empty list
            ' returns Nothing. A Nothing key throws once the list has items. A key that is not
            ' found returns Nothing.
            If Dictionary IsNot Nothing Then
                Dictionary.TryGetValue(Key, desc)
            End If
            Return desc
        End Function
    End Class
#End Region

End Class
