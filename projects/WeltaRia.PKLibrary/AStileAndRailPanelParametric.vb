' Holds the state shared by stile-and-rail panels (row and column indices plus fixed-size and
' fixed-position flags) on top of the container parametric, and gives each panel a default layer,
' draw order and calculation specification. Derived classes report their kind through
' StileAndRailPanelType, and Clone uses that kind to pick the concrete class to create before
' CopyFromExisting fills it. The four fields travel through CopyFromExisting and the XML hooks.
' The hooks write only non-default values and read them back by element name, handing any other
' element to the base class. Turning FixedPosition on also turns FixedSize on.
Partial Public MustInherit Class AStileAndRailPanelParametric
    Inherits AContainerParametric

#Region "Class-Level Declarations"

    ''' <summary>
    ''' Row and column positions default to zero, and zero is never written to XML, so a loaded
    ''' panel keeps zero unless an element says otherwise.
    ''' </summary>
    Private iRowIndex As Integer
    Private iColumnIndex As Integer
    Private bFixedSize As Boolean
    Private bFixedPosition As Boolean

#End Region 'Class-Level Declarations

#Region "Constructors"

    ''' <summary>
    ''' Both flags start False. The specification is built around this instance, so the
    ''' CalculationSpecifications property below always returns the stile-and-rail specification
    ''' type unless replaced.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        bFixedSize = False
        bFixedPosition = False

        DrawingSettings.LayerName = "S&R Panel Type"
        DrawingSettings.LayerDrawOrder = 100
        DrawingSettings.SelectionOrder = 100
        CalculationSpecifications = New StandardStileAndRailPanelCalculationSpecification(Me)
    End Sub

#End Region 'Constructors

#Region "Main Properties and Child Items"

    Public Enum StileAndRailPanelTypes
        NotSpecified = 0
        ConfigurationPanel = 1
        GlassPanel = 2
        WoodPanel = 3
        SpecialConfigurationPanel = 4
        IntermediateRail = 5
        IntermediateStile = 6
    End Enum

    ''' <summary>
    ''' The base returns NotSpecified. Clone throws for that value, so every cloneable subclass must
    ''' override this.
    ''' </summary>
    Public Overridable ReadOnly Property StileAndRailPanelType As StileAndRailPanelTypes
        Get
            Return StileAndRailPanelTypes.NotSpecified
        End Get
    End Property

    Public Property [FixedSize]() As Boolean
        Get
            Return bFixedSize
        End Get
        Set(ByVal Value As Boolean)
            bFixedSize = Value
            OnPropertyChanged("FixedSize")
        End Set
    End Property

    ''' <summary>
    ''' Setting True also sets FixedSize to True through its property, which raises a second change
    ''' notification after the FixedPosition one. Setting False leaves FixedSize as it was, and
    ''' FixedSize may later be cleared while FixedPosition stays True.
    ''' </summary>
    Public Property [FixedPosition]() As Boolean
        Get
            Return bFixedPosition
        End Get
        Set(ByVal Value As Boolean)
            bFixedPosition = Value
            OnPropertyChanged("FixedPosition")
            If bFixedPosition AndAlso Not FixedSize Then
                FixedSize = True
            End If
        End Set
    End Property

    Public Overrides Sub Recalculate(ByVal RecalculationSource As AAdvacnedDrawingParametric, ByVal LastRecalculationSource As AAdvacnedDrawingParametric, ByVal RecalculationDirection As RecalculationDirections)
        MyBase.Recalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)
    End Sub

#End Region 'Main Properties and Child Items

#Region "Copy, Clone, and Hash Methods"

    ''' <summary>
    ''' The base copy runs first, then the fields are assigned directly rather than through the
    ''' properties, so no change notification fires and FixedPosition does not force FixedSize here.
    ''' </summary>
    Public Overloads Sub CopyFromExisting(ByVal SourceObject As AStileAndRailPanelParametric)
        DirectCast(Me, AAdvacnedDrawingParametric).CopyFromExisting(SourceObject)
        iRowIndex = SourceObject.iRowIndex
        iColumnIndex = SourceObject.iColumnIndex
        bFixedSize = SourceObject.bFixedSize
        bFixedPosition = SourceObject.bFixedPosition
    End Sub

    ''' <summary>
    ''' Dispatches on StileAndRailPanelType. Each branch casts Me to the matching concrete class, so
    ''' a subclass that reports a type it does not actually derive from fails with
    ''' InvalidCastException. IntermediateStile and NotSpecified fall to Case Else and throw.
    ''' </summary>
    Public Shadows Function Clone() As AStileAndRailPanelParametric
        Dim oNewObject As AStileAndRailPanelParametric = Nothing
        Select Case StileAndRailPanelType
            Case StileAndRailPanelTypes.ConfigurationPanel
                oNewObject = New SnRConfigurationPanelParametric
                DirectCast(oNewObject, SnRConfigurationPanelParametric).CopyFromExisting(DirectCast(Me, SnRConfigurationPanelParametric))
            Case StileAndRailPanelTypes.GlassPanel
                oNewObject = New SnRGlassPanelParametric
                DirectCast(oNewObject, SnRGlassPanelParametric).CopyFromExisting(DirectCast(Me, SnRGlassPanelParametric))
            Case StileAndRailPanelTypes.WoodPanel
                oNewObject = New SnRWoodPanelParametric
                DirectCast(oNewObject, SnRWoodPanelParametric).CopyFromExisting(DirectCast(Me, SnRWoodPanelParametric))
            Case StileAndRailPanelTypes.SpecialConfigurationPanel
                oNewObject = New SnRSpecialPanelParametric
                DirectCast(oNewObject, SnRSpecialPanelParametric).CopyFromExisting(DirectCast(Me, SnRSpecialPanelParametric))
            Case StileAndRailPanelTypes.IntermediateRail
                oNewObject = New SnRIntermediateRailParametric
                DirectCast(oNewObject, SnRIntermediateRailParametric).CopyFromExisting(DirectCast(Me, SnRIntermediateRailParametric))
            Case Else
                Throw New Exception("Cannot Clone Abstract Class ""AStileAndRailPanelParametric""")
        End Select
        Return oNewObject
    End Function

#End Region 'Copy, Clone, and Hash Methods

#Region "ADP Framework Elements"

    ''' <summary>
    ''' Reads the base value with DirectCast, so it throws InvalidCastException if the base holds a
    ''' specification that is not a stile-and-rail one.
    ''' </summary>
    Public Shadows Property [CalculationSpecifications]() As AStileAndRailPanelCalculationSpecification
        Get
            Return DirectCast(MyBase.CalculationSpecifications, AStileAndRailPanelCalculationSpecification)
        End Get
        Set(ByVal value As AStileAndRailPanelCalculationSpecification)
            MyBase.CalculationSpecifications = value
        End Set
    End Property

#Region "XML Serialization and Loading"

    ''' <summary>
    ''' Each element is written only when its value differs from the default (0 or False).
    ''' Boolean.ToString yields "True", which Boolean.Parse in LoadCustomSerialization accepts.
    ''' </summary>
    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean)
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)
        If Not iRowIndex = 0 Then
            Writer.WriteStartElement("RowIndex")
            Writer.WriteAttributeString("Value", iRowIndex.ToString)
            Writer.WriteEndElement()
        End If
        If Not iColumnIndex = 0 Then
            Writer.WriteStartElement("ColumnIndex")
            Writer.WriteAttributeString("Value", iColumnIndex.ToString)
            Writer.WriteEndElement()
        End If
        If bFixedSize Then
            Writer.WriteStartElement("FixedSize")
            Writer.WriteAttributeString("Value", bFixedSize.ToString)
            Writer.WriteEndElement()
        End If
        If bFixedPosition Then
            Writer.WriteStartElement("FixedPosition")
            Writer.WriteAttributeString("Value", bFixedPosition.ToString)
            Writer.WriteEndElement()
        End If
    End Sub

    ''' <summary>
    ''' An empty value leaves the field unchanged. A non-numeric index or a non-Boolean flag makes
    ''' Parse throw. Unknown element names go to the base, and its unprocessed text is returned.
    ''' </summary>
    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, ByVal FoundStandardValue As String, ByVal CheckPKUpdate As Boolean) As String
        Dim sNotProcessed As String = ""

        Select Case SourceNode.Name
            Case "RowIndex"
                If Not FoundStandardValue.Length = 0 Then iRowIndex = Integer.Parse(FoundStandardValue)
            Case "ColumnIndex"
                If Not FoundStandardValue.Length = 0 Then iColumnIndex = Integer.Parse(FoundStandardValue)
            Case "FixedSize"
                If Not FoundStandardValue.Length = 0 Then bFixedSize = Boolean.Parse(FoundStandardValue)
            Case "FixedPosition"
                If Not FoundStandardValue.Length = 0 Then bFixedPosition = Boolean.Parse(FoundStandardValue)
            Case Else
                sNotProcessed = sNotProcessed & MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)
        End Select

        Return sNotProcessed
    End Function

#End Region 'XML Serialization and Loading

#End Region 'ADP Framework Elements

End Class
