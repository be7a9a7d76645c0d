' Builds the printable text of one description section from segments of items that are grouped by
' a key object, with DescriptionSegment supplying each segment's items, printed text and label
' prefix. The AddItem overloads find the segment for a key or create it, and only at creation do
' the key type, index and parent units shape that segment's prefix. AddStaticTextItem only reaches
' segments that already exist, so item segments should be added before static text. PrintSection
' then writes an optional header, each visible segment's text with its prefix (or one block per
' distinct text when duplicates are combined), and finally the token replacements, caching the
' result in Text. CompareTo orders sections by Order, while Sort only asks each segment to sort
' itself.
Option Strict Off

Imports System.Text
Imports System.Xml
Imports WeltaRia.Interface
Imports WeltaRia.Interface.Report
Imports WeltaRia.Type.Interface
Imports WeltaRia.Type.Interface.Report

Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

#Region "Classes/Enumerations"

#Region "New Classes"

    ''' <summary>
    ''' A named, ordered block of the description; the segments list and token dictionary are
    ''' exposed read-only but can be changed in place by callers.
    ''' </summary>
    Public Class DescriptionSection
        Implements IComparable(Of NonCS_Description.DescriptionSection)

#Region "Fields"

        ' Header character(s) to show
        Private m_sHeaderText As String = String.Empty
        ''' <summary>
        ''' When not empty, these characters go on both sides of the header text, each separated by
        ''' a space.
        ''' </summary>
        Private m_sHeaderCharacters As String = SECTION_HEADER_CHARS_DEFAULT
        ''' <summary>
        ''' Name is set only by the constructors; the three-argument constructor lets it differ from
        ''' the displayed header text.
        ''' </summary>
        Private m_sSectionName As String = String.Empty

        ''' <summary>
        ''' Starts at 1; CompareTo sorts sections on this value alone.
        ''' </summary>
        Private m_iOrder As Integer = 1
        Private m_lstSegments As New NonCS_Description.DescriptionSegmentList

        Private m_bVisible As Boolean = True
        ''' <summary>
        ''' Nothing means PrintSection falls back to its ShowSectionHeaderDefault argument; True or
        ''' False overrides that argument.
        ''' </summary>
        Private m_bHeaderVisible As Nullable(Of Boolean) = Nothing
        ''' <summary>
        ''' When true, segments whose printed text is identical are printed once, led by all of
        ''' their prefixes joined together.
        ''' </summary>
        Private m_bCombineDuplicates As Boolean = True
        ''' <summary>
        ''' With only one segment (or one distinct text when combining), the prefix is left off
        ''' unless this is true.
        ''' </summary>
        Private m_bShowPrefixonSingleSegment As Boolean = False
        ''' <summary>
        ''' Number of line breaks written before every segment block after the first; see
        ''' AddLineFeeds for zero and negative values.
        ''' </summary>
        Private m_iLineBreaksBetweenSegments As Integer = 1
        ''' <summary>
        ''' When not empty, this replaces SEGMENT_PREFIX_DEFAULT inside segment prefixes at print
        ''' time; the segments' own prefixes are left unchanged.
        ''' </summary>
        Private m_sSegmentPrefix As String = String.Empty
        Private m_bShowPrefix As Boolean = True

        ' Token list 
        Private m_dctTokenReplacements As New Dictionary(Of String, String)

        ''' <summary>
        ''' Holds the output of the last PrintSection call and stays empty until PrintSection first
        ''' runs.
        ''' </summary>
        Private m_sText As String = String.Empty

#End Region

#Region "Properties"

        Public Property HeaderText() As String
            Get
                Return Me.m_sHeaderText
            End Get
            Set(ByVal value As String)
                Me.m_sHeaderText = value
            End Set
        End Property

        Public Property HeaderCharacters() As String
            Get
                Return Me.m_sHeaderCharacters
            End Get
            Set(ByVal value As String)
                Me.m_sHeaderCharacters = value
            End Set
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return Me.m_sSectionName
            End Get
        End Property

        Public Property Order() As Integer
            Get
                Return Me.m_iOrder
            End Get
            Set(ByVal value As Integer)
                Me.m_iOrder = value
            End Set
        End Property

        Public ReadOnly Property Segments() As NonCS_Description.DescriptionSegmentList
            Get
                Return Me.m_lstSegments
            End Get
        End Property

        Public Property Visible() As Boolean
            Get
                Return Me.m_bVisible
            End Get
            Set(ByVal value As Boolean)
                Me.m_bVisible = value
            End Set
        End Property

        Public Property HeaderVisible() As Nullable(Of Boolean)
            Get
                Return Me.m_bHeaderVisible
            End Get
            Set(ByVal value As Nullable(Of Boolean))
                Me.m_bHeaderVisible = value
            End Set
        End Property

        Public Property CombineDuplicateSegments() As Boolean
            Get
                Return Me.m_bCombineDuplicates
            End Get
            Set(ByVal value As Boolean)
                Me.m_bCombineDuplicates = value
            End Set
        End Property

        Public Property ShowPrefixOnSingleSegment() As Boolean
            Get
                Return Me.m_bShowPrefixonSingleSegment
            End Get
            Set(ByVal value As Boolean)
                Me.m_bShowPrefixonSingleSegment = value
            End Set
        End Property

        Public Property LineFeedsBetweenSegments() As Integer
            Get
                Return Me.m_iLineBreaksBetweenSegments
            End Get
            Set(ByVal value As Integer)
                Me.m_iLineBreaksBetweenSegments = value
            End Set
        End Property

        Public Property SegmentPrefix() As String
            Get
                Return Me.m_sSegmentPrefix
            End Get
            Set(ByVal value As String)
                Me.m_sSegmentPrefix = value
            End Set
        End Property

        Public Property ShowPrefix() As Boolean
            Get
                Return Me.m_bShowPrefix
            End Get
            Set(ByVal value As Boolean)
                Me.m_bShowPrefix = value
            End Set
        End Property

        Public ReadOnly Property TokenReplacements() As Dictionary(Of String, String)
            Get
                Return Me.m_dctTokenReplacements
            End Get
        End Property

        Public ReadOnly Property Text() As String
            Get
                Return Me.m_sText
            End Get
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Leaves the field defaults: empty name and header, order 1, no segments.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal SectionName As String)
            Me.New()
            Me.m_sHeaderText = SectionName
            Me.m_sSectionName = SectionName
        End Sub

        Public Sub New(ByVal SectionName As String, ByVal SectionOrder As Integer)
            Me.New()
            Me.m_sHeaderText = SectionName
            Me.m_sSectionName = SectionName
            Me.m_iOrder = SectionOrder
        End Sub

        ''' <summary>
        ''' The backend name becomes Name and the display name becomes the header, so lookups and
        ''' printing can use different strings.
        ''' </summary>
        Public Sub New(ByVal SectionBackendName As String, ByVal SectionDisplayName As String, _
                        ByVal Order As Integer)
            Me.New()
            Me.m_sSectionName = SectionBackendName
            Me.m_sHeaderText = SectionDisplayName
            Me.m_iOrder = Order
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' KeyIndex and KeyType only matter when no segment has this key yet; a segment that
        ''' already exists keeps its original prefix and index, and only gains the new item.
        ''' </summary>
        Public Sub AddItem(ByVal SegmentKey As Object, ByVal KeyType As NonCS_Description.SegmentKeyType, _
                           ByVal KeyIndex As Integer, _
                           ByVal ItemKeyID As String, ByVal ItemValueID As String, _
                           ByVal ItemKeyDisplay As String, ByVal ItemValueDisplay As String, _
                           ByVal Visible As Boolean, ByVal Order As Nullable(Of Integer), _
                           ByVal ItemDisplay As NonCS_Description.ItemDisplayType, _
                           ByVal ItType As NonCS_Description.ItemType)

            ' Check that segment exists
            Dim sSeg As NonCS_Description.DescriptionSegment = Nothing

            ' Segments are looked up by their key object, so items added with the same key end up
            ' in one segment.
            If Me.m_lstSegments.Contains(SegmentKey) Then
                sSeg = Me.m_lstSegments(SegmentKey)
            Else
                sSeg = New NonCS_Description.DescriptionSegment(SegmentKey, KeyIndex, KeyType)
                Me.m_lstSegments.Add(sSeg)
            End If

            ' The segment builds and stores the item from these values.
            sSeg.AddItem(ItemKeyID, ItemValueID, ItemKeyDisplay, ItemValueDisplay, _
                                   Visible, Order, ItemDisplay, ItType)
        End Sub

        'let's give ourselves another add item, for the prefix with parent units
        Public Sub AddItem(ByVal SegmentKey As Object, ByVal KeyType As NonCS_Description.SegmentKeyType, _
                        ByVal KeyIndex As Integer, _
                        ByVal ParentUnits As Stack(Of KeyValuePair(Of AWindow, Integer)), _
                        ByVal ItemKeyID As String, ByVal ItemValueID As String, _
                        ByVal ItemKeyDisplay As String, ByVal ItemValueDisplay As String, _
                        ByVal Visible As Boolean, ByVal Order As Nullable(Of Integer), _
                        ByVal ItemDisplay As NonCS_Description.ItemDisplayType, _
                        ByVal ItType As NonCS_Description.ItemType)

            ' Check that segment exists
            Dim sSeg As NonCS_Description.DescriptionSegment = Nothing

            ' As in the overload above, ParentUnits only affects the segment created here, whose
            ' prefix is led by the parents' unit or sub-unit names.
            If Me.m_lstSegments.Contains(SegmentKey) Then
                sSeg = Me.m_lstSegments(SegmentKey)
            Else
                sSeg = New NonCS_Description.DescriptionSegment(SegmentKey, KeyIndex, KeyType, ParentUnits)
                Me.m_lstSegments.Add(sSeg)
            End If

            sSeg.AddItem(ItemKeyID, ItemValueID, ItemKeyDisplay, ItemValueDisplay, _
                                   Visible, Order, ItemDisplay, ItType)
        End Sub

        ''' <summary>
        ''' A segment created here goes through the key-only constructor, which takes its key type
        ''' from the key's runtime type, so it has UnitIndex 1 and no index in its prefix.
        ''' </summary>
        Public Sub AddItem(ByVal SegmentKey As Object, ByVal KeyType As NonCS_Description.SegmentKeyType, _
                           ByVal Item As NonCS_Description.DescriptionItem)
            Dim sSeg As NonCS_Description.DescriptionSegment = Nothing

            If Me.m_lstSegments.Contains(SegmentKey) Then
                sSeg = Me.m_lstSegments(SegmentKey)
            Else
                sSeg = New NonCS_Description.DescriptionSegment(SegmentKey)
                Me.m_lstSegments.Add(sSeg)
            End If

            ' The ready-made item is added straight to the segment's item list rather than built
            ' through the segment's AddItem.
            sSeg.Items.Add(Item)
        End Sub

        ' Add static text
        ' For adding description from template, custom description
        ' PrevItem - key, value, display depending on Settings
        ' None - Txt1;Text

        Public Sub AddStaticTextItem(ByVal Text As String, ByVal PrevItem As String)
            ' for each SEGMENT
            For Each sSeg As NonCS_Description.DescriptionSegment In Me.m_lstSegments
                ' Move to next segment

                sSeg.AddStaticText(Text, PrevItem)

            Next

        End Sub

        ''' <summary>
        ''' The text is added to every existing segment at the given order; when the section has no
        ''' segments yet, a Text-keyed segment is created first so that static-only sections still
        ''' print.
        ''' </summary>
        Public Sub AddStaticTextItem(ByVal Text As String, ByVal Order As Nullable(Of Integer))
            ' Use order attribute from template to determine where in
            If Me.m_lstSegments.Count > 0 Then
                For Each sSeg As NonCS_Description.DescriptionSegment In Me.m_lstSegments

                    sSeg.AddStaticText(Text, Order)

                Next
            Else
                ' The text serves as its own key, and the Text key type gives this segment an
                ' empty prefix.
                Dim oSeg As New NonCS_Description.DescriptionSegment(Text, 1, SegmentKeyType.Text)
                Me.m_lstSegments.Add(oSeg)
                oSeg.AddStaticText(Text, Order)
            End If

        End Sub

#End Region

#Region "Token Replacement"

        ''' <summary>
        ''' Adds a token or overwrites the existing value, so the last call for a token wins; a
        ''' Nothing key throws from the Dictionary.
        ''' </summary>
        Public Sub AddTokenReplacement(ByVal Key As String, ByVal Value As String)
            If Not Me.m_dctTokenReplacements.ContainsKey(Key) Then
                Me.m_dctTokenReplacements.Add(Key, Value)
            Else
                Me.m_dctTokenReplacements(Key) = Value
            End If
        End Sub

        ''' <summary>
        ''' Renders the section and caches it in Text. ShowSectionHeaderDefault only counts when
        ''' HeaderVisible is Nothing, and AllEndLines repeats the prefix after every line break in
        ''' segment text. LastItemEndsLine is passed to each segment's PrintSegment and to
        ''' AddLineFeeds. Token replacement runs last over the whole output, header included, and
        ''' wraps each value in spaces, so token "[X]" mapped to "Y" turns "a[X]b" into "a Y b".
        ''' </summary>
        Public Function PrintSection(ByVal ShowSectionHeaderDefault As Boolean, ByVal AllEndLines As Boolean, ByRef LastItemEndsLine As Boolean) As String
            Dim sbSection As New StringBuilder
            ' Maps each distinct printed segment text to the prefixes of all segments that
            ' produced it; filled only when CombineDuplicateSegments is true.
            Dim lstSegmentText As New Dictionary(Of String, List(Of String))
            Dim sSegmentText As String
            Dim sSegmentPrefix As String
            Dim lstPrefixes As List(Of String)
            Dim sbPrefixes As StringBuilder
            Dim sBeforePrefix As String
            Dim iPrefix As Integer
            Dim sPrefix As String
            Dim sReplace As String

            ' On a Nullable Boolean, "= True" is Nothing when there is no value, and If treats
            ' that as false, so a Nothing value falls through to the default test. For example,
            ' Nothing with a default of True prints the header, while False never does.
            If Me.m_bHeaderVisible = True OrElse _
                    ((Me.m_bHeaderVisible Is Nothing) AndAlso ShowSectionHeaderDefault) Then
                'Add Section Starter Character(s)/text

                If Me.m_sHeaderCharacters <> String.Empty Then
                    ' With header characters "**" and header text "Glass", this produces "** Glass
                    ' **".
                    sbSection.Append(Me.m_sHeaderCharacters)
                    sbSection.Append(" ")
                End If
                sbSection.Append(Me.m_sHeaderText)
                If Me.m_sHeaderCharacters <> String.Empty Then
                    sbSection.Append(" ")
                    sbSection.Append(Me.m_sHeaderCharacters)
                End If
            End If

            'Loop through and print each segment
            For Each oSeg As NonCS_Description.DescriptionSegment In Me.m_lstSegments
                ' Invisible segments add no text, no prefix and no line break.
                If oSeg.Visible Then
                    sSegmentText = oSeg.PrintSegment(AllEndLines, LastItemEndsLine)
                    sSegmentPrefix = oSeg.SegmentPrefix

                    ' In combine mode nothing is written yet; texts are grouped first and printed
                    ' after the loop.
                    If Me.m_bCombineDuplicates Then
                        If lstSegmentText.ContainsKey(sSegmentText) Then
                            lstPrefixes = lstSegmentText(sSegmentText)
                            lstPrefixes.Add(sSegmentPrefix)
                        Else
                            lstPrefixes = New List(Of String)
                            lstPrefixes.Add(sSegmentPrefix)
                            lstSegmentText.Add(sSegmentText, lstPrefixes)
                        End If
                    Else
                        'Add Line Break if is not first segment
                        If sbSection.Length > 0 Then
                            ' The header already counts as content here, so when a header was
                            ' printed the first segment also gets line feeds in front of it.
                            Me.AddLineFeeds(sbSection, LastItemEndsLine)
                        End If

                        If Me.m_bShowPrefix Then
                            ' This count includes invisible segments, so one visible segment can
                            ' still get a prefix if hidden ones exist.
                            If Me.m_lstSegments.Count > 1 OrElse Me.m_bShowPrefixonSingleSegment Then
                                If Me.m_sSegmentPrefix <> String.Empty Then
                                    ' Only the default label inside the prefix is swapped, so an
                                    ' index or parent name around it stays in place.
                                    sSegmentPrefix = sSegmentPrefix.Replace(SEGMENT_PREFIX_DEFAULT, Me.m_sSegmentPrefix)
                                End If

                                If AllEndLines Then
                                    ' With prefix P, the text "A" newline "B" becomes "A" newline
                                    ' "P: B" here, and then "P: A" newline "P: B" on the next
                                    ' step.
                                    sSegmentText = sSegmentText.Replace(Environment.NewLine, Environment.NewLine & sSegmentPrefix & ": ")
                                End If

                                sSegmentText = sSegmentPrefix & ": " & _
                                                sSegmentText
                            End If
                        End If

                        sbSection.Append(sSegmentText)
                    End If
                End If
            Next

            'Handle combining duplicate text
            If Me.m_bCombineDuplicates Then
                ' One block is written per distinct segment text.
                For Each sSegText As String In lstSegmentText.Keys
                    'Add Line Break if is not first segment
                    If sbSection.Length > 0 Then
                        Me.AddLineFeeds(sbSection, LastItemEndsLine)
                    End If

                    ' Here the count is of distinct texts, not segments, so two segments that
                    ' print the same text count as a single entry, and their prefixes are hidden
                    ' unless ShowPrefixOnSingleSegment is set.
                    If (Not Me.m_bShowPrefix) OrElse _
                        ((lstSegmentText.Count = 1) AndAlso Not Me.m_bShowPrefixonSingleSegment) Then
                        sbSection.Append(sSegText)
                    Else
                        lstPrefixes = lstSegmentText(sSegText)
                        sbPrefixes = New StringBuilder
                        For iPrefix = 0 To lstPrefixes.Count - 1
                            sPrefix = lstPrefixes(iPrefix)

                            ' Only the first prefix gets the SegmentPrefix swap; later ones have
                            ' "Unit " removed, so prefixes "Unit 1" and "Unit 2" combine into
                            ' "Unit 1, 2: ".
                            If iPrefix = 0 Then
                                If Me.m_sSegmentPrefix <> String.Empty Then
                                    sPrefix = sPrefix.Replace(SEGMENT_PREFIX_DEFAULT, Me.m_sSegmentPrefix)
                                End If
                            Else
                                sPrefix = sPrefix.Replace("Unit ", "")
                            End If
                            sbPrefixes.Append(sPrefix)

                            ' Prefixes are separated by ", ", and the last one is followed by ":
                            ' ".
                            If iPrefix <> lstPrefixes.Count - 1 Then
                                sbPrefixes.Append(", ")
                            Else
                                sbPrefixes.Append(": ")
                            End If
                        Next
                        'add the before prefix
                        sBeforePrefix = sbPrefixes.ToString()
                        sbSection.Append(sBeforePrefix)

                        ' sBeforePrefix already ends in ": ", so each later line of the text
                        ' starts with the full joined prefix list.
                        If AllEndLines Then
                            sbSection.Append(sSegText.Replace(Environment.NewLine, _
                                                                Environment.NewLine & sBeforePrefix))
                        Else
                            sbSection.Append(sSegText)
                        End If
                    End If
                Next sSegText
            End If

            'Handle token replacements
            For Each sReplace In Me.m_dctTokenReplacements.Keys
                'Replace token with value
                sbSection = sbSection.Replace(sReplace, " " & Me.m_dctTokenReplacements(sReplace) & " ")

            Next sReplace

            'Store Generated String
            Me.m_sText = sbSection.ToString

            'Return Generated String
            Return Me.m_sText

        End Function

#End Region

#Region "Debug"

        ''' <summary>
        ''' Writes one Section element with every setting as an attribute, then TokenReplacements
        ''' and Segments child elements; each segment writes its own element. A HeaderVisible of
        ''' Nothing is written as an empty attribute, since an empty Nullable's ToString returns an
        ''' empty string.
        ''' </summary>
        Public Sub PrintDebugInfo(ByVal DebugXML As XmlWriter)
            DebugXML.WriteStartElement("Section")
            DebugXML.WriteAttributeString("Name", Me.m_sSectionName)
            DebugXML.WriteAttributeString("CombineDuplicates", Me.m_bCombineDuplicates.ToString)
            DebugXML.WriteAttributeString("HeaderCharacters", Me.m_sHeaderCharacters)
            DebugXML.WriteAttributeString("HeaderText", Me.m_sHeaderText)
            DebugXML.WriteAttributeString("HeaderVisible", Me.m_bHeaderVisible.ToString)
            DebugXML.WriteAttributeString("LineFeedsBetweenSegments", Me.m_iLineBreaksBetweenSegments.ToString)
            DebugXML.WriteAttributeString("Order", Me.m_iOrder.ToString)
            DebugXML.WriteAttributeString("SegmentPrefix", Me.m_sSegmentPrefix)
            DebugXML.WriteAttributeString("ShowPrefix", Me.m_bShowPrefix.ToString)
            DebugXML.WriteAttributeString("ShowPrefixOnSingleSegment", Me.m_bShowPrefixonSingleSegment.ToString)
            DebugXML.WriteAttributeString("Visible", Me.m_bVisible.ToString)

            'Add Token Replacements
            DebugXML.WriteStartElement("TokenReplacements")
            For Each sToken As String In Me.m_dctTokenReplacements.Keys
                DebugXML.WriteStartElement("Entry")
                DebugXML.WriteAttributeString("Token", sToken)
                DebugXML.WriteAttributeString("Replacement", Me.m_dctTokenReplacements(sToken))
                DebugXML.WriteEndElement()
            Next sToken
            ' Closes TokenReplacements; each Start here has a matching End, so the writer ends up
            ' back at the level where Section began.
            DebugXML.WriteEndElement()

            DebugXML.WriteStartElement("Segments")
            DebugXML.WriteAttributeString("Count", Me.m_lstSegments.Count.ToString)
            For Each oSeg As NonCS_Description.DescriptionSegment In Me.m_lstSegments
                oSeg.PrintDebugInfo(DebugXML)
            Next
            DebugXML.WriteEndElement()

            DebugXML.WriteEndElement()
        End Sub

#End Region

#Region "IComparable"

        ''' <summary>
        ''' This sorts the contents of each segment, not the order of the segments or of sections;
        ''' sections are ordered through CompareTo.
        ''' </summary>
        Public Sub Sort()
            'Sort each segment in the list
            For Each oSegment As NonCS_Description.DescriptionSegment In Me.m_lstSegments
                oSegment.Sort()
            Next
        End Sub

        ''' <summary>
        ''' Sorts ascending by Order: with this section at 1 and the other at 3 the result is -1.
        ''' Equal orders return 0, so a sort may not keep ties in their original order; a Nothing
        ''' argument throws.
        ''' </summary>
        Public Function CompareTo(ByVal other As NonCS_Description.DescriptionSection) As Integer Implements IComparable(Of NonCS_Description.DescriptionSection).CompareTo
            If other.Order > Me.m_iOrder Then
                Return -1
            ElseIf other.Order < Me.m_iOrder Then
                Return 1
            End If

            Return 0
        End Function

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' A setting of N of 1 or more appends N line breaks; 0 gives one break when AddSingleLine
        ''' is true and a single space otherwise. A negative setting always gives a space, because
        ''' the zero test does not match it.
        ''' </summary>
        Private Sub AddLineFeeds(ByVal SecBuilder As StringBuilder, ByVal AddSingleLine As Boolean)
            Dim iLineFeeds As Integer = Me.m_iLineBreaksBetweenSegments
            Dim iLine As Integer

            ' PrintSection passes LastItemEndsLine here, so a line that already ended still gets
            ' its break when the setting is zero.
            If (iLineFeeds = 0) AndAlso (AddSingleLine) Then
                iLineFeeds = 1
            End If

            If iLineFeeds > 0 Then
                For iLine = 1 To iLineFeeds
                    SecBuilder.AppendLine()
                Next
            Else
                'In case iLineFeeds is zero & the AddSingleLine is false, we add a space to fill in for the linefeed
                SecBuilder.Append(" ")
            End If
        End Sub

#End Region

    End Class

    Partial Public Class DescriptionSegment

#Region "Fields"

        ''' <summary>
        ''' The object this segment is found by in its section's segment list; any object can serve,
        ''' including a plain string for Text segments.
        ''' </summary>
        Private m_oKey As Object
        Private m_eKeyType As SegmentKeyType
        Private m_lstItems As NonCS_Description.DescriptionItemList
        Private m_iUnitIndex As Integer
        ''' <summary>
        ''' The label PrintSection puts before this segment's text; the constructors set it from the
        ''' key type, index and parent units.
        ''' </summary>
        Private m_sSegmentPrefix As String
        Private m_sItemDelimeter As String
        Private m_bVisible As Boolean

#End Region

#Region "Properties"

        Public Property Key() As Object
            Get
                Return Me.m_oKey
            End Get
            Set(ByVal value As Object)
                Me.m_oKey = value
            End Set
        End Property

        Public Property KeyType() As NonCS_Description.SegmentKeyType
            Get
                Return Me.m_eKeyType
            End Get
            Set(ByVal value As NonCS_Description.SegmentKeyType)
                Me.m_eKeyType = value
            End Set
        End Property

        Public ReadOnly Property Items() As DescriptionItemList
            Get
                Return Me.m_lstItems
            End Get
        End Property

        Public Property UnitIndex() As Integer
            Get
                Return Me.m_iUnitIndex
            End Get
            Set(ByVal value As Integer)
                Me.m_iUnitIndex = value
            End Set
        End Property

        Public Property SegmentPrefix() As String
            Get
                Return Me.m_sSegmentPrefix
            End Get
            Set(ByVal value As String)
                Me.m_sSegmentPrefix = value
            End Set
        End Property

        Public Property ItemDelimeter() As String
            Get
                Return Me.m_sItemDelimeter
            End Get
            Set(ByVal value As String)
                Me.m_sItemDelimeter = value
            End Set
        End Property

        Public Property Visible() As Boolean
            Get
                Return Me.m_bVisible
            End Get
            Set(ByVal value As Boolean)
                Me.m_bVisible = value
            End Set
        End Property

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Defaults to a new Window key of type Window with index 1, an empty prefix, the delimiter
        ''' "," and visible set to true.
        ''' </summary>
        Public Sub New()
            Me.m_oKey = New Window
            Me.m_eKeyType = SegmentKeyType.Window
            Me.m_lstItems = New NonCS_Description.DescriptionItemList
            Me.m_iUnitIndex = 1
            Me.m_sSegmentPrefix = String.Empty
            Me.m_sItemDelimeter = ","
            Me.m_bVisible = True
        End Sub

        ''' <summary>
        ''' The key type is matched on the exact runtime type, so a subclass of any type listed here
        ''' does not match.
        ''' </summary>
        Public Sub New(ByVal SegmentKey As Object)
            Me.m_oKey = SegmentKey

            If SegmentKey.GetType Is GetType(AWindow) Then
                'Is Window
                Me.m_eKeyType = SegmentKeyType.Window
            ElseIf SegmentKey.GetType Is GetType(AWindowset) Then
                Me.m_eKeyType = SegmentKeyType.Windowset
            ElseIf SegmentKey.GetType Is GetType(AVSAWrapping) Then
                Me.m_eKeyType = SegmentKeyType.Wrapping
            ElseIf SegmentKey.GetType Is GetType(AVSACommon) Then
                Me.m_eKeyType = SegmentKeyType.Common
            ElseIf SegmentKey.GetType Is GetType(AWindowGroup) Then
                Me.m_eKeyType = SegmentKeyType.Windowgroup
            ElseIf SegmentKey.GetType Is GetType(Glass) Then
                Me.m_eKeyType = SegmentKeyType.Glass
            ElseIf SegmentKey.GetType Is GetType(Mull) Then
                Me.m_eKeyType = SegmentKeyType.Mull
            End If

            ' Unlike the indexed constructor, no index is added to the label here.
            Select Case Me.m_eKeyType
                Case SegmentKeyType.Glass
                    Me.m_sSegmentPrefix = SEGMENT_PREFIX_GLASS
                Case SegmentKeyType.Windowset
                    Me.m_sSegmentPrefix = SEGMENT_PREFIX_WINDOWSET
                Case SegmentKeyType.Wrapping
                    Me.m_sSegmentPrefix = SEGMENT_PREFIX_WRAPPING
                Case SegmentKeyType.Mull
                    Me.m_sSegmentPrefix = "Mull"
                Case SegmentKeyType.Text
                    Me.m_sSegmentPrefix = String.Empty
                Case Else
                    Me.m_sSegmentPrefix = SEGMENT_PREFIX_DEFAULT
            End Select

            Me.m_lstItems = New NonCS_Description.DescriptionItemList
            Me.m_iUnitIndex = 1
            Me.m_sItemDelimeter = ","
            Me.m_bVisible = True
        End Sub

        ''' <summary>
        ''' For every key type except Text, the prefix is the label followed by a space and Index
        ''' when Index is greater than 0. For example, Glass with index 2 gives the glass label
        ''' followed by " 2", and index 0 gives the label alone. Text segments always have an empty
        ''' prefix.
        ''' </summary>
        Public Sub New(ByVal SegmentKey As Object, ByVal Index As Integer, _
                        ByVal KeyType As NonCS_Description.SegmentKeyType)
            Me.m_oKey = SegmentKey
            Me.m_eKeyType = KeyType

            Select Case Me.m_eKeyType
                Case SegmentKeyType.Glass
                    Me.m_sSegmentPrefix = SEGMENT_PREFIX_GLASS
                    If Index > 0 Then
                        Me.m_sSegmentPrefix = Me.m_sSegmentPrefix & " " & Index.ToString
                    End If
                Case SegmentKeyType.Windowset
                    Me.m_sSegmentPrefix = SEGMENT_PREFIX_WINDOWSET
                    If Index > 0 Then
                        Me.m_sSegmentPrefix = Me.m_sSegmentPrefix & " " & Index.ToString
                    End If
                Case SegmentKeyType.Wrapping
                    Me.m_sSegmentPrefix = SEGMENT_PREFIX_WRAPPING
                    If Index > 0 Then
                        Me.m_sSegmentPrefix = Me.m_sSegmentPrefix & " " & Index.ToString
                    End If
                Case SegmentKeyType.Mull
                    Me.m_sSegmentPrefix = "Mull"
                    If Index > 0 Then
                        Me.m_sSegmentPrefix = Me.m_sSegmentPrefix & " " & Index.ToString
                    End If
                Case SegmentKeyType.Text
                    Me.m_sSegmentPrefix = String.Empty
                Case Else
                    Me.m_sSegmentPrefix = SEGMENT_PREFIX_DEFAULT
                    If Index > 0 Then
                        Me.m_sSegmentPrefix = Me.m_sSegmentPrefix & " " & Index.ToString
                    End If
            End Select

            Me.m_lstItems = New NonCS_Description.DescriptionItemList
            ' UnitIndex keeps Index as given, even when it is 0 and so left out of the prefix.
            Me.m_iUnitIndex = Index
            Me.m_sItemDelimeter = ","
            Me.m_bVisible = True
        End Sub
        'alternate constructor, to handle naming of parent units for our segments
        Public Sub New(ByVal SegmentKey As Object, ByVal Index As Integer, _
      ByVal KeyType As NonCS_Description.SegmentKeyType, ByVal ParentUnits As Stack(Of KeyValuePair(Of AWindow, Integer)))
            ' The default constructor supplies the items list, the delimiter, visibility and a
            ' UnitIndex of 1; Index is not stored as UnitIndex in this constructor.
            Me.New()
            Me.m_oKey = SegmentKey
            Me.m_eKeyType = KeyType
            'attach our parent units, if we have them
            Me.m_sSegmentPrefix = String.Empty
            Dim sConstructedPrefix As String = String.Empty
            ' This Select has no Text case, so a Text key type falls to Case Else and gets the
            ' default label path.
            Select Case Me.m_eKeyType
                Case SegmentKeyType.Glass
                    sConstructedPrefix = SEGMENT_PREFIX_GLASS
                    If Index > 0 Then
                        sConstructedPrefix = sConstructedPrefix & " " & Index.ToString
                    End If
                Case SegmentKeyType.Windowset
                    sConstructedPrefix = SEGMENT_PREFIX_WINDOWSET
                    If Index > 0 Then
                        sConstructedPrefix = sConstructedPrefix & " " & Index.ToString
                    End If
                Case SegmentKeyType.Wrapping
                    sConstructedPrefix = SEGMENT_PREFIX_WRAPPING
                    If Index > 0 Then
                        sConstructedPrefix = sConstructedPrefix & " " & Index.ToString
                    End If
                Case SegmentKeyType.Mull
                    sConstructedPrefix = "Mull"
                    If Index > 0 Then
                        sConstructedPrefix = sConstructedPrefix & " " & Index.ToString
                    End If
                Case Else
                    Dim oWin As AWindow = TryCast(SegmentKey, AWindow)
                    ' A window that is a sub-unit is labelled by its own SubUnitName, with no
                    ' index added.
                    If oWin IsNot Nothing AndAlso oWin.SubUnitType <> SubUnitTypes.None Then
                        sConstructedPrefix = oWin.SubUnitName
                    Else
                        sConstructedPrefix = SEGMENT_PREFIX_DEFAULT
                        If Index > 0 Then
                            sConstructedPrefix &= " " & Index.ToString
                        End If
                    End If
            End Select
            'attach our parents to the prefix
            Dim eSubUnitType As SubUnitTypes
            Dim eUnitPair As KeyValuePair(Of AWindow, Integer)
            Dim sFinalPrefix As String
            ' A Stack enumerates from its top down, and each parent is put in front of what came
            ' before. So if units (W1, 1) and then (W2, 3) were pushed, the result is "Unit 1 Unit
            ' 3". A Nothing ParentUnits throws here.
            For Each eUnitPair In ParentUnits

                'figure out  what our parent's subunit is
                eSubUnitType = eUnitPair.Key.SubUnitType
                ' A parent without a sub-unit type is named "Unit " plus its number, which is the
                ' text PrintSection strips from later combined prefixes; a sub-unit parent uses
                ' its SubUnitName instead.
                sFinalPrefix = "Unit " & eUnitPair.Value.ToString
                If eSubUnitType <> SubUnitTypes.None Then
                    sFinalPrefix = eUnitPair.Key.SubUnitName
                End If
                If Me.m_sSegmentPrefix <> String.Empty Then
                    Me.m_sSegmentPrefix = sFinalPrefix & " " & Me.m_sSegmentPrefix
                Else
                    Me.m_sSegmentPrefix = sFinalPrefix
                End If
            Next
            ' A separating space is added only when parents were named, so a segment with no
            ' parents gets just the label it built above.
            If Me.m_sSegmentPrefix.Length > 0 Then
                Me.m_sSegmentPrefix &= " "
            End If
            Me.m_sSegmentPrefix &= sConstructedPrefix
        End Sub

#End Region

    End Class

#End Region

#End Region

End Class
