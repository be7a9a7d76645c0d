''' <summary>
''' Special configuration parametric for creating 3 bottom 2 top special configuration objects
''' </summary>
''' <remarks></remarks>
Public Class ThreeBottomTwoTopConfigurationParametric
    Inherits SpecialConfigurationParametric

#Region " Local Variables "
    ''' <summary>
    ''' Glass panel shaped as a gothic eyebrow and centred in the parent; Recalculate creates it
    ''' once and always places it first in ChildParametrics.
    ''' </summary>
    Private oInsideGothicParametric As AAdvacnedDrawingParametric = Nothing

    ''' <summary>
    ''' The seven panels that follow fill the regions the rails cut out of the parent around the
    ''' gothic. Each one is created the first time Recalculate reaches its seed point and is reused
    ''' on every later run.
    ''' </summary>
    Private oBottomLeftParametric As AAdvacnedDrawingParametric = Nothing
    Private oCenterLeftParametric As AAdvacnedDrawingParametric = Nothing
    Private oTopLeftParametric As AAdvacnedDrawingParametric = Nothing

    Private oBottomRightParametric As AAdvacnedDrawingParametric = Nothing
    Private oCenterRightParametric As AAdvacnedDrawingParametric = Nothing
    Private oTopRightParametric As AAdvacnedDrawingParametric = Nothing
    Private oBottomCenterParametric As AAdvacnedDrawingParametric = Nothing


    ''' <summary>
    ''' Starting gothic sizes. Recalculate overwrites all four from the parent's size, so these
    ''' values only hold until the first recalculation with a parent set.
    ''' </summary>
    Private dInsideGothicWidth As Double = 20
    Private dInsideGothicHeight As Double = 60
    Private dInsideGothicShortSide As Double = 58
    Private dInsideGothicRadius As Double = 30

    ''' <summary>
    ''' Full width of every rail. The geometry puts half of it on each side of a rail's centre line,
    ''' so the default 1 places each edge 0.5 from the centre.
    ''' </summary>
    Private dRailThickness As Double = 1
#End Region

#Region " Constructors "
    Sub New()
        MyBase.New()
        ' The specifications object is constructed with this instance as its owner.
        MyBase.CalculationSpecifications = New ThreeBottomTwoTopConfigurationCalculationSpecifications(Me)
    End Sub
#End Region

#Region " Properties "
    Public Overrides Sub Dispose()
        MyBase.Dispose()

    End Sub
    Public Overrides ReadOnly Property StandardSpecialPanelType As StandardSpecialTypes
        Get
            Return StandardSpecialTypes.ThreeBottomTwoTop
        End Get
    End Property

    ''' <summary>
    ''' Every public setter below raises OnPropertyChanged on each set. That includes the gothic
    ''' sizes Recalculate assigns on every run, so listeners are notified on each recalculation.
    ''' </summary>
    Public Property InsideGothicParametric As AAdvacnedDrawingParametric
        Get
            Return oInsideGothicParametric
        End Get
        Set(value As AAdvacnedDrawingParametric)
            oInsideGothicParametric = value
            Me.OnPropertyChanged("InsideGothicParametric")
        End Set
    End Property

    Public Property BottomLeftParametric As AAdvacnedDrawingParametric
        Get
            Return oBottomLeftParametric
        End Get
        Set(value As AAdvacnedDrawingParametric)
            oBottomLeftParametric = value
            Me.OnPropertyChanged("BottomLeftParametric")
        End Set
    End Property

    Public Property CenterLeftParametric As AAdvacnedDrawingParametric
        Get
            Return oCenterLeftParametric
        End Get
        Set(value As AAdvacnedDrawingParametric)
            oCenterLeftParametric = value
            Me.OnPropertyChanged("CenterLeftParametric")
        End Set
    End Property

    Public Property TopLeftParametric As AAdvacnedDrawingParametric
        Get
            Return oTopLeftParametric
        End Get
        Set(value As AAdvacnedDrawingParametric)
            oTopLeftParametric = value
            Me.OnPropertyChanged("TopLeftParametric")
        End Set
    End Property

    Public Property BottomRightParametric As AAdvacnedDrawingParametric
        Get
            Return oBottomRightParametric
        End Get
        Set(value As AAdvacnedDrawingParametric)
            oBottomRightParametric = value
            Me.OnPropertyChanged("BottomRightParametric")
        End Set
    End Property

    Public Property CenterRightParametric As AAdvacnedDrawingParametric
        Get
            Return oCenterRightParametric
        End Get
        Set(value As AAdvacnedDrawingParametric)
            oCenterRightParametric = value
            Me.OnPropertyChanged("CenterRightParametric")
        End Set
    End Property

    Public Property TopRightParametric As AAdvacnedDrawingParametric
        Get
            Return oTopRightParametric
        End Get
        Set(value As AAdvacnedDrawingParametric)
            oTopRightParametric = value
            Me.OnPropertyChanged("TopRightParametric")
        End Set
    End Property

    Public Property BottomCenterParametric As AAdvacnedDrawingParametric
        Get
            Return oBottomCenterParametric
        End Get
        Set(value As AAdvacnedDrawingParametric)
            oBottomCenterParametric = value
            Me.OnPropertyChanged("BottomCenterParametric")
        End Set
    End Property

    Public Property InsideGothicWidth As Double
        Get
            Return dInsideGothicWidth
        End Get
        Set(value As Double)
            dInsideGothicWidth = value
            OnPropertyChanged("InsideGothicWidth")
        End Set
    End Property

    Public Property InsideGothicHeight As Double
        Get
            Return dInsideGothicHeight
        End Get
        Set(value As Double)
            dInsideGothicHeight = value
            OnPropertyChanged("InsideGothicHeight")
        End Set
    End Property

    Public Property InsideGothicShortSide As Double
        Get
            Return dInsideGothicShortSide
        End Get
        Set(value As Double)
            dInsideGothicShortSide = value
            OnPropertyChanged("InsideGothicShortSide")
        End Set
    End Property

    Public Property InsideGothicRadius As Double
        Get
            Return dInsideGothicRadius
        End Get
        Set(value As Double)
            dInsideGothicRadius = value
            OnPropertyChanged("InsideGothicRadius")
        End Set
    End Property

    ''' <summary>
    ''' Recalculate reads this for the inverse offset of the gothic and for the edge spacing of
    ''' every rail, so a change takes effect on the next recalculation.
    ''' </summary>
    Public Property RailThickness As Double
        Get
            Return dRailThickness
        End Get
        Set(value As Double)
            dRailThickness = value
            OnPropertyChanged("RailThickness")
        End Set
    End Property
#End Region

#Region " Methods "
    Public Overrides Sub Recalculate(RecalculationSource As AAdvacnedDrawingParametric, LastRecalculationSource As AAdvacnedDrawingParametric, RecalculationDirection As RecalculationDirections)
        ' Without a parent nothing is built and the existing children stay as they are, but
        ' OnRecalculated still runs at the end.
        If Not IsNothing(ParentParametric) Then
            'Lets set our new overall control parametric and set the components to the rectangular inital components
            Dim oOverallControlParametric As New GeneralShapeParametric

            ' Holds the centre lines of all rails: the gothic's offset outline plus seven straight
            ' rails that join it to the parent's edges.
            Dim oInsideGothicRailComponents As New List(Of IComponent)
            ' Receives two edge components for every rail centre line, gothic and straight alike.
            ' These edges, together with the parent outline, bound the filled panels.
            Dim oBottomCenterRailComponents As New List(Of IComponent)
            ' The list fixes the order in which seeds are processed, and the dictionary maps each
            ' seed to the panel slot it fills. Seeds must be distinct, because Dictionary.Add
            ' throws on a key already present.
            Dim oInsidePointList As New List(Of PointD)
            Dim oInsidePointDictionary As New Dictionary(Of PointD, String)

            'Lets set the properties of the gothic design
            Me.InsideGothicWidth = ParentParametric.Width / 3
            ' Together with the width set just above, the gothic takes the middle third of the
            ' width and half the height. For example, a 90 by 120 parent gives a 30 by 60 gothic
            ' with radius 45 and short side 58.
            Me.InsideGothicHeight = ParentParametric.Height / 2
            Me.InsideGothicRadius = Me.InsideGothicWidth * 1.5

            'Set the short side to allow for some glass between the frame and the interior gothic to be slighly smaller than the Height
            Me.InsideGothicShortSide = Me.InsideGothicHeight - 2

            ' The gothic is created and announced through OnSubParametricAdded only once; later
            ' runs reshape the same object.
            If IsNothing(Me.InsideGothicParametric) Then
                Me.InsideGothicParametric = New SnRGlassPanelParametric
                OnSubParametricAdded(Me, Me.InsideGothicParametric)
            End If

            'Lets first set the GreenHouse Gothic Parametric
            Me.InsideGothicParametric.Shape = ExtendedShapes.ExtendedGothicEyebrow
            ' Centring example: with the parent at (0,0) and 90 by 120, StartX = 0 + 45 - 15 = 30
            ' and StartY = 0 + 60 - 30 = 30, so the gothic spans x 30 to 60 and y 30 to 90.
            Me.InsideGothicParametric.StartX = ParentParametric.StartX + (ParentParametric.Width / 2) - (Me.InsideGothicWidth / 2)
            Me.InsideGothicParametric.StartY = ParentParametric.StartY + (ParentParametric.Height / 2) - (Me.InsideGothicHeight / 2)
            Me.InsideGothicParametric.Width = Me.InsideGothicWidth
            Me.InsideGothicParametric.Height = Me.InsideGothicHeight
            Me.InsideGothicParametric.ShortSide = Me.InsideGothicShortSide
            Me.InsideGothicParametric.Radius = Me.InsideGothicRadius
            Me.InsideGothicParametric.Facing = FacingTypes.Standard
            ' The gothic must be recalculated before the offset below is generated from its
            ' geometry. That offset, half a rail thickness on every side, gives the outline used
            ' as the rails' centre line around the gothic.
            Me.InsideGothicParametric.Recalculate()

            'Now we need to generate an inverted offset to get the inside component so that we get the inside components
            Dim oInverseOffsetParametric = Me.InsideGothicParametric.GenerateOffsetShape(New OffsetSettings(Me.RailThickness / 2, Me.RailThickness / 2, Me.RailThickness / 2, Me.RailThickness / 2).GenerateInverseOffsetSettings())

            'Now we need to go through and build a new list of components
            For Each oComponent In oInverseOffsetParametric.Components
                'lets set up the base of the frame for each end
                Select Case oComponent.ComponentLocation
                    ' Only side, head and sill pieces of the offset outline are carried over, and
                    ' components with any other location are dropped. Each one is rebuilt as a new
                    ' LineComponent or RadiusComponent.
                    Case ComponentLocations.LeftSide
                        oInsideGothicRailComponents.Add(New LineComponent(oComponent.StartPoint, oComponent.EndPoint, False))
                    Case ComponentLocations.RightSide
                        ' The right side goes in with start and end swapped. The later
                        ' perpendicular offset is taken relative to each line's direction, so this
                        ' swap decides which of its two edges comes out reversed.
                        oInsideGothicRailComponents.Add(New LineComponent(oComponent.EndPoint, oComponent.StartPoint, False))
                    Case ComponentLocations.Head, ComponentLocations.LeftHead, ComponentLocations.RightHead
                        ' Curved head pieces keep their arc form so their edges later become
                        ' concentric arcs rather than straight lines.
                        If oComponent.ComponentType = ComponentTypes.Radius Then
                            oInsideGothicRailComponents.Add(New RadiusComponent(oComponent))
                        Else
                            oInsideGothicRailComponents.Add(New LineComponent(oComponent.StartPoint, oComponent.EndPoint, False))
                        End If
                    Case ComponentLocations.Sill, ComponentLocations.LeftSill, ComponentLocations.RightSill
                        oInsideGothicRailComponents.Add(New LineComponent(oComponent.StartPoint, oComponent.EndPoint, False))
                End Select
            Next

            ' Seven straight rails tie the outline to the parent frame, with Y growing upward
            ' (bottom seeds add 1 to Y, top seeds subtract 1). These first two are horizontals at
            ' the outline's bottom, each running from a parent side in to the outline.
            oInsideGothicRailComponents.Add(New LineComponent( _
                                                        New PointD(ParentParametric.StartX, oInverseOffsetParametric.StartY), _
                                                        New PointD(oInverseOffsetParametric.StartX, oInverseOffsetParametric.StartY), False))

            oInsideGothicRailComponents.Add(New LineComponent( _
                                                        New PointD(ParentParametric.StartX + ParentParametric.Width, oInverseOffsetParametric.StartY), _
                                                        New PointD(oInverseOffsetParametric.StartX + oInverseOffsetParametric.Width, oInverseOffsetParametric.StartY), False))

            ' Two verticals run from the parent's bottom up to the outline's bottom corners; the
            ' bottom-centre region lies between them.
            oInsideGothicRailComponents.Add(New LineComponent( _
                                                        New PointD(oInverseOffsetParametric.StartX, ParentParametric.StartY), _
                                                        New PointD(oInverseOffsetParametric.StartX, oInverseOffsetParametric.StartY), False))

            oInsideGothicRailComponents.Add(New LineComponent( _
                                                        New PointD(oInverseOffsetParametric.StartX + oInverseOffsetParametric.Width, ParentParametric.StartY), _
                                                        New PointD(oInverseOffsetParametric.StartX + oInverseOffsetParametric.Width, oInverseOffsetParametric.StartY), False))

            ' Two horizontals at StartY + ShortSide, where the gothic's straight sides end, split
            ' each side strip into a centre region and a top region.
            oInsideGothicRailComponents.Add(New LineComponent( _
                                                        New PointD(ParentParametric.StartX, oInverseOffsetParametric.StartY + oInverseOffsetParametric.ShortSide), _
                                                        New PointD(oInverseOffsetParametric.StartX, oInverseOffsetParametric.StartY + oInverseOffsetParametric.ShortSide), False))

            oInsideGothicRailComponents.Add(New LineComponent( _
                                                        New PointD(oInverseOffsetParametric.StartX + oInverseOffsetParametric.Width, oInverseOffsetParametric.StartY + oInverseOffsetParametric.ShortSide), _
                                                        New PointD(ParentParametric.StartX + ParentParametric.Width, oInverseOffsetParametric.StartY + oInverseOffsetParametric.ShortSide), False))

            ' One vertical runs from the outline's apex at StartY + Height to the middle of the
            ' parent's top edge, separating top left from top right. With the 90 by 120 parent it
            ' ends at (45,120).
            oInsideGothicRailComponents.Add(New LineComponent( _
                                                        New PointD(oInverseOffsetParametric.StartX + (oInverseOffsetParametric.Width / 2), oInverseOffsetParametric.StartY + oInverseOffsetParametric.Height), _
                                                        New PointD(ParentParametric.StartX + (ParentParametric.Width / 2), ParentParametric.StartY + ParentParametric.Height), False))

            'Now lets create the center components of the rail
            For Each oComponent In oInsideGothicRailComponents
                'Now we need to create offsets for both sides of the components
                Select Case oComponent.ComponentType
                    ' Each straight centre line is widened by building a vector of length half the
                    ' rail thickness at right angles to the line and moving both end points along
                    ' it, once to each side.
                    Case ComponentTypes.Line
                        Dim oVectorComponent As New VectorComponent
                        oVectorComponent.GenerateFromStartPointEndPoint(oComponent.StartPoint, oComponent.EndPoint)
                        oVectorComponent.Magnitude = Me.RailThickness / 2

                        'Use the left/top as the base for the offset
                        oVectorComponent.Direction -= Math.PI / 2
                        ' The first edge, a quarter turn back from the line's direction, is stored
                        ' end to start. Adding PI then flips the vector to the opposite side for
                        ' the second edge, stored start to end, so the two edges of a rail run in
                        ' opposite directions.
                        oBottomCenterRailComponents.Add(New LineComponent(oVectorComponent.GetDestinationPoint(oComponent.EndPoint), oVectorComponent.GetDestinationPoint(oComponent.StartPoint), False))
                        oVectorComponent.Direction += Math.PI
                        oBottomCenterRailComponents.Add(New LineComponent(oVectorComponent.GetDestinationPoint(oComponent.StartPoint), oVectorComponent.GetDestinationPoint(oComponent.EndPoint), False))

                    ' Assigning the IComponent to a RadiusComponent assumes that a Radius
                    ' component type is always a RadiusComponent object; any other object would
                    ' fail the conversion at run time.
                    Case ComponentTypes.Radius
                        Dim oLeftRadius As RadiusComponent = oComponent

                        ' The edges are arcs concentric with the centre arc. With RailThickness 1
                        ' and a radius of 45, the inner edge has radius 44.5 and the outer 45.5.
                        ' The inner arc's angles are swapped, mirroring the reversed first edge of
                        ' straight rails.
                        oBottomCenterRailComponents.Add(New RadiusComponent(oLeftRadius.Radius - (Me.RailThickness / 2), oLeftRadius.BrabeRen, oLeftRadius.EndAngle, oLeftRadius.StartAngle, ComponentLocations.NotSpecified))
                        oBottomCenterRailComponents.Add(New RadiusComponent(oLeftRadius.Radius + (Me.RailThickness / 2), oLeftRadius.BrabeRen, oLeftRadius.StartAngle, oLeftRadius.EndAngle, ComponentLocations.NotSpecified))
                End Select
            Next

            oOverallControlParametric.CloseShape = False

            'Now lets add the new components to the parametric
            oOverallControlParametric.Components.AddRange(oInsideGothicRailComponents)

            'lets figure out the remaining points
            Dim ptBottomLeft = SharedLibrary.DrawingHelpers.GetLeftBottomPoint(ParentParametric.GetAllVerticies())
            ' These corner points, found from the parent's vertices, anchor the seed points that
            ' pick each panel's region.
            Dim ptBottomRight = SharedLibrary.DrawingHelpers.GetRightBottomPoint(ParentParametric.GetAllVerticies())
            Dim ptTopLeft = SharedLibrary.DrawingHelpers.GetLeftTopPoint(ParentParametric.GetAllVerticies())
            Dim ptTopRight = SharedLibrary.DrawingHelpers.GetRightTopPoint(ParentParametric.GetAllVerticies())

            'Now lets add in the 6 wood panels
            oInsidePointDictionary.Clear()

            ' Each seed lies just inside its region: one unit in from a corner, at half height on
            ' a side, or one unit up from the middle of the bottom. For corners (0,0) and (90,120)
            ' the seeds are (1,1), (1,60), (1,119), (89,1), (89,60), (89,119) and (45,1).
            oInsidePointList.Add(New PointD(ptBottomLeft.X + 1, ptBottomLeft.Y + 1))
            oInsidePointDictionary.Add(oInsidePointList(oInsidePointList.Count - 1), "Bottom Left")

            ' Half height always falls between the gothic's bottom at a quarter of the height and
            ' the top of its short side at three quarters minus 2. That places this seed in the
            ' centre strip, for example 60 between 30 and 88.
            oInsidePointList.Add(New PointD(ptBottomLeft.X + 1, ptBottomLeft.Y + (ParentParametric.Height / 2)))
            oInsidePointDictionary.Add(oInsidePointList(oInsidePointList.Count - 1), "Center Left")

            oInsidePointList.Add(New PointD(ptTopLeft.X + 1, ptTopLeft.Y - 1))
            oInsidePointDictionary.Add(oInsidePointList(oInsidePointList.Count - 1), "Top Left")

            ' The right-hand seeds take their Y from the left corners, so both columns of seeds
            ' sit at the same heights.
            oInsidePointList.Add(New PointD(ptBottomRight.X - 1, ptBottomLeft.Y + 1))
            oInsidePointDictionary.Add(oInsidePointList(oInsidePointList.Count - 1), "Bottom Right")

            oInsidePointList.Add(New PointD(ptBottomRight.X - 1, ptBottomLeft.Y + (ParentParametric.Height / 2)))
            oInsidePointDictionary.Add(oInsidePointList(oInsidePointList.Count - 1), "Center Right")

            oInsidePointList.Add(New PointD(ptTopRight.X - 1, ptTopLeft.Y - 1))
            oInsidePointDictionary.Add(oInsidePointList(oInsidePointList.Count - 1), "Top Right")

            ' The bottom-centre seed sits between the two vertical rails under the gothic, one
            ' unit above the parent's bottom.
            oInsidePointList.Add(New PointD(ptBottomLeft.X + (ParentParametric.Width / 2), ptBottomLeft.Y + 1))
            oInsidePointDictionary.Add(oInsidePointList(oInsidePointList.Count - 1), "Bottom Center")

            'get the inside components for all client parametrics
            Dim oClientParametrics As New List(Of AAdvacnedDrawingParametric)
            ' The fill boundaries are the parent's reversed outline plus both edges of every rail.
            ' The gothic's own outline is not added; the rail edges around it close off the
            ' regions.
            Dim oReversedComponent As New List(Of IComponent)
            oReversedComponent.AddRange(ParentParametric.GetReversedComponents)
            oReversedComponent.AddRange(oBottomCenterRailComponents)

            ' Seeds are handled in the order they were added, which is also the order their panels
            ' are appended to ChildParametrics.
            For Each oPoint In oInsidePointList
                Dim oInsideParametric As AAdvacnedDrawingParametric = Nothing

                'Now determine which of the points we are working
                If oInsidePointDictionary.ContainsKey(oPoint) Then
                    ' Every seed was put into the dictionary in the same step as the list, so this
                    ' lookup finds one of the seven labels for each point.
                    Dim blnFoundMatch As Boolean = True
                    Select Case oInsidePointDictionary(oPoint)
                        Case "Bottom Left"
                            oInsideParametric = Me.BottomLeftParametric
                        Case "Center Left"
                            oInsideParametric = Me.CenterLeftParametric
                        Case "Top Left"
                            oInsideParametric = Me.TopLeftParametric
                        Case "Bottom Right"
                            oInsideParametric = Me.BottomRightParametric
                        Case "Center Right"
                            oInsideParametric = Me.CenterRightParametric
                        Case "Top Right"
                            oInsideParametric = Me.TopRightParametric
                        Case "Bottom Center"
                            oInsideParametric = Me.BottomCenterParametric
                        Case Else
                            blnFoundMatch = False
                    End Select

                    If blnFoundMatch Then
                        ' A missing slot gets a new glass panel, which is stored through its
                        ' property (raising OnPropertyChanged) and announced with
                        ' OnSubParametricAdded. An existing panel is reused without being
                        ' announced again.
                        If IsNothing(oInsideParametric) Then
                            oInsideParametric = New SnRGlassPanelParametric
                            Select Case oInsidePointDictionary(oPoint)
                                Case "Bottom Left"
                                    Me.BottomLeftParametric = oInsideParametric
                                Case "Center Left"
                                    Me.CenterLeftParametric = oInsideParametric
                                Case "Top Left"
                                    Me.TopLeftParametric = oInsideParametric
                                Case "Bottom Right"
                                    Me.BottomRightParametric = oInsideParametric
                                Case "Center Right"
                                    Me.CenterRightParametric = oInsideParametric
                                Case "Top Right"
                                    Me.TopRightParametric = oInsideParametric
                                Case "Bottom Center"
                                    Me.BottomCenterParametric = oInsideParametric
                            End Select
                            OnSubParametricAdded(Me, oInsideParametric)
                        End If
                    End If
                End If


                ' GetFilledObject builds a shape from the boundary components around the seed
                ' point. That shape is only a copy source, so the panel object itself is kept and
                ' any outside references to it stay attached.
                oInsideParametric.CopyFromExisting(oInsideParametric.GetFilledObject(oReversedComponent.ToArray, oPoint))
                oInsideParametric.Recalculate()
                oClientParametrics.Add(oInsideParametric)
            Next

            ' Children are rebuilt on every run in a fixed order: the gothic, then bottom left,
            ' centre left, top left, bottom right, centre right, top right and bottom centre.
            Me.ChildParametrics.Clear()
            Me.ChildParametrics.Add(Me.InsideGothicParametric)
            For Each oInsideParametric In oClientParametrics
                Me.ChildParametrics.Add(oInsideParametric)
            Next
        End If

        'Last step on any recalculate is call the OnRecalculated
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)
    End Sub
#End Region
End Class
