Imports System.Xml

''' <summary>
''' Defines the options for a ComponentPairingDetail
''' </summary>
Public Class ComponentPairingDetailOptions
    ''' <summary>
    ''' Empty by default. In that case every location's IndexOf is -1, so DrawMe extends
    ''' nothing.
    ''' </summary>
    Private oLocationSplittingOrder As List(Of ComponentLocations) = New List(Of ComponentLocations)
    ''' <summary>
    ''' Standard is the only method DrawMe handles. Any other value draws no extension lines.
    ''' </summary>
    Private oPairingMethod As ComponentPairingDetailPairingMethods = ComponentPairingDetailPairingMethods.Standard
    ''' <summary>
    ''' Defines the order in which a location should be split when seperated from another
    '''  will be a collection of ComponentLocations
    '''  When imagining the list as the clock hours the lower numbers will be split in clock-wise order.
    '''    For instants if the list is (top, bottom, left, right) the increase in the list will be going to the
    '''    right for splitting.  This could be wrong!!!!
    ''' </summary>
    Public ReadOnly Property LocationSplittingOrder() As List(Of ComponentLocations)
        Get
            ' The list itself is returned, so callers fill and reorder it in place. The
            ' property cannot be replaced.
            Return oLocationSplittingOrder
        End Get
    End Property
    ''' <summary>
    ''' Defines which method should be used by the Paired ADP
    ''' </summary>
    Public Property PairingMethod() As ComponentPairingDetailPairingMethods
        Get
            Return oPairingMethod
        End Get
        Set(value As ComponentPairingDetailPairingMethods)
            ' Unlike the detail's own properties, this raises no change notification.
            If Me.oPairingMethod <> value Then
                Me.oPairingMethod = value
            End If
        End Set
    End Property
End Class
''' <summary>
''' This detail defines a paired ADP and which paired component is in this ADP
'''      so this detail is only useful for ADPs which need to be connected to other ADPS (permament pairing)
'''      and not for work points which just need to be paired to a point in space
''' </summary>
Public Class ComponentPairingDetail
    Inherits AADPDrawingDetail
    Private oPairedADP As AAdvacnedDrawingParametric = Nothing
    ''' <summary>
    ''' Holds the ID read from file until RegisterReferences finds the matching ADP.
    ''' </summary>
    Private oPairedADPID As Guid = Guid.Empty
    Private oPairingOption As New ComponentPairingDetailOptions
    ''' <summary>
    ''' Default constructor
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' This constructor will set the paired ADP
    ''' </summary>
    Public Sub New(ByVal NewPairedADP As AAdvacnedDrawingParametric)
        Me.New()
        Me.PairedADP = NewPairedADP
    End Sub
    ''' <summary>
    ''' Defines the ADP which is paired to the ADP which owns the beame this detail
    ''' </summary>
    Public Property PairedADP() As AAdvacnedDrawingParametric
        Get
            Return oPairedADP
        End Get
        Set(value As AAdvacnedDrawingParametric)
            If Me.oPairedADP IsNot value Then
                Me.oPairedADP = value
                OnPropertyChanged("PairedADP")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns the ID of the pair ADP or Guid.Empty if unavailable
    ''' </summary>
    Public Property PairedADPID() As Guid
        Get
            ' A resolved PairedADP takes precedence. The stored ID only matters before
            ' RegisterReferences has run or when no match was found.
            If IsNothing(Me.PairedADP) Then
                PairedADPID = Me.oPairedADPID
            Else
                PairedADPID = Me.PairedADP.ID
            End If
        End Get
        Protected Set(value As Guid)
            If Me.oPairedADPID <> value Then
                Me.oPairedADPID = value
                OnPropertyChanged("PairedADPID")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Defines the options for the pairing of the ADPs
    ''' </summary>
    Public Property PairingOptions() As ComponentPairingDetailOptions
        Get
            Return oPairingOption
        End Get
        Set(value As ComponentPairingDetailOptions)
            If Me.oPairingOption IsNot value Then
                Me.oPairingOption = value
                OnPropertyChanged("PairingOptions")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Cause the detail to register references to other objects that it may have, This is not used if this class was inherited from a higher level which use ID only.  ONLY USED in AAdvancedDrawingParametric.InitializeAfterDeserialization
    ''' </summary>
    Public Overrides Sub RegisterReferences(Settings As ADPRegisterReferencesSettings)
        MyBase.RegisterReferences(Settings)
        ' Only resolves an unset pair from a non-empty stored ID. The first ADP with a
        ' matching ID wins; with no match, PairedADP stays Nothing.
        If IsNothing(Me.PairedADP) AndAlso Me.PairedADPID <> Guid.Empty Then
            For Each poADP As AAdvacnedDrawingParametric In Settings.ADPs
                If poADP.ID = Me.PairedADPID Then
                    Me.PairedADP = poADP
                    Exit For
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' this method will draw a single line extending to the paired ADP based upon the argument ADP
    ''' </summary>
    ''' <param name="TargetADP">The ADP to which the extending lines are drawn</param>
    Public Overrides Function DrawMe(ByVal TargetADP As AAdvacnedDrawingParametric) As ArrayList
        ' The base drawing comes first, and extension lines are appended after it.
        Dim oArrayList As New ArrayList((MyBase.DrawMe(TargetADP)))


        ' With no pair, only the base drawing is returned.
        If IsNothing(Me.PairedADP) = False Then
            'now add the extended line of the corrason surface
            Dim olstToDrawGeoList As New List(Of IComponent)

            Select Case Me.PairingOptions.PairingMethod
                Case ComponentPairingDetailPairingMethods.Standard
                    'pair the two shapes with splitting shape at methioned locations added
                    For CompIndex As Integer = 0 To Me.PairedADP.Components.Count - 1
                        Dim oComp As IComponent = Me.PairedADP.Components(CompIndex)
                        Dim oBeforeComp As IComponent = Nothing
                        Dim oAfterComp As IComponent = Nothing
                        Dim iCompIndex As Integer = -1
                        Dim iBeforeCompIndex As Integer = -1
                        Dim iAfterComIndex As Integer = -1
                        If CompIndex = 0 Then
                            oBeforeComp = Me.PairedADP.Components(Me.PairedADP.Components.Count - 1)
                        Else
                            oBeforeComp = Me.PairedADP.Components(CompIndex - 1)
                        End If
                        If CompIndex = Me.PairedADP.Components.Count - 1 Then
                            oAfterComp = Me.PairedADP.Components(0)
                        Else
                            oAfterComp = Me.PairedADP.Components(CompIndex + 1)
                        End If
                        ' Locations missing from LocationSplittingOrder get -1, so they rank
                        ' below every listed location.
                        iCompIndex = Me.PairingOptions.LocationSplittingOrder.IndexOf(oComp.ComponentLocation)
                        iBeforeCompIndex = Me.PairingOptions.LocationSplittingOrder.IndexOf(oBeforeComp.ComponentLocation)
                        iAfterComIndex = Me.PairingOptions.LocationSplittingOrder.IndexOf(oAfterComp.ComponentLocation)
                        ' The start is extended when this component ranks higher than its
                        ' predecessor, and the end when it ranks higher than its successor.
                        ' Equal ranks extend nothing. Example: with order positions 1, 2 and 0
                        ' for predecessor, component and successor, both ends are extended;
                        ' with 1, 2 and 3, only the start is.
                        If iCompIndex > iBeforeCompIndex Then
                            'should create a line extending in the appropriate location
                            Select Case oComp.ComponentType
                                Case ComponentTypes.Line
                                    Dim oFoundLine As LineComponent = CType(oComp, LineComponent)
                                    'create the line start point vector
                                    Dim oLineVector As New VectorComponent
                                    ' The vector runs from end to start, so the probe
                                    ' continues past the start point for 5000 units along the
                                    ' line's direction.
                                    oLineVector.GenerateFromStartPointEndPoint(oFoundLine.EndPoint, oFoundLine.StartPoint)
                                    oLineVector.Magnitude = 5000
                                    Dim oSplittedLine As New LineComponent()
                                    oSplittedLine.StartPoint = oFoundLine.StartPoint
                                    oSplittedLine.EndPoint = oLineVector.GetDestinationPoint(oFoundLine.StartPoint)
                                    ' Intersections are tested against TargetADP's components,
                                    ' not the paired ADP's.
                                    Dim lstInterSections As List(Of PointD) = oSplittedLine.GetIntersectionPoints(TargetADP.Components.ToArray)
                                    Dim oLineStartPoint As PointD = PointD.Empty
                                    ' Accepts exactly one intersection. None or several leave
                                    ' the point empty, and no line is drawn.
                                    If lstInterSections.Count <= 1 AndAlso lstInterSections.Count > 0 Then
                                        oLineStartPoint = lstInterSections(0)
                                    End If
                                    If oLineStartPoint <> PointD.Empty Then
                                        'now draw a line from this point to the current line point
                                        olstToDrawGeoList.Add(New LineComponent(oFoundLine.StartPoint, oLineStartPoint, False))
                                    End If
                            End Select
                        End If

                        If iCompIndex > iAfterComIndex Then
                            'should create a line extending in the appropriate location
                            Select Case oComp.ComponentType
                                Case ComponentTypes.Line
                                    Dim oFoundLine As LineComponent = CType(oComp, LineComponent)
                                    'create the line start point vector
                                    Dim oLineVector As New VectorComponent
                                    ' Mirrors the start case: the probe runs 5000 units past
                                    ' the end point.
                                    oLineVector.GenerateFromStartPointEndPoint(oFoundLine.StartPoint, oFoundLine.EndPoint)
                                    oLineVector.Magnitude = 5000
                                    Dim oSplittedLine As New LineComponent()
                                    oSplittedLine.StartPoint = oFoundLine.EndPoint
                                    oSplittedLine.EndPoint = oLineVector.GetDestinationPoint(oFoundLine.EndPoint)
                                    Dim lstInterSections As List(Of PointD) = oSplittedLine.GetIntersectionPoints(TargetADP.Components.ToArray)
                                    Dim oLineEndPoint As PointD = PointD.Empty
                                    If lstInterSections.Count <= 1 AndAlso lstInterSections.Count > 0 Then
                                        oLineEndPoint = lstInterSections(0)
                                    End If
                                    If oLineEndPoint <> PointD.Empty Then
                                        'now draw a line from this point to the current line point
                                        olstToDrawGeoList.Add(New LineComponent(oFoundLine.EndPoint, oLineEndPoint, False))
                                    End If
                            End Select
                        End If

                    Next
            End Select
            ' Extensions are drawn as one open shape that copies this detail's drawing
            ' settings. Nothing is added when no extension was found.
            If olstToDrawGeoList.Count > 0 Then
                'now that the set of shapes was looked, draw them
                Dim oTempGeo As New GeneralShapeParametric()
                oTempGeo.Components.AddRange(olstToDrawGeoList)
                oTempGeo.DrawingSettings.CopyFromExisting(Me.DrawingSettings)
                oTempGeo.CloseShape = False
                oArrayList.AddRange(oTempGeo.DrawMeLayers(Nothing))
            End If


        End If


        Return oArrayList
    End Function
    ''' <summary>
    ''' Used to store the detail in the PK file
    ''' !!!Set the Sub Sub DetailPropertiesSerialize(....) and function Const_Detail_Type_DesignOnly for the AutoModeler Detail without Dragging Shape
    ''' Sub DetailPropertiesSerialize passes in all of the properties of the detail in a given order, if the parent class also implements the 
    ''' AppendCustomSerialization Sub then remember to call the parent class's AppendCustomSerialization before making the WriteStartElement Call
    ''' </summary>
    Public Overrides Sub AppendCustomSerialization(ByVal Writer As System.Xml.XmlWriter, ForStandard As Boolean, ForHashCode As Boolean)
        'place the common serialization data first as it needs to be loaded first
        MyBase.AppendCustomSerialization(Writer, ForStandard, ForHashCode)

        ' Only written when PairedADP is set, and the ID is taken from that ADP.
        If IsNothing(Me.PairedADP) = False Then
            Writer.WriteStartElement("PairedADPID")
            Writer.WriteAttributeString("Value", Me.PairedADP.ID.ToString)
            Writer.WriteEndElement()
        End If

        ' Enums are written as integers and read back with CInt. Renumbering
        ' ComponentPairingDetailPairingMethods or ComponentLocations therefore changes the
        ' meaning of saved files.
        If IsNothing(Me.PairingOptions) = False Then
            Writer.WriteStartElement("PairingOptions")
            Writer.WriteAttributeString("PairingMethod", CInt(Me.PairingOptions.PairingMethod).ToString)
            Writer.WriteStartElement("LocationSplittingOrder")
            ' Written in list order, which LoadCustomSerialization keeps, because that order
            ' drives DrawMe.
            For Each oOption As ComponentLocations In Me.PairingOptions.LocationSplittingOrder
                Writer.WriteStartElement("Location")
                Writer.WriteAttributeString("Value", CInt(oOption).ToString)
                Writer.WriteEndElement()
            Next
            Writer.WriteEndElement()
            Writer.WriteEndElement()
        End If

    End Sub
    ''' <summary>
    ''' this Sub is used to read the file from the node given
    '''     if you implement the AppendCustomSerialization method for serialization you also need to implement this method
    '''     it should also call the Parent LoadCustomSerialization if the inherits from higher up than AADPDrawingDetail.
    ''' The values are loaded based purely on the Node name and should not consider the hierarchy of Node children (eg. Segment Mesh)
    '''     if you know you look for a node by name only like in SegmentMesh detail you should look at the ajacent nodes before setting a value
    '''     because there could be nodes which have same name as one which you are looking for.  ONLY LOOK AT CHILD NODES
    ''' </summary>
    ''' <param name="SourceNode">Parent node which contais the detail serialization</param>
    Public Overrides Function LoadCustomSerialization(ByVal SourceNode As System.Xml.XmlNode, FoundStandardValue As String, CheckPKUpdate As Boolean) As String
        Dim strError As String = ""
        'first handle the Standard and Design Nodes
        Select Case SourceNode.Name
            Case "PairedADPID"
                ' The Guid constructor throws on a malformed value. The ID is only stored
                ' here; RegisterReferences later turns it into PairedADP.
                Me.PairedADPID = New Guid(FoundStandardValue)
            Case "PairingOptions"
                ' Replaces any earlier options, so nothing from defaults or a previous load
                ' carries over.
                Me.PairingOptions = New ComponentPairingDetailOptions
                For Each oAttrib As XmlAttribute In SourceNode.Attributes
                    Select Case oAttrib.Name
                        Case "PairingMethod"
                            Me.PairingOptions.PairingMethod = CInt(oAttrib.Value)
                    End Select
                    ' Children are read inside the attribute loop, so the order is only loaded
                    ' when the node has an attribute, as AppendCustomSerialization always
                    ' writes PairingMethod.
                    For Each oChild As XmlNode In SourceNode.ChildNodes
                        Select Case oChild.Name
                            Case "LocationSplittingOrder"
                                ' Cleared first so each pass of the enclosing attribute loop
                                ' rebuilds the order instead of appending to it.
                                Me.PairingOptions.LocationSplittingOrder.Clear()
                                For Each oLocationNode As XmlNode In oChild.ChildNodes
                                    Dim oValueAttrib As XmlAttribute = oLocationNode.Attributes("Value")
                                    ' Location nodes without a Value attribute are skipped. A
                                    ' non-numeric Value throws on CInt.
                                    If oValueAttrib IsNot Nothing Then
                                        Me.PairingOptions.LocationSplittingOrder.Add(CInt(oValueAttrib.Value))
                                    End If
                                Next
                        End Select
                    Next
                Next

            Case Else
                ' Unrecognised nodes go to the base class, and its error text is appended to
                ' the result.
                strError &= MyBase.LoadCustomSerialization(SourceNode, FoundStandardValue, CheckPKUpdate)

        End Select
        Return strError
    End Function
End Class
