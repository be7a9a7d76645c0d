' Models a circular arc as a center point BrabeRen, a Radius and start and end angles in radians,
' and implements IComponent so the arc can be drawn, measured, intersected, transformed, dragged
' and exported like other components. The signed difference SweepAngle gives the arc's direction,
' and angles may sit outside 0 to 2π, so IsHyperExtended and the drag updates shift them by whole
' turns to keep that sign. Many constructors build the arc from drawing primitives, segments, two
' points and a radius, or a point and angles, and GeneratePrime, GenerateSegment, GenerateCompSeg
' and the XAML and DXF writers turn it back into those forms. Geometry leans on
' GetRadiusLineOrientation, which classifies the arc by the quadrants its ends fall in, and on
' IsPointOnLine, which every intersection routine uses to filter candidate points. Core geometry,
' location and color are written to and read back from XML by GetSerialization and
' LoadSerialization.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports WeltaRia.ASerializableADP
Imports WeltaRia.PKLibrary.LineComponent
Imports ZALDETIA.Controls.RenderControl.Primes
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary
Imports System.Xml

Public Class RadiusComponent
    Inherits ASerializableADP
    Implements IComponent
    ''' <summary>
    ''' Line width handed to DrawArc by GeneratePrime; the copy constructor and Copy carry it over,
    ''' but GetSerialization does not write it, so a reloaded arc falls back to 0.
    ''' </summary>
    Public DefaultPrimeLineWidth As Double = 0
    ''' <summary>
    ''' Line style passed to DrawArc alongside the width; like the width it is not serialized, so a
    ''' reloaded arc gets 5 again.
    ''' </summary>
    Public DefaultPrimeLineStyle As Short = 5
    ''' <summary>
    ''' Defaults to NotSpecified; GenerateCompSeg maps it onto a CompSegment orientation, and the
    ''' CompSegment constructor derives it back through LineComponent.
    ''' </summary>
    Dim oComponentLocation As ComponentLocations = ComponentLocations.NotSpecified
    ''' <summary>
    ''' The ID is copied by the copy constructor and Copy but is not part of the XML, so reloaded
    ''' arcs keep an empty ID.
    ''' </summary>
    Dim sID As String = String.Empty
    ''' <summary>
    ''' Center of the arc: StartPoint, EndPoint and MidPoint are all computed as this point plus
    ''' Radius in the direction of the matching angle.
    ''' </summary>
    Dim oBrabeRen As PointD = PointD.Empty
    ''' <summary>
    ''' Radius and both angles stay at Double.MinValue until a constructor, Copy or
    ''' LoadSerialization assigns them; the parameterless and location-only constructors leave them
    ''' there.
    ''' </summary>
    Dim dRadius As Double = Double.MinValue
    Dim dStartAngle As Double = Double.MinValue
    Dim dEndAngle As Double = Double.MinValue
    ''' <summary>
    ''' Constructors that take an Integer color go through Color.FromArgb, and serialization stores
    ''' the same ARGB integer.
    ''' </summary>
    Dim oColor As Color = Color.White
    ''' <summary>
    ''' Handed on to DrawArc by GeneratePrime; not serialized.
    ''' </summary>
    Dim bKeepColorWhenSelected As Boolean = False


    ''' <summary>
    ''' Classification returned by GetRadiusLineOrientation and used by GetFacing and GetBounds; the
    ''' multi-quadrant names list the quadrants passed in increasing-angle order, so TR_TL_BL covers
    ''' an arc from the top right quadrant through the top left into the bottom left.
    ''' </summary>
    Public Enum RadiusComponentOrientations
        NotSpecified
        FullCircle
        TopHalfCircle
        LeftHalfCircle
        BottomHalfCircle
        RightHalfCircle
        TopRightQuadrantSegment
        TopLeftQuadrantSegment
        BottomLeftQuadrantSegment
        BottomRightQuadrantSegment
        TR_TL_QuadrantSegment
        TR_TL_BL_QuadrantSegment
        TR_TL_BL_BR_QuadrantSegment
        TL_BL_QuadrantSegment
        TL_BL_BR_QuadrantSegment
        TL_BL_BR_TR_QuadrantSegment
        BL_BR_QuadrantSegment
        BL_BR_TR_QuadrantSegment
        BL_BR_TR_TL_QuadrantSegment
        BR_TR_QuadrantSegment
        BR_TR_TL_QuadrantSegment
        BR_TR_TL_BL_QuadrantSegment
    End Enum


    ''' <summary>
    ''' Quadrants by angle: TopRight 0 to π/2, TopLeft π/2 to π, BottomLeft π to 3π/2, BottomRight
    ''' from 3π/2 upward, with each edge pulled down by 0.0001 in GetCircleQuadrantFromAngle.
    ''' </summary>
    Public Enum CircleQuadrants
        TopRight
        TopLeft
        BottomLeft
        BottomRight
    End Enum


    ''' <summary>
    ''' Label for the sign of SweepAngle as reported by RadiusDirection: positive maps to Clockwise,
    ''' negative to CounterClockwise, zero to NotSpecified.
    ''' </summary>
    Public Enum ArcDirections
        NotSpecified
        Clockwise
        CounterClockwise
    End Enum


    ''' <summary>
    ''' Leaves every field at its initializer; the other chained constructors start here.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal NewComponentLocation As ComponentLocations)
        Me.New()
        Me.ComponentLocation = NewComponentLocation
    End Sub

    ''' <summary>
    ''' Radius and BrabeRen are set, while the angles stay at Double.MinValue.
    ''' </summary>
    Public Sub New(ByVal NewRadius As Double, ByVal NewBrabeRen As PointD, ByVal NewComponentLocation As ComponentLocations)
        Me.New(NewComponentLocation)
        Me.Radius = NewRadius
        Me.BrabeRen = NewBrabeRen
    End Sub
    Public Sub New(ByVal NewRadius As Double, ByVal NewBrabeRen As PointD, ByVal NewStartAngle As Double, ByVal NewEndAngle As Double, ByVal NewComponentLocation As ComponentLocations)
        Me.New(NewRadius, NewBrabeRen, NewComponentLocation)
        Me.StartAngle = NewStartAngle
        Me.EndAngle = NewEndAngle
    End Sub

    Public Sub New(ByVal NewRadius As Double, ByVal NewBrabeRen As PointD)
        Me.New()
        Me.Radius = NewRadius
        Me.BrabeRen = NewBrabeRen
    End Sub
    ''' <summary>
    ''' NewColor is an ARGB integer of the kind Color.ToArgb produces.
    ''' </summary>
    Public Sub New(ByVal NewRadius As Double, ByVal NewBrabeRen As PointD, ByVal NewColor As Integer)
        Me.New(NewRadius, NewBrabeRen)
        Me.Color = Color.FromArgb(NewColor)
    End Sub

    ''' <summary>
    ''' NewEndAngle is stored as an absolute angle here, not as a sweep.
    ''' </summary>
    Public Sub New(ByVal NewRadius As Double, ByVal NewBrabeRen As PointD, ByVal NewStartAngle As Double, ByVal NewEndAngle As Double)
        Me.New(NewRadius, NewBrabeRen)
        Me.StartAngle = NewStartAngle
        Me.EndAngle = NewEndAngle
    End Sub

    Public Sub New(ByVal NewRadius As Double, ByVal NewBrabeRen As PointD, ByVal NewStartAngle As Double, ByVal NewEndAngle As Double, ByVal NewColor As Integer)
        Me.New(NewRadius, NewBrabeRen, NewStartAngle, NewEndAngle)
        Me.Color = Color.FromArgb(NewColor)
    End Sub
    ''' <summary>
    ''' With TreatEndAngleAsSweep the segment's EndAngle is read as a sweep and added to StartAngle;
    ''' GenerateSegment writes SweepAngle into that slot, so passing True reads its output back
    ''' correctly. Example: segment start 1.0 and EndAngle 0.5 give an EndAngle of 1.5 here, or 0.5
    ''' when False.
    ''' </summary>
    Public Sub New(ByVal SourceRadiusSeg As RadiusSegment, ByVal TreatEndAngleAsSweep As Boolean)
        Me.New()
        Me.BrabeRen = New PointD(SourceRadiusSeg.CenterX, SourceRadiusSeg.CenterY)
        Me.Radius = SourceRadiusSeg.Radius
        Me.StartAngle = SourceRadiusSeg.StartAngle
        If TreatEndAngleAsSweep Then
            Me.EndAngle = Me.StartAngle + SourceRadiusSeg.EndAngle
        Else
            Me.EndAngle = SourceRadiusSeg.EndAngle
        End If
    End Sub

    ''' <summary>
    ''' The center comes from the segment's RadSeg, but radius and angles come from the
    ''' CompSegment's own OSRadius, RadiusStartAngle and RadiusSweepAngle, and the end angle is
    ''' rebuilt as start plus sweep.
    ''' </summary>
    Public Sub New(ByVal SourceCompSeg As CompSegment)
        Me.New()
        Me.BrabeRen = New PointD(SourceCompSeg.RadSeg.CenterX, SourceCompSeg.RadSeg.CenterY)
        Me.Radius = SourceCompSeg.OSRadius
        Me.StartAngle = SourceCompSeg.RadiusStartAngle
        Me.EndAngle = (SourceCompSeg.RadiusStartAngle + SourceCompSeg.RadiusSweepAngle)
        Me.ComponentLocation = LineComponent.GetComponentLocationFromCompSegOrientation(SourceCompSeg.Orientation)
    End Sub
    Public Sub New(ByVal SourceDrawArc As DrawArc)
        Me.New(SourceDrawArc, False)
    End Sub
    ''' <summary>
    ''' The two branches read different DrawArc members: True converts StartAngleRaw and EndAngleRaw
    ''' through PrimeHelper.ConvertDegreesToRadians and uses both as absolute angles, while False
    ''' takes StartAngleR and adds EndAngleR to it as a sweep. Color and KeepColorWhenSelected come
    ''' across in both cases.
    ''' </summary>
    Public Sub New(ByVal SourceDrawArc As DrawArc, ByVal TreatEndAngleAsSweep As Boolean)
        Me.New()
        Me.BrabeRen = New PointD(SourceDrawArc.CenterX, SourceDrawArc.CenterY)
        Me.Radius = SourceDrawArc.Radius
        Me.KeepColorWhenSelected = SourceDrawArc.KeepColorWhenSelected
        Me.Color = SourceDrawArc.LineColor
        If TreatEndAngleAsSweep Then
            'Work with RAW angles to obtain the sweep
            Me.StartAngle = PrimeHelper.ConvertDegreesToRadians(SourceDrawArc.StartAngleRaw)
            Me.EndAngle = PrimeHelper.ConvertDegreesToRadians(SourceDrawArc.EndAngleRaw)
        Else
            'Work with translated start and end angles to obtain the end angle
            Me.StartAngle = SourceDrawArc.StartAngleR
            Me.EndAngle = SourceDrawArc.StartAngleR + SourceDrawArc.EndAngleR
        End If
    End Sub

    ''' <summary>
    ''' Builds an arc of SourceRadius through two points. CalculateFromStartPointEndPointRadius runs
    ''' first, so Me.Radius is set before the acos below; the center and both angles are then
    ''' recomputed here from VectorComponent directions instead of being kept from that call.
    ''' </summary>
    Public Sub New(ByVal StartPoint As PointD, ByVal EndPoint As PointD, ByVal SourceRadius As Double, ByVal NegativeSweep As Boolean)
        Me.CalculateFromStartPointEndPointRadius(StartPoint, EndPoint, SourceRadius)
        Dim Vector As New VectorComponent
        Vector.GenerateFromStartPointEndPoint(StartPoint, EndPoint)
        ' Angle at StartPoint between the chord and the line to the center: the acos of half the
        ' chord over the radius. Example: a chord of 2 with radius 2 gives acos(0.5) = π/3. A
        ' radius shorter than half the chord makes Math.Acos return NaN.
        Dim HalfChordAngle As Double = Math.Acos((Vector.Magnitude / 2) / Me.Radius)
        Dim CenterVector As New VectorComponent
        ' Turning the chord direction by that angle and walking one radius from StartPoint lands
        ' on a point at distance R from both ends; with StartPoint (0,0), EndPoint (2,0) and R 2
        ' this is (1, 1.732).
        CenterVector.GenerateFromMagnitudeAndDirection(SourceRadius, Vector.Direction + HalfChordAngle)
        Me.BrabeRen = CenterVector.GetDestinationPoint(StartPoint)

        Me.Radius = SourceRadius

        Dim TempVector As New VectorComponent

        TempVector.GenerateFromStartPointEndPoint(Me.BrabeRen, StartPoint)
        Me.StartAngle = TempVector.Direction

        TempVector = New VectorComponent
        TempVector.GenerateFromStartPointEndPoint(Me.BrabeRen, EndPoint)
        Me.EndAngle = TempVector.Direction

        ' Lifting the end by a full turn when it is smaller makes the sweep positive before
        ' NegativeSweep is applied. Example: directions 5.24 and 1.0 become 5.24 to about 7.283, a
        ' sweep of about 2.043.
        If Me.EndAngle < Me.StartAngle Then Me.EndAngle += (2 * Math.PI)

        ' Swapping start and end keeps the same arc but negates the sweep, so afterwards the
        ' StartPoint property returns the EndPoint argument and EndPoint returns the StartPoint
        ' argument.
        If NegativeSweep Then
            Dim TempVar As Double = Me.StartAngle
            Me.StartAngle = Me.EndAngle
            Me.EndAngle = TempVar
        End If
    End Sub


    ''' <summary>
    ''' Same construction as the four-argument version above, followed by the ARGB color.
    ''' </summary>
    Public Sub New(ByVal StartPoint As PointD, ByVal EndPoint As PointD, ByVal SourceRadius As Double, ByVal NegativeSweep As Boolean, ByVal NewColor As Integer)
        Me.CalculateFromStartPointEndPointRadius(StartPoint, EndPoint, SourceRadius)
        Dim Vector As New VectorComponent
        Vector.GenerateFromStartPointEndPoint(StartPoint, EndPoint)
        Dim HalfChordAngle As Double = Math.Acos((Vector.Magnitude / 2) / Me.Radius)
        Dim CenterVector As New VectorComponent
        CenterVector.GenerateFromMagnitudeAndDirection(SourceRadius, Vector.Direction + HalfChordAngle)
        Me.BrabeRen = CenterVector.GetDestinationPoint(StartPoint)

        Me.Radius = SourceRadius

        Dim TempVector As New VectorComponent

        TempVector.GenerateFromStartPointEndPoint(Me.BrabeRen, StartPoint)
        Me.StartAngle = TempVector.Direction

        TempVector = New VectorComponent
        TempVector.GenerateFromStartPointEndPoint(Me.BrabeRen, EndPoint)
        Me.EndAngle = TempVector.Direction

        If Me.EndAngle < Me.StartAngle Then Me.EndAngle += (2 * Math.PI)

        If NegativeSweep Then
            Dim TempVar As Double = Me.StartAngle
            Me.StartAngle = Me.EndAngle
            Me.EndAngle = TempVar
        End If
        Me.Color = Color.FromArgb(NewColor)
    End Sub


    ''' <summary>
    ''' Places the center so that NewStartPoint lies on the circle at NewStartAngle: walking
    ''' NewRadius from the point in direction NewStartAngle − π reaches the center. Example: point
    ''' (5,0), angle 0 and radius 2 give center (3,0), and StartPoint then evaluates to (3 + 2·cos
    ''' 0, 0) = (5,0). NewEndAngle is an absolute angle, not a sweep.
    ''' </summary>
    Public Sub New(ByVal NewStartPoint As PointD, ByVal NewStartAngle As Double, ByVal NewEndAngle As Double, ByVal NewRadius As Double)
        Dim NewVector As New VectorComponent
        NewVector.GenerateFromMagnitudeAndDirection(NewRadius, NewStartAngle - Math.PI)
        Me.BrabeRen = NewVector.GetDestinationPoint(NewStartPoint)
        Me.Radius = NewRadius
        Me.StartAngle = NewStartAngle
        Me.EndAngle = NewEndAngle
    End Sub

    ''' <summary>
    ''' Same as the previous constructor, plus an ARGB color.
    ''' </summary>
    Public Sub New(ByVal NewStartPoint As PointD, ByVal NewStartAngle As Double, ByVal NewEndAngle As Double, ByVal NewRadius As Double, ByVal NewColor As Integer)
        Dim NewVector As New VectorComponent
        NewVector.GenerateFromMagnitudeAndDirection(NewRadius, NewStartAngle - Math.PI)
        Me.BrabeRen = NewVector.GetDestinationPoint(NewStartPoint)
        Me.Radius = NewRadius
        Me.StartAngle = NewStartAngle
        Me.EndAngle = NewEndAngle
        Me.Color = Color.FromArgb(NewColor)
    End Sub


    ''' <summary>A copy of a component known to be a RadiusComponent (callers pass it as an IComponent).</summary>
    Public Sub New(ByVal SourceComponent As IComponent)
        ' DirectCast throws InvalidCastException for any other IComponent implementation.
        Me.New(DirectCast(SourceComponent, RadiusComponent))
    End Sub

    ''' <summary>
    ''' Copies every field, including ID, the prime defaults and KeepColorWhenSelected; radius and
    ''' angles pass through their property setters again.
    ''' </summary>
    Public Sub New(ByVal SourceItem As RadiusComponent)
        Me.New()
        Me.DefaultPrimeLineWidth = SourceItem.DefaultPrimeLineWidth
        Me.DefaultPrimeLineStyle = SourceItem.DefaultPrimeLineStyle
        Me.BrabeRen = SourceItem.BrabeRen
        Me.Radius = SourceItem.Radius
        Me.StartAngle = SourceItem.StartAngle
        Me.EndAngle = SourceItem.EndAngle
        Me.ComponentLocation = SourceItem.ComponentLocation
        Me.sID = SourceItem.sID
        Me.Color = SourceItem.Color
        Me.KeepColorWhenSelected = SourceItem.KeepColorWhenSelected
    End Sub
    ''' <summary>
    ''' Builds the one drawing primitive for this arc: center, radius, both angles passed through
    ''' PrimeHelper.ConvertRadiansToDegrees, the default width and style, and this color. EndAngle
    ''' goes across as an absolute angle, not a sweep.
    ''' </summary>
    Public Function GeneratePrime() As DrawArc
        Return New DrawArc(BrabeRen.X, BrabeRen.Y, Radius, PrimeHelper.ConvertRadiansToDegrees(StartAngle),
                           PrimeHelper.ConvertRadiansToDegrees(EndAngle), DefaultPrimeLineWidth, Color, DefaultPrimeLineStyle) With {.KeepColorWhenSelected = bKeepColorWhenSelected}
    End Function

    ''' <summary>
    ''' Translates the arc into a CompSegment: ComponentLocation becomes an Orientation, with every
    ''' location other than the six listed giving NotSet, and the start and end points and angles
    ''' are stored on the CompSegment, its RadiusSegment and its RadiusBox.
    ''' </summary>
    Public Function GenerateCompSeg() As CompSegment
        Dim CSeg As New CompSegment
        Select Case ComponentLocation
            Case ComponentLocations.Head
                CSeg.Orientation = Orientation.Head
            Case ComponentLocations.LeftSide
                CSeg.Orientation = Orientation.LeftJamb
            Case ComponentLocations.RightSide
                CSeg.Orientation = Orientation.RightJamb
            Case ComponentLocations.Sill
                CSeg.Orientation = Orientation.Sill
            Case ComponentLocations.LeftHead
                CSeg.Orientation = Orientation.LeftHead
            Case ComponentLocations.RightHead
                CSeg.Orientation = Orientation.RightHead
            Case Else
                CSeg.Orientation = Orientation.NotSet
        End Select
        ' The last RadiusSegment argument is the sweep, not the end angle.
        Dim RSeg As New RadiusSegment(Me.Radius, Me.BrabeRen.X, Me.BrabeRen.Y, Me.StartAngle, Me.EndAngle - Me.StartAngle)
        CSeg.Seg = RSeg
        CSeg.RadSeg = CType(CSeg.Seg, RadiusSegment)
        CSeg.StartPoint = New Point(Me.StartPoint.X, Me.StartPoint.Y)
        CSeg.EndPoint = New Point(Me.EndPoint.X, Me.EndPoint.Y)
        CSeg.OSRadius = Me.Radius
        CSeg.RadiusStartAngle = Me.StartAngle
        CSeg.RadiusEndAngle = Me.EndAngle
        CSeg.RadiusBox = New RadiusBox
        CSeg.RadiusBox.StartPoint = New Point(Me.StartPoint.X, Me.StartPoint.Y)
        CSeg.RadiusBox.EndPoint = New Point(Me.EndPoint.X, Me.EndPoint.Y)
        Return CSeg
    End Function

    ''' <summary>
    ''' Both angles are first reduced through a VectorComponent's AbsoluteDirection. A sweep within
    ''' 0.0001 of a full turn is FullCircle; otherwise the quadrants of the two ends pick the
    ''' result, and for a negative sweep they are swapped, so an arc and its reverse get the same
    ''' value.
    ''' </summary>
    Public Function GetRadiusLineOrientation() As RadiusComponentOrientations
        Dim tStart As Double = StartAngle
        Dim tEnd As Double = EndAngle
        Dim Vector As New VectorComponent


        Vector.GenerateFromMagnitudeAndDirection(Me.Radius, Me.StartAngle)
        tStart = Vector.AbsoluteDirection
        Vector.GenerateFromMagnitudeAndDirection(Me.Radius, Me.EndAngle)
        tEnd = Vector.AbsoluteDirection

        ' Example: start 0.3 and end 2.0 give a sweep of 1.7, start quadrant TopRight and end
        ' quadrant TopLeft, hence TR_TL_QuadrantSegment; start 2.0 and end 0.3 swap the quadrants
        ' and give the same result.
        If Math.Abs(SweepAngle) > (2 * Math.PI) - 0.0001 Then
            Return RadiusComponentOrientations.FullCircle
        Else
            Dim tStartQuad, tEndQuad As CircleQuadrants
            If SweepAngle > 0 Then
                tStartQuad = GetCircleQuadrantFromAngle(tStart)
                tEndQuad = GetCircleQuadrantFromAngle(tEnd)
            Else
                tEndQuad = GetCircleQuadrantFromAngle(tStart)
                tStartQuad = GetCircleQuadrantFromAngle(tEnd)
            End If
            ' Only the two end quadrants are compared, so ends in the same quadrant map to the
            ' single-quadrant value whatever the sweep, and a start quadrant later than the end
            ' quadrant is read as wrapping through 0; TopLeft to TopRight, for example, gives
            ' TL_BL_BR_TR.
            Select Case tStartQuad
                Case RadiusComponent.CircleQuadrants.TopRight
                    Select Case tEndQuad
                        Case RadiusComponent.CircleQuadrants.TopLeft
                            Return RadiusComponentOrientations.TR_TL_QuadrantSegment
                        Case RadiusComponent.CircleQuadrants.BottomLeft
                            Return RadiusComponentOrientations.TR_TL_BL_QuadrantSegment
                        Case RadiusComponent.CircleQuadrants.BottomRight
                            Return RadiusComponentOrientations.TR_TL_BL_BR_QuadrantSegment
                        Case Else
                            Return RadiusComponentOrientations.TopRightQuadrantSegment
                    End Select
                Case RadiusComponent.CircleQuadrants.TopLeft
                    Select Case tEndQuad
                        Case RadiusComponent.CircleQuadrants.TopRight
                            Return RadiusComponentOrientations.TL_BL_BR_TR_QuadrantSegment
                        Case RadiusComponent.CircleQuadrants.BottomLeft
                            Return RadiusComponentOrientations.TL_BL_QuadrantSegment
                        Case RadiusComponent.CircleQuadrants.BottomRight
                            Return RadiusComponentOrientations.TL_BL_BR_QuadrantSegment
                        Case Else
                            Return RadiusComponentOrientations.TopLeftQuadrantSegment
                    End Select
                Case RadiusComponent.CircleQuadrants.BottomLeft
                    Select Case tEndQuad
                        Case RadiusComponent.CircleQuadrants.TopRight
                            Return RadiusComponentOrientations.BL_BR_TR_QuadrantSegment
                        Case RadiusComponent.CircleQuadrants.TopLeft
                            Return RadiusComponentOrientations.BL_BR_TR_TL_QuadrantSegment
                        Case RadiusComponent.CircleQuadrants.BottomRight
                            Return RadiusComponentOrientations.BL_BR_QuadrantSegment
                        Case Else
                            Return RadiusComponentOrientations.BottomLeftQuadrantSegment
                    End Select
                Case RadiusComponent.CircleQuadrants.BottomRight
                    Select Case tEndQuad
                        Case RadiusComponent.CircleQuadrants.TopRight
                            Return RadiusComponentOrientations.BR_TR_QuadrantSegment
                        Case RadiusComponent.CircleQuadrants.TopLeft
                            Return RadiusComponentOrientations.BR_TR_TL_QuadrantSegment
                        Case RadiusComponent.CircleQuadrants.BottomLeft
                            Return RadiusComponentOrientations.BR_TR_TL_BL_QuadrantSegment
                        Case Else
                            Return RadiusComponentOrientations.BottomRightQuadrantSegment
                    End Select
            End Select
            Return RadiusComponentOrientations.NotSpecified
        End If
    End Function

    ''' <summary>
    ''' Maps an angle to a quadrant using bands whose lower edges are pulled down by 0.0001, so
    ''' exactly π/2 already counts as TopLeft. Example: 0.785 gives TopRight and 3.0 gives TopLeft;
    ''' anything above 3π/2 − 0.0001, including values past 2π, is BottomRight. Values below
    ''' −0.0001, or sitting exactly on a shifted edge such as π/2 − 0.0001, match no branch and
    ''' return DefaultResult, the uninitialized enum value 0, which is TopRight.
    ''' </summary>
    Private Function GetCircleQuadrantFromAngle(ByVal AngleValue As Double) As CircleQuadrants
        Dim DefaultResult As CircleQuadrants
        If AngleValue > -0.0001 AndAlso AngleValue < Math.PI / 2 - 0.0001 Then
            Return CircleQuadrants.TopRight
        ElseIf AngleValue > Math.PI / 2 - 0.0001 AndAlso AngleValue < Math.PI - 0.0001 Then
            Return CircleQuadrants.TopLeft
        ElseIf AngleValue > Math.PI - 0.0001 AndAlso AngleValue < ((3 / 2) * Math.PI) - 0.0001 Then
            Return CircleQuadrants.BottomLeft
        ElseIf AngleValue > ((3 / 2) * Math.PI) - 0.0001 Then
            Return CircleQuadrants.BottomRight
        End If
        Return DefaultResult
    End Function


    ''' <summary>
    ''' Picks Inner or Outer from the orientation. The single right-hand quadrants, BR_TR, BL_BR_TR
    ''' and BR_TR_TL are Inner; the left-hand quadrants, TL_BL, TR_TL_BL and TL_BL_BR are Outer.
    ''' Top-half and bottom-half spans compare how far each end sits from its axis angle of 0, π or
    ''' 2π, and the four-quadrant spans look at which half the start angle lies in. Any other
    ''' orientation, or an exact tie, returns NotSet.
    ''' </summary>
    Public Function GetFacing() As FacingTypes Implements IComponent.GetFacing
        Select Case GetRadiusLineOrientation()
            Case RadiusComponentOrientations.TopRightQuadrantSegment
                Return FacingTypes.Inner
            Case RadiusComponentOrientations.BottomRightQuadrantSegment
                Return FacingTypes.Inner
            Case RadiusComponentOrientations.TopLeftQuadrantSegment
                Return FacingTypes.Outer
            Case RadiusComponentOrientations.BottomLeftQuadrantSegment
                Return FacingTypes.Outer
            Case RadiusComponentOrientations.RightHalfCircle
                Return FacingTypes.Inner
            Case RadiusComponentOrientations.BR_TR_QuadrantSegment
                Return FacingTypes.Inner
            Case RadiusComponentOrientations.LeftHalfCircle
                Return FacingTypes.Outer
            Case RadiusComponentOrientations.TL_BL_QuadrantSegment
                Return FacingTypes.Outer
            Case RadiusComponentOrientations.TopHalfCircle
                ' With a rising sweep the start is measured from 0 and the end from π. Example:
                ' start 0.2 and end 3.0 give 0.2 against |3.0 − π| ≈ 0.142, so Outer. Distances
                ' equal within 0.0001 give NotSet, and equal start and end angles fall through to
                ' NotSet after the Select.
                If Me.StartAngle < Me.EndAngle Then
                    If Math.Abs(Math.Abs(Me.StartAngle - 0) - Math.Abs(Me.EndAngle - Math.PI)) < 0.0001 Then
                        Return FacingTypes.NotSet
                    ElseIf Math.Abs(Me.StartAngle - 0) > Math.Abs(Me.EndAngle - Math.PI) Then
                        Return FacingTypes.Outer
                    Else
                        Return FacingTypes.Inner
                    End If
                ElseIf Me.StartAngle > Me.EndAngle Then
                    ' With a falling sweep the roles swap: the start is measured from π and the
                    ' end from 0, and a start further from π gives Inner.
                    If Math.Abs(Math.Abs(Me.StartAngle - Math.PI) - Math.Abs(Me.EndAngle - 0)) < 0.0001 Then
                        Return FacingTypes.NotSet
                    ElseIf Math.Abs(Me.StartAngle - Math.PI) > Math.Abs(Me.EndAngle - 0) Then
                        Return FacingTypes.Inner
                    Else
                        Return FacingTypes.Outer
                    End If
                End If
            ' Same rule as TopHalfCircle.
            Case RadiusComponentOrientations.TR_TL_QuadrantSegment
                If Me.StartAngle < Me.EndAngle Then
                    If Math.Abs(Math.Abs(Me.StartAngle - 0) - Math.Abs(Me.EndAngle - Math.PI)) < 0.0001 Then
                        Return FacingTypes.NotSet
                    ElseIf Math.Abs(Me.StartAngle - 0) > Math.Abs(Me.EndAngle - Math.PI) Then
                        Return FacingTypes.Outer
                    Else
                        Return FacingTypes.Inner
                    End If
                ElseIf Me.StartAngle > Me.EndAngle Then
                    If Math.Abs(Math.Abs(Me.StartAngle - Math.PI) - Math.Abs(Me.EndAngle - 0)) < 0.0001 Then
                        Return FacingTypes.NotSet
                    ElseIf Math.Abs(Me.StartAngle - Math.PI) > Math.Abs(Me.EndAngle - 0) Then
                        Return FacingTypes.Inner
                    Else
                        Return FacingTypes.Outer
                    End If
                End If
            ' Bottom-half spans use π and 2π as reference angles; with a rising sweep, a start
            ' further from π than the end is from 2π gives Inner. Example: start 3.5 and end 6.0
            ' give |3.5 − π| ≈ 0.358 against |6.0 − 2π| ≈ 0.283, so Inner.
            Case RadiusComponentOrientations.BottomHalfCircle
                If Me.StartAngle < Me.EndAngle Then
                    If Math.Abs(Math.Abs(Me.StartAngle - Math.PI) - Math.Abs(Me.EndAngle - (2 * Math.PI))) < 0.0001 Then
                        Return FacingTypes.NotSet
                    ElseIf Math.Abs(Me.StartAngle - Math.PI) > Math.Abs(Me.EndAngle - (2 * Math.PI)) Then
                        Return FacingTypes.Inner
                    Else
                        Return FacingTypes.Outer
                    End If
                ElseIf Me.StartAngle > Me.EndAngle Then
                    If Math.Abs(Math.Abs(Me.StartAngle - (2 * Math.PI)) - Math.Abs(Me.EndAngle - Math.PI)) < 0.0001 Then
                        Return FacingTypes.NotSet
                    ElseIf Math.Abs((Me.StartAngle - (2 * Math.PI))) > Math.Abs((Me.EndAngle - Math.PI)) Then
                        Return FacingTypes.Outer
                    Else
                        Return FacingTypes.Inner
                    End If
                End If
            ' Same rule as BottomHalfCircle.
            Case RadiusComponentOrientations.BL_BR_QuadrantSegment
                If Me.StartAngle < Me.EndAngle Then
                    If Math.Abs(Math.Abs(Me.StartAngle - Math.PI) - Math.Abs(Me.EndAngle - (2 * Math.PI))) < 0.0001 Then
                        Return FacingTypes.NotSet
                    ElseIf Math.Abs(Me.StartAngle - Math.PI) > Math.Abs(Me.EndAngle - (2 * Math.PI)) Then
                        Return FacingTypes.Inner
                    Else
                        Return FacingTypes.Outer
                    End If
                ElseIf Me.StartAngle > Me.EndAngle Then
                    If Math.Abs(Math.Abs(Me.StartAngle - (2 * Math.PI)) - Math.Abs(Me.EndAngle - Math.PI)) < 0.0001 Then
                        Return FacingTypes.NotSet
                    ElseIf Math.Abs((Me.StartAngle - (2 * Math.PI))) > Math.Abs((Me.EndAngle - Math.PI)) Then
                        Return FacingTypes.Outer
                    Else
                        Return FacingTypes.Inner
                    End If
                End If
            Case RadiusComponentOrientations.BL_BR_TR_QuadrantSegment
                Return FacingTypes.Inner
            Case RadiusComponentOrientations.BR_TR_TL_QuadrantSegment
                Return FacingTypes.Inner
            Case RadiusComponentOrientations.TR_TL_BL_QuadrantSegment
                Return FacingTypes.Outer
            Case RadiusComponentOrientations.TL_BL_BR_QuadrantSegment
                Return FacingTypes.Outer
            ' For the four spans that cover every quadrant, a start strictly between π/2 and 3π/2
            ' gives Inner and one strictly below π/2 or above 3π/2 gives Outer; a start exactly on
            ' π/2 or 3π/2 matches neither and ends at NotSet.
            Case RadiusComponentOrientations.TR_TL_BL_BR_QuadrantSegment, RadiusComponentOrientations.TL_BL_BR_TR_QuadrantSegment, RadiusComponentOrientations.BL_BR_TR_TL_QuadrantSegment, RadiusComponentOrientations.BR_TR_TL_BL_QuadrantSegment
                If Me.StartAngle > (Math.PI / 2) And Me.StartAngle < ((3 / 2) * Math.PI) Then
                    Return FacingTypes.Inner
                ElseIf Me.StartAngle < (Math.PI / 2) Or Me.StartAngle > ((3 / 2) * Math.PI) Then
                    Return FacingTypes.Outer
                End If
        End Select
        Return FacingTypes.NotSet
    End Function

    ''' <summary>
    ''' Rotates the arc about PivotPoint by Radians. The start point and center are turned with
    ''' PrimeHelper.Rotate, which is given the angle in degrees, and the new start angle is read
    ''' from the rotated center to the rotated start. The end angle is that start plus the saved
    ''' sweep, so radius, sweep size and direction all survive the rotation.
    ''' </summary>
    Public Sub Rotate(ByVal PivotPoint As PointD, ByVal Radians As Double) Implements IComponent.Rotate
        Dim revStartPoint As New PointD(StartPoint.X, StartPoint.Y)
        Dim revEndPoint As New PointD(EndPoint.X, EndPoint.Y)
        Dim revBrabeRen As New PointD(BrabeRen.X, BrabeRen.Y)
        ' The sweep is captured first because StartAngle is overwritten below and SweepAngle is
        ' computed from the current angles.
        Dim NewSweepAngle As Double = SweepAngle
        Dim tpivotPoint As PointF = PivotPoint.GeneratePointF

        ' Each point passes through PointF, which holds Single values, so rotated coordinates are
        ' rounded to single precision.
        Dim tstartPoint As PointF = revStartPoint.GeneratePointF
        PrimeHelper.Rotate(tstartPoint, Radians * (180 / Math.PI), tpivotPoint)
        revStartPoint = New PointD(tstartPoint)

        Dim tendPoint As PointF = revEndPoint.GeneratePointF
        PrimeHelper.Rotate(tendPoint, Radians * (180 / Math.PI), tpivotPoint)
        revEndPoint = New PointD(tendPoint)

        Dim tbrabeRen As PointF = revBrabeRen.GeneratePointF
        PrimeHelper.Rotate(tbrabeRen, Radians * (180 / Math.PI), tpivotPoint)
        revBrabeRen = New PointD(tbrabeRen)

        Dim Vector As New VectorComponent
        Vector.GenerateFromStartPointEndPoint(revBrabeRen, revStartPoint)

        Me.BrabeRen = revBrabeRen
        Me.StartAngle = Vector.Direction
        Me.EndAngle = Me.StartAngle + NewSweepAngle
    End Sub

    ''' <summary>
    ''' Moves only the center by the offset from ReferencePoint to DestinationPoint; StartPoint and
    ''' EndPoint are derived from the center, so they move by the same offset while radius and
    ''' angles stay unchanged.
    ''' </summary>
    Public Sub Translate(ByVal ReferencePoint As PointD, ByVal DestinationPoint As PointD) Implements IComponent.Translate
        Dim Vector As New VectorComponent
        Vector.GenerateFromStartPointEndPoint(ReferencePoint, DestinationPoint)
        Me.BrabeRen = Vector.GetDestinationPoint(Me.BrabeRen)
    End Sub

    ''' <summary>
    ''' Order matters. The start point is mirrored through the current center before the center
    ''' moves, because the StartPoint setter measures its direction from BrabeRen. The center is
    ''' then mirrored across ReferencePoint.Y, and the old sweep is subtracted to reverse the
    ''' direction.
    ''' </summary>
    Public Sub FlipVertically(ByVal ReferencePoint As PointD) Implements IComponent.FlipVertically
        ' Example: center (0,0), radius 1, angles 0 to π/2 and ReferencePoint.Y 5: the start point
        ' (1,0) mirrors through y 0 onto itself, the center moves to (0,10), and EndAngle becomes
        ' 0 − π/2, which puts the end at (0,9), the mirror image of the old end (0,1).
        Dim tempSweep As Double = Me.SweepAngle
        Me.StartPoint = New PointD(Me.StartPoint.X, Me.StartPoint.Y + ((Me.BrabeRen.Y - Me.StartPoint.Y) * 2))
        Me.BrabeRen = New PointD(Me.BrabeRen.X, Me.BrabeRen.Y + ((ReferencePoint.Y - Me.BrabeRen.Y) * 2))
        Me.EndAngle = Me.StartAngle - tempSweep
    End Sub

    ''' <summary>
    ''' Mirrors across the vertical line x = ReferencePoint.X in the same order as FlipVertically:
    ''' the start point is reflected through the current center first, because the StartPoint setter
    ''' measures from BrabeRen, then the center moves and the end angle becomes start minus the old
    ''' sweep. Example: center (0,0), radius 1, angles 0 to π/2 and ReferencePoint.X 3 give start
    ''' angle π, center (6,0) and end angle π/2, so the ends are (5,0) and (6,1).
    ''' </summary>
    Public Sub FlipHorizontally(ByVal ReferencePoint As PointD) Implements IComponent.FlipHorizontally
        Dim tempSweep As Double = Me.SweepAngle
        Me.StartPoint = New PointD(Me.StartPoint.X + ((Me.BrabeRen.X - Me.StartPoint.X) * 2), Me.StartPoint.Y)
        Me.BrabeRen = New PointD(Me.BrabeRen.X + ((ReferencePoint.X - Me.BrabeRen.X) * 2), Me.BrabeRen.Y)
        Me.EndAngle = Me.StartAngle - tempSweep
    End Sub
    ''' <summary>
    ''' Runs the four-argument overload with InvertSegment False.
    ''' </summary>
    Public Sub CalculateFromStartPointEndPointRadius(ByVal SourceStartPoint As PointD, ByVal SourceEndPoint As PointD, ByVal SourceRadius As Double)
        Me.CalculateFromStartPointEndPointRadius(SourceStartPoint, SourceEndPoint, SourceRadius, False)
    End Sub

    ''' <summary>
    ''' Fits an arc of SourceRadius through two points. Coincident points give a full circle that
    ''' starts at the given point. Otherwise the center lies one radius from the start point, turned
    ''' off the chord by the half-chord angle; the angles are the directions from that center to
    ''' each point, a negative sweep is made positive by moving the start down a turn, and
    ''' InvertSegment adds a turn to the end.
    ''' </summary>
    Public Sub CalculateFromStartPointEndPointRadius(ByVal SourceStartPoint As PointD, ByVal SourceEndPoint As PointD, ByVal SourceRadius As Double, ByVal InvertSegment As Boolean)
        Me.Radius = SourceRadius
        ' And evaluates both sides, and both differences must be under 0.001. The center goes one
        ' radius to the left so that angle 0 lands on the given point.
        If Math.Abs(SourceStartPoint.X - SourceEndPoint.X) < 0.001 And Math.Abs(SourceStartPoint.Y - SourceEndPoint.Y) < 0.001 Then
            Me.BrabeRen = New PointD(SourceStartPoint.X - Radius, SourceStartPoint.Y)
            Me.StartAngle = 0
            Me.EndAngle = 2 * Math.PI
        Else
            Dim CVector As New VectorComponent(SourceEndPoint.X - SourceStartPoint.X, SourceEndPoint.Y - SourceStartPoint.Y)
            Dim HalfChordAngle As Double = 0
            ' When the radius is within 0.001 of half the chord the points are diametrically
            ' opposite, so the acos term stays 0 and the center falls on the chord midpoint; this
            ' also keeps a ratio slightly above 1 away from Math.Acos.
            If Math.Abs(Radius - (CVector.Magnitude / 2)) > 0.001 Then
                HalfChordAngle = Math.Acos((CVector.Magnitude / 2) / Radius)
            End If
            Dim CenterVector As New VectorComponent
            CenterVector.GenerateFromMagnitudeAndDirection(Radius, CVector.Direction + HalfChordAngle)
            Me.BrabeRen = CenterVector.GetDestinationPoint(SourceStartPoint)

            ' These angles use AbsoluteDirection, while the point-and-radius constructors above
            ' use Direction.
            Me.StartAngle = New VectorComponent(SourceStartPoint.X - Me.BrabeRen.X, SourceStartPoint.Y - Me.BrabeRen.Y).AbsoluteDirection
            Me.EndAngle = New VectorComponent(SourceEndPoint.X - Me.BrabeRen.X, SourceEndPoint.Y - Me.BrabeRen.Y).AbsoluteDirection


            ' Subtracting a turn from the start makes the sweep positive while both ends keep
            ' their directions. Example: start 5.0 and end 1.0 become about −1.283 to 1.0, a sweep
            ' of about 2.283.
            If Me.SweepAngle < 0 Then
                'Cvector = Direction of chord,  center_point - chord midpoint = direction of middle.

                'If this is the case, then make it so we don't end with it begining on the exact same radian line then ending on it.
                Me.StartAngle -= (2 * Math.PI)
            End If

            ' InvertSegment adds a full turn to the end angle; a sweep of 2.283, for example,
            ' becomes about 8.566.
            If InvertSegment Then
                Me.EndAngle += (2 * Math.PI)
            End If

            'If angles come out identical, then it is a full circle - do note this here incase it is reset elsewhere
            If Math.Abs(Me.StartAngle - (2 * Math.PI)) < 0.0001 Then Me.StartAngle = 0
            ' Folding an end of 2π down to 0 can leave start and end equal, the case the comment
            ' above treats as a full circle.
            If Math.Abs(Me.EndAngle - (2 * Math.PI)) < 0.0001 Then Me.EndAngle = 0
        End If

        ' NaN arises when the radius is short of half the chord by more than 0.001, because
        ' Math.Acos then receives a value above 1; the angles are reset to 0.
        If Double.IsNaN(Me.StartAngle) Then Me.StartAngle = 0
        If Double.IsNaN(Me.EndAngle) Then Me.EndAngle = 0

    End Sub

    ''' <summary>
    ''' Fits a circle through three points. The radius is the circumradius abc / (4K), with the
    ''' triangle area K from Heron's formula; the center is the intersection of the two lines
    ''' GetPerpendicularNormalComponent returns for the start–mid and mid–end chords, and the angles
    ''' are the directions from that center to the ends. If the midpoint coincides with either end
    ''' within 0.001, nothing is changed.
    ''' </summary>
    Public Sub CalculateFromStartPointEndPointMidPoint(ByVal SourceStartPoint As PointD, ByVal SourceEndPoint As PointD, ByVal SourceMidPoint As PointD)
        'May have to swap endpoints and startpoints.
        Dim Distance As Double = MathHelpers.GetDistanceBetweenPoints(SourceMidPoint, SourceEndPoint)
        Dim Distance2 As Double = MathHelpers.GetDistanceBetweenPoints(SourceMidPoint, SourceStartPoint)
        Dim Distance3 As Double = MathHelpers.GetDistanceBetweenPoints(SourceStartPoint, SourceEndPoint)
        If Distance > 0.001 AndAlso Distance2 > 0.001 Then
            If Distance3 > 0.001 Then
                ' Example: start (1,0), end (−1,0) and mid (0,1) give sides √2, √2 and 2, a
                ' semi-perimeter of about 2.414, area 1, and radius √2·√2·2 / 4 = 1.
                Dim ChordPerimeter As Double = 0.5 * (Distance + Distance2 + Distance3)
                Dim ChordArea As Double = Math.Sqrt(ChordPerimeter * (ChordPerimeter - Distance) * (ChordPerimeter - Distance2) * (ChordPerimeter - Distance3))
                Me.Radius = Distance * Distance2 * Distance3 / (4 * ChordArea)

                'Determine the center
                'Shifts lines outward using radius, then find the intersection point
                Dim MidEndSegment As New LineComponent(SourceMidPoint, SourceEndPoint, False)
                Dim StartMidSegment As New LineComponent(SourceStartPoint, SourceMidPoint, False)
                Dim NormMESegement As LineComponent = MidEndSegment.GetPerpendicularNormalComponent(Me.Radius, 0)
                Dim NormSMSegment As LineComponent = StartMidSegment.GetPerpendicularNormalComponent(Me.Radius, 0)
                Dim IntersectList As List(Of PointD) = NormMESegement.GetIntersectionPoints(CType(NormSMSegment, IComponent))
                ' Only the first intersection is used; with none, BrabeRen keeps the value it had
                ' before the call.
                If Not IntersectList.Count = 0 Then Me.BrabeRen = IntersectList(0)

                Dim StartVector As New VectorComponent
                Dim EndVector As New VectorComponent
                StartVector.GenerateFromStartPointEndPoint(Me.BrabeRen, SourceStartPoint)
                EndVector.GenerateFromStartPointEndPoint(Me.BrabeRen, SourceEndPoint)
                Me.StartAngle = StartVector.Direction
                Me.EndAngle = EndVector.Direction

                ' A negative sweep becomes positive: the assignment works out to StartAngle − 2π.
                ' Example: start 4.0 and end 2.0 (sweep −2) become start about −2.283 and sweep
                ' about 4.283, with the same start direction.
                If Me.SweepAngle < 0 Then
                    Dim TempAngle As Double
                    TempAngle = (-2 * Math.PI) - Me.SweepAngle
                    Me.StartAngle = Me.EndAngle + TempAngle
                End If


            Else
                ' Start and end coincide while the midpoint differs, so the start–mid segment is
                ' taken as a diameter and the result is a full circle from 0 to 2π.
                Dim StartMidSegment As New LineComponent(SourceStartPoint, SourceMidPoint, False)
                Me.Radius = StartMidSegment.Length / 2
                Me.BrabeRen = StartMidSegment.MidPoint
                Me.StartAngle = 0
                Me.EndAngle = 2 * Math.PI
            End If
        End If
    End Sub


    ''' <summary>
    ''' Typed Object for IComponent but backed by a Boolean field, so assigned values are converted
    ''' to Boolean on the way in.
    ''' </summary>
    Public Property KeepColorWhenSelected As Object Implements IComponent.KeepColorWhenSelected
        Get
            Return bKeepColorWhenSelected
        End Get
        Set(value As Object)
            bKeepColorWhenSelected = value
        End Set
    End Property
    Public Property ID As String Implements IComponent.ID
        Get
            Return sID
        End Get
        Set(ByVal value As String)
            sID = value
        End Set
    End Property

    Public Property BrabeRen As PointD
        Get
            Return oBrabeRen
        End Get
        Set(ByVal value As PointD)
            oBrabeRen = value
        End Set
    End Property


    ''' <summary>
    ''' Radius, StartAngle and EndAngle all store their value through
    ''' MathHelpers.FixAproximationError; LoadSerialization writes the backing fields directly and
    ''' skips it.
    ''' </summary>
    Public Property Radius() As Double
        Get
            Return dRadius
        End Get
        Set(value As Double)
            dRadius = MathHelpers.FixAproximationError(value)
        End Set
    End Property

    ''' <summary>
    ''' The circumference scaled by the fraction of a turn swept, which reduces to Radius ×
    ''' |SweepAngle|. Example: radius 2 and sweep π/2 give π ≈ 3.142. Sweeps past a full turn give
    ''' lengths past the circumference.
    ''' </summary>
    Public ReadOnly Property Length() As Double Implements IComponent.Length
        Get
            Return (2 * Math.PI) * Radius * (Math.Abs(SweepAngle) / (2 * Math.PI))
        End Get
    End Property

    ''' <summary>
    ''' A zero sweep, including one left when an end angle of 2π was folded to 0, reports
    ''' NotSpecified.
    ''' </summary>
    Public ReadOnly Property RadiusDirection As ArcDirections
        Get
            If SweepAngle > 0 Then Return ArcDirections.Clockwise
            If SweepAngle < 0 Then Return ArcDirections.CounterClockwise
            Return ArcDirections.NotSpecified
        End Get
    End Property

    ''' <summary>
    ''' The point halfway through the signed sweep, so for a negative sweep it still lies on the arc
    ''' actually traced; MidAngle exposes the same half-sweep angle.
    ''' </summary>
    Public ReadOnly Property MidPoint As PointD Implements IComponent.MidPoint
        Get
            Dim Vector As New VectorComponent
            Vector.GenerateFromMagnitudeAndDirection(Radius, StartAngle + (SweepAngle / 2))
            Return Vector.GetDestinationPoint(BrabeRen)
        End Get
    End Property

    ReadOnly Property MidAngle() As Double
        Get
            Return StartAngle + (SweepAngle / 2)
        End Get
    End Property

    Public Property StartAngle() As Double
        Get
            Return dStartAngle
        End Get
        Set(value As Double)
            dStartAngle = MathHelpers.FixAproximationError(value)
        End Set
    End Property

    Public Property EndAngle() As Double
        Get
            Return dEndAngle
        End Get
        Set(value As Double)
            dEndAngle = MathHelpers.FixAproximationError(value)
        End Set
    End Property

    ''' <summary>
    ''' Signed: positive when EndAngle exceeds StartAngle. The sign drives RadiusDirection, the
    ''' facing and point-on-arc tests, the XAML sweep flag and the drag updates, and the magnitude
    ''' may exceed 2π.
    ''' </summary>
    Public ReadOnly Property SweepAngle() As Double
        Get
            Return (EndAngle - StartAngle)
        End Get
    End Property


    ''' <summary>
    ''' The getter places the point with cos and sin of EndAngle around BrabeRen. The setter keeps
    ''' the sign of the sweep by shifting the new direction a full turn whenever it would cross
    ''' StartAngle: with start 1.0, a positive sweep and a new direction of 0.5, EndAngle becomes
    ''' 0.5 + 2π ≈ 6.783.
    ''' </summary>
    Public Property EndPoint As PointD Implements IComponent.EndPoint
        Get
            Return New PointD(BrabeRen.X + (Math.Cos(EndAngle) * Radius), BrabeRen.Y + (Math.Sin(EndAngle) * Radius))
        End Get
        Set(value As PointD)
            Dim NewVector As New VectorComponent
            NewVector.GenerateFromStartPointEndPoint(BrabeRen, value)
            If Me.SweepAngle > 0 And NewVector.Direction < Me.StartAngle Then
                Me.EndAngle = NewVector.Direction + (2 * Math.PI)
            ElseIf Me.SweepAngle < 0 And NewVector.Direction > Me.StartAngle Then
                Me.EndAngle = NewVector.Direction - (2 * Math.PI)
            Else
                Me.EndAngle = NewVector.Direction
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the raw direction from BrabeRen with no turn adjustment, so SweepAngle can
    ''' change sign or size; FlipVertically and FlipHorizontally reset EndAngle right after calling
    ''' it.
    ''' </summary>
    Public Property StartPoint As PointD Implements IComponent.StartPoint
        Get
            Return New PointD(BrabeRen.X + (Math.Cos(StartAngle) * Radius), BrabeRen.Y + (Math.Sin(StartAngle) * Radius))
        End Get
        Set(value As PointD)
            Dim NewVector As New VectorComponent
            NewVector.GenerateFromStartPointEndPoint(BrabeRen, value)
            Me.StartAngle = NewVector.Direction
        End Set
    End Property

    Public ReadOnly Property ComponentType As ComponentTypes Implements IComponent.ComponentType
        Get
            Return ComponentTypes.Radius
        End Get
    End Property


    Public Property ComponentLocation As ComponentLocations Implements IComponent.ComponentLocation
        Get
            Return oComponentLocation
        End Get
        Set(ByVal value As ComponentLocations)
            oComponentLocation = value
        End Set
    End Property

    Public Property Color() As Color
        Get
            Return oColor
        End Get
        Set(ByVal value As Color)
            oColor = value
        End Set
    End Property

    ''' <summary>
    ''' Wraps the single DrawArc from GeneratePrime in an array.
    ''' </summary>
    Public Function GenerateGeneralPrimeList() As ADrawItems() Implements IComponent.GenerateGeneralPrimeList
        Return New ADrawItems() {GeneratePrime()}
    End Function


    ''' <summary>
    ''' The last RadiusSegment argument is the signed sweep, which the RadiusSegment constructor of
    ''' this class reads back when TreatEndAngleAsSweep is True.
    ''' </summary>
    Public Function GenerateSegment() As ParadigmPlus.ISegment Implements IComponent.GenerateSegment
        Return New RadiusSegment(Me.Radius, Me.BrabeRen.X, Me.BrabeRen.Y, Me.StartAngle, Me.SweepAngle)
    End Function


    ''' <summary>
    ''' Returns a copy with StartAngle and EndAngle exchanged, so it covers the same points with the
    ''' sweep negated and StartPoint and EndPoint swapped. Example: 0 to π/2 becomes π/2 to 0.
    ''' </summary>
    Public Function GenerateReverseLine() As RadiusComponent
        Dim NewRadiusComp As New RadiusComponent(Me)
        If Me.EndAngle < Me.StartAngle Then
            NewRadiusComp.StartAngle = Me.EndAngle
            NewRadiusComp.EndAngle = Me.StartAngle
        Else
            NewRadiusComp.StartAngle = Me.EndAngle
            NewRadiusComp.EndAngle = Me.StartAngle
        End If
        Return NewRadiusComp
    End Function


    ''' <summary>
    ''' Returns the complementary arc: it starts at the old end and sweeps the rest of the turn in
    ''' the same direction. Example: 0 to π/2 gives start π/2 and sweep 3π/2, so EndAngle 2π. A zero
    ''' sweep counts as positive and yields a full turn.
    ''' </summary>
    Public Function GenerateInverseLine() As RadiusComponent
        Dim NewRadiusComp As New RadiusComponent(Me)
        Dim tNewSweep As Double
        If NewRadiusComp.SweepAngle < 0 Then
            tNewSweep = (-2 * Math.PI) - NewRadiusComp.SweepAngle
        Else
            tNewSweep = (2 * Math.PI) - NewRadiusComp.SweepAngle
        End If

        ' StartAngle is replaced first so that the end angle is computed from the new start.
        NewRadiusComp.StartAngle = NewRadiusComp.EndAngle
        NewRadiusComp.EndAngle = NewRadiusComp.StartAngle + tNewSweep
        Return NewRadiusComp
    End Function


    ''' <summary>
    ''' Approximates the arc with FaceCount chords of equal angle, each starting where the previous
    ''' one ended; FaceCount 4 over a sweep of π, for example, steps π/4 per chord. FaceCount 0 runs
    ''' the loop zero times and returns an empty array, because Double division by zero does not
    ''' throw.
    ''' </summary>
    Public Function ConvertToPolyLine(ByVal FaceCount As Integer) As LineComponent()
        Dim LineList As New List(Of LineComponent)
        Dim Increment As Double = Me.SweepAngle / FaceCount
        Dim ShortenedLine As LineComponent
        For i As Integer = 0 To (FaceCount - 1)
            ShortenedLine = New LineComponent(New PointD(Me.BrabeRen.X + (Math.Cos(Me.StartAngle + (Increment * i)) * Me.Radius), Me.BrabeRen.Y + (Math.Sin(Me.StartAngle + (Increment * i)) * Me.Radius)),
                                              New PointD(Me.BrabeRen.X + (Math.Cos(Me.StartAngle + (Increment * (i + 1))) * Me.Radius), Me.BrabeRen.Y + (Math.Sin(Me.StartAngle + (Increment * (i + 1))) * Me.Radius)), False)
            LineList.Add(ShortenedLine)
        Next
        Return LineList.ToArray
    End Function

    ''' <summary>
    ''' Samples the arc through a fixed 64-chord polyline and gathers the points each chord reports.
    ''' </summary>
    Public Function GetAllPoints() As List(Of PointD) Implements IComponent.GetAllPoints
        Dim PointList As New List(Of PointD)
        For Each LineComp As LineComponent In Me.ConvertToPolyLine(64)
            PointList.AddRange(LineComp.GetAllPoints)
        Next
        Return PointList
    End Function

    ''' <summary>
    ''' Finds where this arc meets a line or another arc; any other component type yields an empty
    ''' list. Candidates are solved on the full line or circle, kept only when both components
    ''' accept them through IsPointOnLine, snapped to exact endpoints when they match by angle or
    ''' position, and de-duplicated.
    ''' </summary>
    Public Function GetIntersectionPoints(ByVal CompairComponent As IComponent) As List(Of PointD) Implements IComponent.GetIntersectionPoints
        Dim Results As New List(Of PointD)(2)
        Select Case CompairComponent.ComponentType
            Case ComponentTypes.Line
                Dim X1 As Double = CompairComponent.StartPoint.X
                Dim Y1 As Double = CompairComponent.StartPoint.Y
                Dim X2 As Double = CompairComponent.EndPoint.X
                Dim Y2 As Double = CompairComponent.EndPoint.Y
                Dim XC As Double = Me.BrabeRen.X
                Dim YC As Double = Me.BrabeRen.Y
                Dim R As Double = Me.Radius

                '(X2 - X1)²+(Y2-Y1)²=A
                '2((X2-X1)(X1-XC)+(Y2-Y1)(Y1-YC))=B
                'XC²+YC²+X1²+Y1²-2(XCX1+YCY1)-R²=C
                'test=B²-4AC
                'u1=(-B+sqrt(test))/(2A)
                'u2=(-B-sqrt(test))/(2A)

                Dim A As Double = Math.Pow((X2 - X1), 2) + Math.Pow((Y2 - Y1), 2)
                Dim B As Double = 2 * ((X2 - X1) * (X1 - XC) + (Y2 - Y1) * (Y1 - YC))
                Dim C As Double = Math.Pow(XC, 2) + Math.Pow(YC, 2) + Math.Pow(X1, 2) + Math.Pow(Y1, 2) - 2 * (XC * X1 + YC * Y1) - Math.Pow(R, 2)

                ' Example: a line from (−2,0) to (2,0) against center (0,0) and radius 1 gives A
                ' 16, B −16, C 3 and discriminant 64, so t is 0.75 and 0.25, the points (1,0) and
                ' (−1,0). The parameter t runs from 0 to 1 along the line, but range checking is
                ' left to IsPointOnLine.
                If (B * B - (4 * A * C)) > 0.001 Then
                    Dim SolutionPoint As PointD = PointD.Empty
                    Dim t As Double = (-B + Math.Sqrt(Math.Pow(B, 2) - (4 * A * C))) / (2 * A)
                    SolutionPoint = New PointD(X1 + (t * (X2 - X1)), Y1 + (t * (Y2 - Y1)))
                    If Me.IsPointOnLine(SolutionPoint) AndAlso
                       CompairComponent.IsPointOnLine(SolutionPoint) Then
                        Results.Add(SolutionPoint)
                    End If
                    t = (-B - Math.Sqrt(Math.Pow(B, 2) - (4 * A * C))) / (2 * A)
                    SolutionPoint = New PointD(X1 + (t * (X2 - X1)), Y1 + (t * (Y2 - Y1)))
                    If Me.IsPointOnLine(SolutionPoint) AndAlso
                       CompairComponent.IsPointOnLine(SolutionPoint) Then
                        Results.Add(SolutionPoint)
                    End If
                    ' When both roots land on the same point, as for a nearly tangent line, the
                    ' second copy is dropped before snapping.
                    If Results.Count = 2 AndAlso MathHelpers.PointsAreEqual(Results(0), Results(1)) Then Results.RemoveAt(1)
                Else
                    ' With a discriminant at or below 0.001 only the point nearest the center, t =
                    ' −B / 2A, is tried; when the line misses the circle that point fails the
                    ' radius check in IsPointOnLine, so nothing is added.
                    Dim SolutionPoint As PointD = PointD.Empty
                    Dim t As Double = (-B / (2 * A))
                    SolutionPoint = New PointD(X1 + (t * (X2 - X1)), Y1 + (t * (Y2 - Y1)))
                    If Me.IsPointOnLine(SolutionPoint) AndAlso
                       CompairComponent.IsPointOnLine(SolutionPoint) Then
                        Results.Add(SolutionPoint)
                    End If
                End If

                ' Each result is replaced by the exact StartPoint or EndPoint when its direction
                ' from the center matches that angle within 0.0001, or by the line's own end when
                ' PointsAreEqual says they match, so callers comparing endpoints get identical
                ' values. Directions within 0.0001 of 2π are set to 0 before the comparison.
                For n As Integer = 0 To Results.Count - 1
                    Dim PointVector As New VectorComponent
                    PointVector.GenerateFromStartPointEndPoint(Me.BrabeRen, Results(n))
                    Dim StartVector As New VectorComponent
                    StartVector.GenerateFromMagnitudeAndDirection(Me.Radius, Me.StartAngle)
                    Dim EndVector As New VectorComponent
                    EndVector.GenerateFromMagnitudeAndDirection(Me.Radius, Me.EndAngle)
                    If Math.Abs(PointVector.Direction - (2 * Math.PI)) < 0.0001 Then PointVector.Direction = 0
                    If Math.Abs(StartVector.Direction - (2 * Math.PI)) < 0.0001 Then StartVector.Direction = 0
                    If Math.Abs(EndVector.Direction - (2 * Math.PI)) < 0.0001 Then EndVector.Direction = 0
                    If Math.Abs(StartVector.AbsoluteDirection - PointVector.AbsoluteDirection) < 0.0001 Then
                        Results(n) = Me.StartPoint
                    ElseIf Math.Abs(EndVector.AbsoluteDirection - PointVector.AbsoluteDirection) < 0.0001 Then
                        Results(n) = Me.EndPoint
                    ElseIf MathHelpers.PointsAreEqual(CompairComponent.StartPoint, Results(n)) Then
                        Results(n) = CompairComponent.StartPoint
                    ElseIf MathHelpers.PointsAreEqual(CompairComponent.EndPoint, Results(n)) Then
                        Results(n) = CompairComponent.EndPoint
                    End If
                Next

                'Remove duplicate entries
                For n As Integer = 0 To Results.Count - 1
                    ' Drops any later point that PointsAreEqual matches with an earlier one.
                    For Counter As Integer = (n + 1) To Results.Count - 1
                        If MathHelpers.PointsAreEqual(Results(n), Results(Counter)) Then Results.RemoveAt(Counter)
                    Next
                Next

            ' Arc–arc case: the other component is cast to RadiusComponent because its
            ' ComponentType says Radius. It uses the standard two-circle construction:
            ' ChordDistance is the distance from this center to the midpoint of the common chord
            ' along the center line, and tb1 is half the chord length.
            Case ComponentTypes.Radius
                Dim oPoint1 As PointD = Me.BrabeRen
                Dim oPoint2 As PointD = CType(CompairComponent, RadiusComponent).BrabeRen
                Dim r1 As Double = Me.Radius
                Dim r2 As Double = CType(CompairComponent, RadiusComponent).Radius

                Dim xdif As Double = oPoint2.X - oPoint1.X
                Dim ydif As Double = oPoint2.Y - oPoint1.Y

                ' distance between the centers.
                Dim CenterDistance As Double = Math.Sqrt((ydif ^ 2) + (xdif ^ 2))

                ' no intersection
                ' circle 2 is contained in circle 1
                If (CenterDistance > r1 + r2 + 0.001) OrElse (CenterDistance < Math.Abs(r1 - r2) - 0.001) Then Exit Select

                ' Circles further apart than the radius sum, or with one inside the other, left
                ' the Select above with no points, each test with 0.001 of slack. Example: centers
                ' (0,0) and (8,0) with radii 5 and 5 give CenterDistance 8, ChordDistance (25 − 25
                ' + 64) / 16 = 4, chord midpoint (4,0), tb1 √(25 − 16) = 3, and candidates (4,3)
                ' and (4,−3).
                Dim ChordDistance As Double = ((r1 ^ 2) - (r2 ^ 2) + (CenterDistance ^ 2)) / (2 * CenterDistance)
                ' Circles touching from outside or inside, within 0.001, share one point, taken at
                ' the chord midpoint.
                If Math.Abs(CenterDistance - (r1 + r2)) < 0.001 OrElse Math.Abs(CenterDistance - Math.Abs(r1 - r2)) < 0.001 Then
                    Dim x As Double = oPoint1.X + xdif * ChordDistance / CenterDistance
                    Dim y As Double = oPoint1.Y + ydif * ChordDistance / CenterDistance

                    Dim tPoint As New PointD(x, y)
                    If Me.IsPointOnLine(tPoint) AndAlso
                        CompairComponent.IsPointOnLine(tPoint) Then
                        Results.Add(tPoint)
                    End If
                Else
                    Dim x3 As Double = oPoint1.X + xdif * ChordDistance / CenterDistance
                    Dim y3 As Double = oPoint1.Y + ydif * ChordDistance / CenterDistance

                    Dim tb1 As Double = (Math.Sqrt(((r1 ^ 2) - (ChordDistance ^ 2))))
                    Dim yDiff1 As Double = -1 * ydif * (tb1 / CenterDistance)
                    Dim xDiff1 As Double = xdif * (tb1 / CenterDistance)

                    Dim tPointA As New PointD(x3 + yDiff1, y3 + xDiff1)
                    Dim tPointB As New PointD(x3 - yDiff1, y3 - xDiff1)

                    If Me.IsPointOnLine(tPointA) AndAlso
                        CompairComponent.IsPointOnLine(tPointA) Then
                        Results.Add(tPointA)
                    End If
                    ' points of intersection.
                    If Me.IsPointOnLine(tPointB) AndAlso
                        CompairComponent.IsPointOnLine(tPointB) Then
                        Results.Add(tPointB)
                    End If
                End If

                ' Same snapping as the line case, tried in turn against this arc's start and end
                ' angles and then the other arc's start and end angles.
                For n As Integer = 0 To Results.Count - 1
                    Dim PointVector As New VectorComponent
                    PointVector.GenerateFromStartPointEndPoint(Me.BrabeRen, Results(n))
                    Dim StartVector As New VectorComponent
                    StartVector.GenerateFromMagnitudeAndDirection(Me.Radius, Me.StartAngle)
                    Dim EndVector As New VectorComponent
                    EndVector.GenerateFromMagnitudeAndDirection(Me.Radius, Me.EndAngle)

                    Dim StartVector2 As New VectorComponent
                    StartVector2.GenerateFromMagnitudeAndDirection(CType(CompairComponent, RadiusComponent).Radius, CType(CompairComponent, RadiusComponent).StartAngle)
                    Dim EndVector2 As New VectorComponent
                    EndVector2.GenerateFromMagnitudeAndDirection(CType(CompairComponent, RadiusComponent).Radius, CType(CompairComponent, RadiusComponent).EndAngle)
                    If Math.Abs(PointVector.Direction - (2 * Math.PI)) < 0.0001 Then PointVector.Direction = 0
                    If Math.Abs(StartVector.Direction - (2 * Math.PI)) < 0.0001 Then StartVector.Direction = 0
                    If Math.Abs(EndVector.Direction - (2 * Math.PI)) < 0.0001 Then EndVector.Direction = 0
                    If Math.Abs(StartVector2.Direction - (2 * Math.PI)) < 0.0001 Then StartVector2.Direction = 0
                    If Math.Abs(EndVector2.Direction - (2 * Math.PI)) < 0.0001 Then EndVector2.Direction = 0
                    If Math.Abs(StartVector.AbsoluteDirection - PointVector.AbsoluteDirection) < 0.0001 Then
                        Results(n) = Me.StartPoint
                    ElseIf Math.Abs(EndVector.AbsoluteDirection - PointVector.AbsoluteDirection) < 0.0001 Then
                        Results(n) = Me.EndPoint
                    ElseIf Math.Abs(StartVector2.AbsoluteDirection - PointVector.AbsoluteDirection) < 0.0001 Then
                        Results(n) = CompairComponent.StartPoint
                    ElseIf Math.Abs(EndVector2.AbsoluteDirection - PointVector.AbsoluteDirection) < 0.0001 Then
                        Results(n) = CompairComponent.EndPoint
                    End If
                Next

                'Remove duplicate entries
                For n As Integer = 0 To Results.Count - 1
                    For Counter As Integer = (n + 1) To Results.Count - 1
                        If MathHelpers.PointsAreEqual(Results(n), Results(Counter)) Then Results.RemoveAt(Counter)
                    Next
                Next

        End Select
        Return Results
    End Function


    ''' <summary>
    ''' Concatenates the intersections with each component in order, so a point shared by several
    ''' components appears once per component.
    ''' </summary>
    Public Function GetIntersectionPoints(ByVal CompairComponents() As IComponent) As List(Of PointD) Implements IComponent.GetIntersectionPoints
        Dim IntersectionList As New List(Of PointD)(2 * CompairComponents.Length)
        For Each tempComponent As IComponent In CompairComponents
            IntersectionList.AddRange(GetIntersectionPoints(tempComponent))
        Next
        Return IntersectionList
    End Function


    ''' <summary>
    ''' Accepts a point when its distance from the center is within 0.001 of Radius and its
    ''' direction lies inside the arc's angular range, with 0.0001 of slack. Non-hyperextended arcs
    ''' use a plain range check between start and end, ordered by the sweep sign; hyperextended
    ''' arcs, whose angles straddle 0 or 2π, accept a point on either side of the wrap.
    ''' </summary>
    Public Function IsPointOnLine(ByVal SourcePoint As PointD) As Boolean Implements IComponent.IsPointOnLine
        Dim TestVector As New VectorComponent
        Dim StartVector As New VectorComponent
        Dim EndVector As New VectorComponent
        TestVector.GenerateFromStartPointEndPoint(Me.BrabeRen, SourcePoint)
        StartVector.GenerateFromMagnitudeAndDirection(Me.Radius, Me.StartAngle)
        EndVector.GenerateFromMagnitudeAndDirection(Me.Radius, Me.EndAngle)

        If Math.Abs(Me.Radius - TestVector.Magnitude) < 0.001 Then
            'If the angle is essentialy zero - see if the end or start angle is at 360 degrees, if so, assume a full circle
            If TestVector.Direction < 0.0001 Then
                ' A point at direction 0 is treated as 2π when the arc starts or ends at 2π, and
                ' below a point at 2π is treated as 0 when the arc starts or ends at 0, so either
                ' form of that direction matches.
                If Math.Abs(StartVector.Direction - (2 * Math.PI)) < 0.0001 Or Math.Abs(EndVector.Direction - (2 * Math.PI)) < 0.0001 Then
                    TestVector.Direction = (2 * Math.PI)
                End If
                'If the angle is close to 360 degrees, see if the end or start angles are close to 0 degrees, if so, then assume full circle
            ElseIf Math.Abs(TestVector.Direction - (2 * Math.PI)) < 0.0001 AndAlso (StartVector.Direction < 0.0001 Or
             EndVector.Direction < 0.0001) Then
                TestVector.Direction = 0
            End If

            ' Positive hyperextended sweep: a point below the start's AbsoluteDirection is inside
            ' only if it is also below the end's AbsoluteDirection, the stretch after the wrap,
            ' and a point at or above the start is inside. The negative case mirrors this.
            If Me.IsHyperExtended = True Then
                If Me.SweepAngle > 0 Then
                    If TestVector.Direction < StartVector.AbsoluteDirection - 0.0001 Then
                        If TestVector.Direction < EndVector.AbsoluteDirection + 0.0001 Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        If TestVector.Direction > StartVector.AbsoluteDirection - 0.0001 Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
                Else
                    If TestVector.Direction > StartVector.AbsoluteDirection + 0.0001 Then
                        If TestVector.Direction > EndVector.AbsoluteDirection - 0.0001 Then
                            Return True
                        Else
                            Return False
                        End If
                    Else
                        If TestVector.Direction < StartVector.AbsoluteDirection + 0.0001 Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
                End If
            Else
                ' Here Direction, not AbsoluteDirection, of the start and end vectors bounds the
                ' range.
                If Me.SweepAngle > 0 Then
                    If TestVector.Direction >= StartVector.Direction - 0.0001 AndAlso
                        TestVector.Direction <= EndVector.Direction + 0.0001 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    If TestVector.Direction <= StartVector.Direction + 0.0001 AndAlso
                        TestVector.Direction >= EndVector.Direction - 0.0001 Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
            Return False
        End If
        Return False
    End Function

    ''' <summary>
    ''' Turns GetBounds into a RectangleF whose height is Bottom − Top, so when Top exceeds Bottom
    ''' the height is negative; top 1 and bottom 0.296, for example, give a height of −0.704. Values
    ''' narrow to Single.
    ''' </summary>
    Public Function GetRadiusBox() As RectangleF
        Dim OuterCircle As BoundsD = GetBounds()
        Return New RectangleF(OuterCircle.Left, OuterCircle.Top, OuterCircle.Right - OuterCircle.Left, -(OuterCircle.Top - OuterCircle.Bottom))
    End Function


    ''' <summary>
    ''' Each side is either the circle's extreme, when the arc passes the axis angle where that
    ''' extreme lies, or the outer of the two endpoints. Right uses the circle when the quadrant
    ''' list crosses BottomRight into TopRight, top for TopRight into TopLeft, left for TopLeft into
    ''' BottomLeft, bottom for BottomLeft into BottomRight; Y grows upward. Example: center (0,0),
    ''' radius 1, angles 0.3 to 2.0 give top 1, right 0.955, left −0.416, bottom 0.296.
    ''' </summary>
    Public Function GetBounds() As BoundsD
        Dim tLeft As Double
        Dim tRight As Double
        Dim tTop As Double
        Dim tBottom As Double

        Select Case GetRadiusLineOrientation()
            Case RadiusComponentOrientations.FullCircle, RadiusComponentOrientations.RightHalfCircle, RadiusComponentOrientations.TL_BL_BR_TR_QuadrantSegment, RadiusComponentOrientations.BL_BR_TR_QuadrantSegment, RadiusComponentOrientations.BR_TR_QuadrantSegment, RadiusComponentOrientations.BR_TR_TL_QuadrantSegment, RadiusComponentOrientations.BR_TR_TL_BL_QuadrantSegment, RadiusComponentOrientations.BL_BR_TR_TL_QuadrantSegment
                tRight = Me.BrabeRen.X + Me.Radius
            Case Else
                If StartPoint.X > EndPoint.X Then tRight = StartPoint.X Else tRight = EndPoint.X
        End Select

        Select Case GetRadiusLineOrientation()
            Case RadiusComponentOrientations.FullCircle, RadiusComponentOrientations.LeftHalfCircle, RadiusComponentOrientations.TR_TL_BL_QuadrantSegment, RadiusComponentOrientations.TR_TL_BL_BR_QuadrantSegment, RadiusComponentOrientations.TL_BL_QuadrantSegment, RadiusComponentOrientations.TL_BL_BR_QuadrantSegment, RadiusComponentOrientations.TL_BL_BR_TR_QuadrantSegment, RadiusComponentOrientations.BR_TR_TL_BL_QuadrantSegment
                tLeft = Me.BrabeRen.X - Me.Radius
            Case Else
                If StartPoint.X < EndPoint.X Then tLeft = StartPoint.X Else tLeft = EndPoint.X
        End Select

        Select Case GetRadiusLineOrientation()
            Case RadiusComponentOrientations.FullCircle, RadiusComponentOrientations.TopHalfCircle, RadiusComponentOrientations.TR_TL_QuadrantSegment, RadiusComponentOrientations.TR_TL_BL_QuadrantSegment, RadiusComponentOrientations.TR_TL_BL_BR_QuadrantSegment, RadiusComponentOrientations.BL_BR_TR_TL_QuadrantSegment, RadiusComponentOrientations.BR_TR_TL_QuadrantSegment, RadiusComponentOrientations.BR_TR_TL_BL_QuadrantSegment
                tTop = Me.BrabeRen.Y + Me.Radius
            Case Else
                If StartPoint.Y > EndPoint.Y Then tTop = StartPoint.Y Else tTop = EndPoint.Y
        End Select

        Select Case GetRadiusLineOrientation()
            Case RadiusComponentOrientations.FullCircle, RadiusComponentOrientations.BottomHalfCircle, RadiusComponentOrientations.TR_TL_BL_BR_QuadrantSegment, RadiusComponentOrientations.TL_BL_BR_QuadrantSegment, RadiusComponentOrientations.TL_BL_BR_TR_QuadrantSegment, RadiusComponentOrientations.BL_BR_QuadrantSegment, RadiusComponentOrientations.BL_BR_TR_QuadrantSegment, RadiusComponentOrientations.BL_BR_TR_TL_QuadrantSegment
                tBottom = Me.BrabeRen.Y - Me.Radius
            Case Else
                If StartPoint.Y < EndPoint.Y Then tBottom = StartPoint.Y Else tBottom = EndPoint.Y
        End Select
        Return New BoundsD(tLeft, tRight, tTop, tBottom)
    End Function


    ''' <summary>
    ''' True when the two angles lie on opposite sides of 0 or of 2π, the case where IsPointOnLine
    ''' and the drag updates switch to wrap-aware logic; And binds tighter than Or here. Example:
    ''' −0.5 to 0.5 is true, 1.0 to 2.0 is false, and 6.0 to 6.5 is true.
    ''' </summary>
    ReadOnly Property IsHyperExtended() As Boolean
        Get
            If StartAngle >= 0 And EndAngle < 0 Or
               StartAngle >= (2 * Math.PI) And EndAngle < (2 * Math.PI) Then
                'The start angle is essentially straight, and in either the positive or negative direction. Return True
                Return True
            ElseIf StartAngle <= (2 * Math.PI) And EndAngle > (2 * Math.PI) Or
                   StartAngle < 0 And EndAngle >= 0 Then
                'The end angle is essentialy hyperextended. Retirn True
                Return True
            Else
                Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' Uses FlipMatrix False, so the sweep keeps its sign.
    ''' </summary>
    Public Function GetTransformedComponent(ByVal ConversionMatrix As Matrix) As IComponent Implements IComponent.GetTransformedComponent
        Return GetTransformedComponent(ConversionMatrix, False)
    End Function


    ''' <summary>
    ''' Maps the arc through a GDI+ Matrix by transforming the center, both ends and the midpoint.
    ''' The new radius is the distance from the transformed center to the transformed midpoint, the
    ''' start angle is read from the transformed start, and the end is that start plus the original
    ''' sweep, or minus it when FlipMatrix is True. Points pass through PointF, so coordinates
    ''' narrow to Single.
    ''' </summary>
    Public Function GetTransformedComponent(ByVal ConversionMatrix As Matrix, ByVal FlipMatrix As Boolean) As IComponent Implements IComponent.GetTransformedComponent
        Dim NewComponent As New RadiusComponent(Me)
        Dim PointArray() As PointF = {New PointF(BrabeRen.X, BrabeRen.Y), New PointF(StartPoint.X, StartPoint.Y),
                                      New PointF(EndPoint.X, EndPoint.Y), New PointF(MidPoint.X, MidPoint.Y)}
        Dim StartVector As New VectorComponent
        Dim EndVector As New VectorComponent
        Dim tNewStartAngle As Double = Double.NaN
        Dim tNewEndAngle As Double = Double.NaN
        ' TransformPoints rewrites the array in place: index 0 is the center, 1 the start, 2 the
        ' end and 3 the midpoint.
        ConversionMatrix.TransformPoints(PointArray)

        NewComponent.BrabeRen = New PointD(PointArray(0))
        ' Radius is measured to the transformed midpoint rather than to either end.
        NewComponent.Radius = MathHelpers.GetDistanceBetweenPoints(New PointD(PointArray(0)), New PointD(PointArray(3)))

        StartVector.GenerateFromStartPointEndPoint(NewComponent.BrabeRen, New PointD(PointArray(1)))
        EndVector.GenerateFromStartPointEndPoint(NewComponent.BrabeRen, New PointD(PointArray(2)))

        tNewStartAngle = StartVector.Direction
        tNewEndAngle = EndVector.Direction
        ' When the original arc starts or ends at 2π and the new start direction comes out as 0,
        ' the start is lifted to 2π.
        If Math.Abs(StartAngle - (2 * Math.PI)) < 0.0001 Or Math.Abs(EndAngle - (2 * Math.PI)) < 0.0001 Then
            If Math.Abs(tNewStartAngle) < 0.0001 Then
                tNewStartAngle = 2 * Math.PI
            ElseIf Math.Abs(tNewEndAngle) < 0.0001 Then
                tNewEndAngle = 2 * Math.PI
            End If
        End If

        NewComponent.StartAngle = tNewStartAngle
        If FlipMatrix = True Then
            NewComponent.EndAngle = tNewStartAngle - Me.SweepAngle
        Else
            NewComponent.EndAngle = tNewStartAngle + Me.SweepAngle
        End If

        Return NewComponent
    End Function

    ''' <summary>
    ''' Rebuilds the transformed arc from three transformed points with
    ''' CalculateFromStartPointEndPointMidPoint, which turns negative sweeps positive; for a
    ''' negative original sweep the ends are passed swapped and the result reversed. If the sweep
    ''' sign still differs from the original, the complement is taken and then reversed, which keeps
    ''' the same end points with the opposite sign.
    ''' </summary>
    Public Function GetTransformedComponentUsingMidpointCalculation(ByVal ConversionMatrix As Matrix) As IComponent
        Dim NewComponent As New RadiusComponent(Me)
        Dim PointArray() As PointF = {New PointF(BrabeRen.X, BrabeRen.Y), New PointF(StartPoint.X, StartPoint.Y),
                                      New PointF(EndPoint.X, EndPoint.Y), New PointF(MidPoint.X, MidPoint.Y)}
        ConversionMatrix.TransformPoints(PointArray)
        If NewComponent.SweepAngle > 0 Then
            NewComponent.CalculateFromStartPointEndPointMidPoint(New PointD(PointArray(1)), New PointD(PointArray(2)), New PointD(PointArray(3)))
        Else
            NewComponent.CalculateFromStartPointEndPointMidPoint(New PointD(PointArray(2)), New PointD(PointArray(1)), New PointD(PointArray(3)))
            NewComponent = NewComponent.GenerateReverseLine()
        End If
        If (NewComponent.SweepAngle > 0) <> (SweepAngle > 0) Then
            NewComponent = NewComponent.GenerateInverseLine.GenerateReverseLine
        End If
        Return NewComponent
    End Function

    ''' <summary>
    ''' Rebuilds the arc from the transformed end points alone. The sweep size comes from the
    ''' untransformed start and end directions, and the radius from the chord as R = (chord / 2) /
    ''' sin(sweep / 2), so a chord of 2 with sweep π/2 gives about 1.414. The center goes one radius
    ''' from the new start, opposite the original start direction, so for a matrix that only
    ''' translates or scales uniformly this reproduces the transformed arc.
    ''' </summary>
    Public Function GetTransformedComponentUsingStartEndAngleCalculation(ByVal ConversionMatrix As Matrix) _
    As IComponent
        Dim NewComponent As New RadiusComponent(Me)
        Dim PointArray() As PointF = {New PointF(BrabeRen.X, BrabeRen.Y), New PointF(StartPoint.X, StartPoint.Y),
                                      New PointF(EndPoint.X, EndPoint.Y), New PointF(MidPoint.X, MidPoint.Y)}
        ConversionMatrix.TransformPoints(PointArray)
        Dim CompLine As New LineComponent(New PointD(PointArray(1)), New PointD(PointArray(2)), False)

        Dim StartVector As New VectorComponent
        StartVector.GenerateFromMagnitudeAndDirection(Me.Radius, Me.StartAngle)
        Dim EndVector As New VectorComponent
        EndVector.GenerateFromMagnitudeAndDirection(Me.Radius, Me.EndAngle)

        'Calculate center of new arc
        Dim SweepAngle As Double = Math.Abs(EndVector.Direction - StartVector.Direction)
        ' The local SweepAngle declared above shadows the property of the same name for the rest
        ' of this method.
        Dim CenterVector As New VectorComponent
        CenterVector.GenerateFromMagnitudeAndDirection((CompLine.Length / 2) / Math.Sin(SweepAngle / 2), StartVector.Direction + Math.PI)
        NewComponent.BrabeRen = CenterVector.GetDestinationPoint(CompLine.StartPoint)
        StartVector.GenerateFromStartPointEndPoint(NewComponent.BrabeRen, CompLine.StartPoint)
        EndVector.GenerateFromStartPointEndPoint(NewComponent.BrabeRen, CompLine.EndPoint)
        NewComponent.Radius = CenterVector.Magnitude
        NewComponent.StartAngle = StartVector.Direction
        NewComponent.EndAngle = EndVector.Direction
        Return NewComponent
    End Function

    ''' <summary>
    ''' Returns a line of length Magnitude from the arc's midpoint along the radius: toward the
    ''' center (MidAngle + π) for a positive sweep, away from it otherwise.
    ''' </summary>
    Public Function GetPerpendicularNormalComponent(ByVal Magnitude As Double, ByVal Offset As Double) As LineComponent Implements IComponent.GetPerpendicularNormalComponent
        If Me.SweepAngle > 0 Then
            Dim VectorComp As New VectorComponent
            VectorComp.GenerateFromMagnitudeAndDirection(Magnitude, Me.MidAngle + Math.PI)
            Return New LineComponent(Me.MidPoint, VectorComp.GetDestinationPoint(Me.MidPoint), False)
        Else
            Dim VectorComp As New VectorComponent
            VectorComp.GenerateFromMagnitudeAndDirection(Magnitude, Me.MidAngle)
            Return New LineComponent(Me.MidPoint, VectorComp.GetDestinationPoint(Me.MidPoint), False)
        End If
    End Function
    ''' <summary>
    ''' Writes an SVG/XAML path: a move to StartPoint and one elliptical arc with equal radii,
    ''' rotation 0, then the large-arc and sweep flags; Y is negated and numbers use three decimals
    ''' in invariant culture. Large-arc is 1 when |sweep| mod 2π is at least π, and the sweep flag
    ''' is 1 for a positive SweepAngle. Example: a sweep of 3π/2 gives flags 1 1, and a sweep of
    ''' −π/4 gives 0 0.
    ''' </summary>
    Public Function GetXAMLPathString() As String Implements IComponent.GetXAMLPathString
        Dim PathString As String = ""
        Dim SweepCount As Double = Math.Abs(SweepAngle) Mod (2 * Math.PI)
        If SweepCount >= Math.PI Then
            'If we have a sweep of greater then 180 degrees, be sure to make the correct call
            'We will pass tration through here under the assumption that at least something has been found after fixing compseg orientations
            If SweepAngle > 0 Then
                PathString = "M " & StartPoint.X.ToString("F3", Globalization.CultureInfo.InvariantCulture) & "," & (StartPoint.Y * -1).ToString("F3",
                    Globalization.CultureInfo.InvariantCulture) & " A " & Radius.ToString("F3", Globalization.CultureInfo.InvariantCulture) & " " &
                    Radius.ToString("F3", Globalization.CultureInfo.InvariantCulture) & " 0.0 " & "1 1 " & EndPoint.X.ToString("F3", Globalization.CultureInfo.InvariantCulture) & " " &
                    (EndPoint.Y * -1).ToString("F3", Globalization.CultureInfo.InvariantCulture) & " "
            Else
                PathString = "M " & StartPoint.X.ToString("F3", Globalization.CultureInfo.InvariantCulture) & "," & (StartPoint.Y * -1).ToString("F3",
                    Globalization.CultureInfo.InvariantCulture) & " A " & Radius.ToString("F3", Globalization.CultureInfo.InvariantCulture) & " " &
                    Radius.ToString("F3", Globalization.CultureInfo.InvariantCulture) & " 0.0 " & "1 0 " & EndPoint.X.ToString("F3", Globalization.CultureInfo.InvariantCulture) & " " &
                    (EndPoint.Y * -1).ToString("F3", Globalization.CultureInfo.InvariantCulture) & " "
            End If
        Else
            'Otherwise, pass flow through here, again under the assumption that at least something was found after fixing compseg orientations
            If SweepAngle > 0 Then
                PathString = "M " & StartPoint.X.ToString("F3", Globalization.CultureInfo.InvariantCulture) & "," & (StartPoint.Y * -1).ToString("F3",
                    Globalization.CultureInfo.InvariantCulture) & " A " & Radius.ToString("F3", Globalization.CultureInfo.InvariantCulture) & " " &
                    Radius.ToString("F3", Globalization.CultureInfo.InvariantCulture) & " 0.0 " & "0 1 " & EndPoint.X.ToString("F3", Globalization.CultureInfo.InvariantCulture) & " " &
                    (EndPoint.Y * -1).ToString("F3", Globalization.CultureInfo.InvariantCulture) & " "
            Else
                PathString = "M " & StartPoint.X.ToString("F3", Globalization.CultureInfo.InvariantCulture) & "," & (StartPoint.Y * -1).ToString("F3",
                    Globalization.CultureInfo.InvariantCulture) & " A " & Radius.ToString("F3", Globalization.CultureInfo.InvariantCulture) & " " &
                    Radius.ToString("F3", Globalization.CultureInfo.InvariantCulture) & " 0.0 " & "0 0 " & EndPoint.X.ToString("F3", Globalization.CultureInfo.InvariantCulture) & " " &
                    (EndPoint.Y * -1).ToString("F3", Globalization.CultureInfo.InvariantCulture) & " "
            End If
        End If
        Return PathString
    End Function

    ''' <summary>
    ''' Emits a DXF ARC entity as group-code and value line pairs: 0 ARC, 8 layer, 62 color number
    ''' from MyUtility.Color2ACI, 10 and 20 center X and Y, 40 radius, then 50 and 51 start and end
    ''' angles in degrees. DXF arcs run counter-clockwise from code 50 to 51, so the smaller angle
    ''' is written first and a negative-sweep arc is written with its ends exchanged.
    ''' </summary>
    Public Function GetDXFPathString(ByVal LayerName As String) As String Implements IComponent.GetDXFPathString
        Dim TempColor As String = MyUtility.Color2ACI(Color)
        Dim PathString As String = "  0" & vbNewLine & "ARC" & vbNewLine & "  8" & vbNewLine & LayerName & vbNewLine & " 62" & vbNewLine & TempColor & vbNewLine
        PathString &= " 10" & vbNewLine & BrabeRen.X.ToString(Globalization.CultureInfo.InvariantCulture) & vbNewLine & " 20" & vbNewLine & BrabeRen.Y.ToString(Globalization.CultureInfo.InvariantCulture)
        PathString &= vbNewLine & " 40" & vbNewLine & Radius.ToString(Globalization.CultureInfo.InvariantCulture) & vbNewLine & " 50" & vbNewLine
        If StartAngle > EndAngle Then
            PathString &= PrimeHelper.ConvertRadiansToDegrees(EndAngle).ToString(Globalization.CultureInfo.InvariantCulture)
            PathString &= vbNewLine & " 51" & vbNewLine
            PathString &= PrimeHelper.ConvertRadiansToDegrees(StartAngle).ToString(Globalization.CultureInfo.InvariantCulture)
            PathString &= vbNewLine
        Else
            PathString &= PrimeHelper.ConvertRadiansToDegrees(StartAngle).ToString(Globalization.CultureInfo.InvariantCulture)
            PathString &= vbNewLine & " 51" & vbNewLine
            PathString &= PrimeHelper.ConvertRadiansToDegrees(EndAngle).ToString(Globalization.CultureInfo.InvariantCulture)
            PathString &= vbNewLine
        End If
        Return PathString
    End Function
    ''' <summary>
    ''' Moves the start to SourcePoint while EndPoint stays fixed, recomputing through
    ''' CalculateFromStartPointEndPointRadius. A radius less than 0.001 above half the new chord is
    ''' replaced by half the chord, giving a semicircle instead of NaN from Math.Acos; radius 1 with
    ''' a chord of 3, for example, becomes 1.5. For a negative sweep the points go in the other
    ''' order and the result is reversed, since that calculation leaves the sweep non-negative.
    ''' </summary>
    Public Sub SetStartPoint(ByVal SourcePoint As PointD)
        Dim NewRadius As Double = Radius
        If NewRadius < MathHelpers.GetDistanceBetweenPoints(SourcePoint, EndPoint) / 2 + 0.001 Then
            NewRadius = MathHelpers.GetDistanceBetweenPoints(SourcePoint, EndPoint) / 2
        End If
        If SweepAngle > 0 Then
            Me.CalculateFromStartPointEndPointRadius(SourcePoint, EndPoint, NewRadius)
        Else
            Me.CalculateFromStartPointEndPointRadius(EndPoint, SourcePoint, NewRadius)
            Me.Copy(Me.GenerateReverseLine)
        End If
    End Sub
    ''' <summary>
    ''' Mirror of SetStartPoint: StartPoint stays fixed and SourcePoint becomes the new end.
    ''' </summary>
    Public Sub SetEndPoint(ByVal SourcePoint As PointD)
        Dim NewRadius As Double = Radius
        If NewRadius < MathHelpers.GetDistanceBetweenPoints(SourcePoint, StartPoint) / 2 + 0.001 Then
            NewRadius = MathHelpers.GetDistanceBetweenPoints(SourcePoint, StartPoint) / 2
        End If
        If SweepAngle > 0 Then
            Me.CalculateFromStartPointEndPointRadius(StartPoint, SourcePoint, NewRadius)
        Else
            Me.CalculateFromStartPointEndPointRadius(SourcePoint, StartPoint, NewRadius)
            Me.Copy(Me.GenerateReverseLine)
        End If
    End Sub
    ''' <summary>
    ''' Copies ID and ComponentLocation from any component, then geometry, color and drawing
    ''' defaults only when the source reports ComponentTypes.Radius, returning True; for any other
    ''' type the function ends without a Return and yields False.
    ''' </summary>
    Public Function Copy(ByVal SourceComponent As IComponent) As Boolean Implements IComponent.Copy
        Me.ID = SourceComponent.ID
        Me.ComponentLocation = SourceComponent.ComponentLocation
        If SourceComponent.ComponentType = ComponentTypes.Radius Then
            Dim SourceRadComp As RadiusComponent = CType(SourceComponent, RadiusComponent)
            DefaultPrimeLineWidth = SourceRadComp.DefaultPrimeLineWidth
            DefaultPrimeLineStyle = SourceRadComp.DefaultPrimeLineStyle
            BrabeRen = SourceRadComp.BrabeRen
            Radius = SourceRadComp.Radius
            StartAngle = SourceRadComp.StartAngle
            EndAngle = SourceRadComp.EndAngle
            Color = SourceRadComp.Color
            KeepColorWhenSelected = SourceRadComp.KeepColorWhenSelected
            Return True
        End If
    End Function
#Region "Drag Point Updates"
    ''' <summary>
    ''' Drag handler for the start grip: EndAngle stays fixed and StartAngle becomes the direction
    ''' from the center to NewPoint, shifted by whole turns so the sweep keeps its sign when the
    ''' grip passes the end. New1 and New2 count, in turns, the gap between each end's
    ''' AbsoluteDirection and Direction, plus one when a direction sits within 0.0001 of 2π; the
    ''' hyperextended branch subtracts the end's count and the plain branch adds the start's.
    ''' </summary>
    Public Function UpdateStartPoint(ByVal NewPoint As PointD) As Boolean Implements IComponent.UpdateStartPoint
        Dim HoleSweep As Double = Me.SweepAngle
        Dim HoleVector As New VectorComponent
        HoleVector.GenerateFromStartPointEndPoint(Me.BrabeRen, NewPoint)
        Dim tempVector1 As New VectorComponent
        tempVector1.GenerateFromMagnitudeAndDirection(Me.Radius, Me.StartAngle)
        Dim tempVector2 As New VectorComponent
        tempVector2.GenerateFromMagnitudeAndDirection(Me.Radius, Me.EndAngle)
        Dim New1 As Double = (tempVector1.AbsoluteDirection - tempVector1.Direction) / (2 * Math.PI)
        Dim New2 As Double = (tempVector2.AbsoluteDirection - tempVector2.Direction) / (2 * Math.PI)

        If Math.Abs(tempVector1.Direction - (2 * Math.PI)) < 0.0001 Then New1 += 1
        If Math.Abs(tempVector2.Direction - (2 * Math.PI)) < 0.0001 Then New2 += 1

        If Me.IsHyperExtended = True Then
            If Me.SweepAngle > 0 Then
                If HoleVector.AbsoluteDirection < tempVector2.AbsoluteDirection + 0.0001 Then
                    Me.StartAngle = HoleVector.AbsoluteDirection - ((2 * Math.PI) * New2)
                Else
                    Me.StartAngle = HoleVector.AbsoluteDirection - (2 * Math.PI) - ((2 * Math.PI) * New2)
                End If
            Else
                If HoleVector.AbsoluteDirection > tempVector2.AbsoluteDirection - 0.0001 Then
                    Me.StartAngle = HoleVector.AbsoluteDirection - ((2 * Math.PI) * New2)
                Else
                    Me.StartAngle = HoleVector.AbsoluteDirection + (2 * Math.PI) - ((2 * Math.PI) * New2)
                End If
            End If
        Else
            ' Example for a plain positive arc with New1 0 and the end's AbsoluteDirection 2.0: a
            ' grip at AbsoluteDirection 1.5 sets StartAngle to 1.5, while one at 3.0 sets 3.0 − 2π
            ' ≈ −3.283, a sweep of about 5.283 that still runs positive.
            If Me.SweepAngle > 0 Then
                If HoleVector.AbsoluteDirection < tempVector2.AbsoluteDirection + 0.0001 Then
                    Me.StartAngle = HoleVector.AbsoluteDirection + ((2 * Math.PI) * New1)
                Else
                    Me.StartAngle = HoleVector.AbsoluteDirection - (2 * Math.PI) + ((2 * Math.PI) * New1)
                End If
            Else
                If HoleVector.AbsoluteDirection > tempVector2.AbsoluteDirection - 0.0001 Then
                    Me.StartAngle = HoleVector.AbsoluteDirection + ((2 * Math.PI) * New1)
                Else
                    Me.StartAngle = HoleVector.AbsoluteDirection + (2 * Math.PI) + ((2 * Math.PI) * New1)
                End If
            End If
        End If

        'due to floating windows error, there might be a tiny difference here between these two values.do this check to make sure that the
        'start and end angles are pointing the same direction
        If ((Me.StartAngle < -0.0001) AndAlso (Me.EndAngle < -0.0001)) _
        Or ((Me.StartAngle > Math.PI * 2 + 0.0001) AndAlso (Me.EndAngle > Math.PI * 2 + 0.0001)) Then
            Dim GoodToGoVector As New VectorComponent
            GoodToGoVector.GenerateFromMagnitudeAndDirection(Me.Radius, Me.StartAngle)
            Me.StartAngle = GoodToGoVector.AbsoluteDirection
            GoodToGoVector.GenerateFromMagnitudeAndDirection(Me.Radius, Me.EndAngle)
            Me.EndAngle = GoodToGoVector.AbsoluteDirection
        End If

        ' Returns True on every path that does not throw.
        Return True
    End Function
    ''' <summary>
    ''' Drag handler for the end grip, the counterpart of UpdateStartPoint: StartAngle stays fixed
    ''' and EndAngle follows NewPont, moved by whole turns so the sweep's sign holds; here the
    ''' hyperextended branch subtracts the start's turn count New1 and the plain branch adds the
    ''' end's count New2.
    ''' </summary>
    Public Function UpdateEndPoint(ByVal NewPont As PointD) As Boolean Implements IComponent.UpdateEndPoint
        Dim HoleSweep As Double = Me.SweepAngle
        Dim HoleVector As New VectorComponent
        HoleVector.GenerateFromStartPointEndPoint(Me.BrabeRen, NewPont)
        Dim tempVector1 As New VectorComponent
        tempVector1.GenerateFromMagnitudeAndDirection(Me.Radius, Me.StartAngle)
        Dim tempVector2 As New VectorComponent
        tempVector2.GenerateFromMagnitudeAndDirection(Me.Radius, Me.EndAngle)
        Dim New1 As Double = (tempVector1.AbsoluteDirection - tempVector1.Direction) / (2 * Math.PI)
        Dim New2 As Double = (tempVector2.AbsoluteDirection - tempVector2.Direction) / (2 * Math.PI)
        If Math.Abs(tempVector1.Direction - (2 * Math.PI)) < 0.0001 Then New1 += 1
        If Math.Abs(tempVector2.Direction - (2 * Math.PI)) < 0.0001 Then New2 += 1

        If Me.IsHyperExtended = True Then
            If Me.SweepAngle > 0 Then
                If HoleVector.AbsoluteDirection > tempVector1.AbsoluteDirection - 0.0001 Then
                    Me.EndAngle = HoleVector.AbsoluteDirection - ((2 * Math.PI) * New1)
                Else
                    Me.EndAngle = HoleVector.AbsoluteDirection + (2 * Math.PI) - ((2 * Math.PI) * New1)
                End If
            Else
                If HoleVector.AbsoluteDirection < tempVector1.AbsoluteDirection + 0.0001 Then
                    Me.EndAngle = HoleVector.AbsoluteDirection - ((2 * Math.PI) * New1)
                Else
                    Me.EndAngle = HoleVector.AbsoluteDirection - (2 * Math.PI) - ((2 * Math.PI) * New1)
                End If
            End If
        Else
            If Me.SweepAngle > 0 Then
                ' Example for a plain positive arc with the start's AbsoluteDirection 1.0 and New2
                ' 0: a grip at 2.5 sets EndAngle 2.5, and one at 0.5 sets 0.5 + 2π ≈ 6.783,
                ' keeping the sweep positive at about 5.783.
                If HoleVector.AbsoluteDirection > tempVector1.AbsoluteDirection - 0.0001 Then
                    Me.EndAngle = HoleVector.AbsoluteDirection + ((2 * Math.PI) * New2)
                Else
                    Me.EndAngle = HoleVector.AbsoluteDirection + (2 * Math.PI) + ((2 * Math.PI) * New2)
                End If
            Else
                If HoleVector.AbsoluteDirection < tempVector1.AbsoluteDirection + 0.0001 Then
                    Me.EndAngle = HoleVector.AbsoluteDirection + ((2 * Math.PI) * New2)
                Else
                    Me.EndAngle = HoleVector.AbsoluteDirection - (2 * Math.PI) + ((2 * Math.PI) * New2)
                End If
            End If
        End If

        'due to floating windows error, there might be a tiny difference here between these two values.do this check to make sure that the
        'start and end angles are pointing the same direction
        If ((Me.StartAngle < -0.0001) AndAlso (Me.EndAngle < -0.0001)) _
        Or ((Me.StartAngle > Math.PI * 2 + 0.0001) AndAlso (Me.EndAngle > Math.PI * 2 + 0.0001)) Then
            Dim GoodToGoVector As New VectorComponent
            GoodToGoVector.GenerateFromMagnitudeAndDirection(Me.Radius, Me.StartAngle)
            Me.StartAngle = GoodToGoVector.AbsoluteDirection
            GoodToGoVector.GenerateFromMagnitudeAndDirection(Me.Radius, Me.EndAngle)
            Me.EndAngle = GoodToGoVector.AbsoluteDirection
        End If

        Return True
    End Function
#End Region


    ''' <summary>
    ''' Tests whether SourceLine touches the circle at one point, using the same quadratic as
    ''' GetIntersectionPoints. A discriminant within 0.001 of zero returns True at once, without
    ''' checking that the touching point lies on the segment or the arc. Otherwise both roots are
    ''' checked with IsPointOnLine on each component, and the line counts as tangent only when two
    ''' points are found whose sweep distances from the start differ by under 0.001.
    ''' </summary>
    Public Function IsLineTangent(ByVal SourceLine As LineComponent) As Boolean
        Dim X1 As Double = SourceLine.StartPoint.X
        Dim Y1 As Double = SourceLine.StartPoint.Y
        Dim X2 As Double = SourceLine.EndPoint.X
        Dim Y2 As Double = SourceLine.EndPoint.Y
        Dim XC As Double = Me.BrabeRen.X
        Dim YC As Double = Me.BrabeRen.Y
        Dim R As Double = Me.Radius

        '(X2 - X1)²+(Y2-Y1)²=A
        '2((X2-X1)(X1-XC)+(Y2-Y1)(Y1-YC))=B
        'XC²+YC²+X1²+Y1²-2(XCX1+YCY1)-R²=C
        'test=B²-4AC
        'u1=(-B+sqrt(test))/(2A)
        'u2=(-B-sqrt(test))/(2A)

        Dim A As Double = Math.Pow((X2 - X1), 2) + Math.Pow((Y2 - Y1), 2)
        Dim B As Double = 2 * ((X2 - X1) * (X1 - XC) + (Y2 - Y1) * (Y1 - YC))
        Dim C As Double = Math.Pow(XC, 2) + Math.Pow(YC, 2) + Math.Pow(X1, 2) + Math.Pow(Y1, 2) - 2 * (XC * X1 + YC * Y1) - Math.Pow(R, 2)

        If Math.Abs(B * B - (4 * A * C)) < 0.001 Then
            'Only one answer
            Return True
        Else
            Dim Results As New List(Of PointD)
            Dim SolutionPoint As PointD = PointD.Empty
            ' A negative discriminant makes Math.Sqrt return NaN, so both candidates fail
            ' IsPointOnLine and the result is False.
            Dim t As Double = (-B + Math.Sqrt(Math.Pow(B, 2) - (4 * A * C))) / (2 * A)
            SolutionPoint = New PointD(X1 + (t * (X2 - X1)), Y1 + (t * (Y2 - Y1)))
            If Me.IsPointOnLine(SolutionPoint) AndAlso SourceLine.IsPointOnLine(SolutionPoint) Then
                Results.Add(SolutionPoint)
            End If
            t = (-B - Math.Sqrt(Math.Pow(B, 2) - (4 * A * C))) / (2 * A)
            SolutionPoint = New PointD(X1 + (t * (X2 - X1)), Y1 + (t * (Y2 - Y1)))
            If Me.IsPointOnLine(SolutionPoint) AndAlso SourceLine.IsPointOnLine(SolutionPoint) Then
                Results.Add(SolutionPoint)
            End If

            If Results.Count = 2 AndAlso _
            Math.Abs(DrawingHelpers.GetSweepDistanceFromStart(Me, Results(0)) - DrawingHelpers.GetSweepDistanceFromStart(Me, Results(1))) < 0.001 Then Return True
            Return False
        End If
    End Function
    ''' <summary>
    ''' Writes the center, radius, angles, location and color as child elements of a RadiusComponent
    ''' element, each holding its value in a Value attribute. Doubles use invariant culture, the
    ''' point goes through DrawingHelpers.PointDToString, ComponentLocation is written as its
    ''' integer and Color as its ARGB integer. The backing fields are written directly; ID,
    ''' KeepColorWhenSelected and the prime width and style are not included.
    ''' </summary>
    Public Overrides Function GetSerialization(ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean) As String Implements IComponent.GetSerialization
        'Setup the xml document
        Dim sb As New System.Text.StringBuilder
        Dim InfoSerial As XmlWriter = XmlWriter.Create(sb, XmlSettingHelper.GetSettings)
        With InfoSerial
            .WriteStartElement("RadiusComponent")
            'Now write the properties of the item ( note, you can attach as many attributes as 
            'you want to as long as you put them before you write the string of the property
            'and only once before the end element.
            .WriteStartElement("BrabeRen", Nothing)
            .WriteAttributeString("Value", DrawingHelpers.PointDToString(oBrabeRen, Globalization.CultureInfo.InvariantCulture))
            .WriteEndElement()
            .WriteStartElement("Radius", Nothing)
            .WriteAttributeString("Value", dRadius.ToString(Globalization.CultureInfo.InvariantCulture))
            .WriteEndElement()
            .WriteStartElement("StartAngle", Nothing)
            .WriteAttributeString("Value", dStartAngle.ToString(Globalization.CultureInfo.InvariantCulture))
            .WriteEndElement()
            .WriteStartElement("EndAngle", Nothing)
            .WriteAttributeString("Value", dEndAngle.ToString(Globalization.CultureInfo.InvariantCulture))
            .WriteEndElement()
            .WriteStartElement("ComponentLocation", Nothing)
            .WriteAttributeString("Value", CInt(oComponentLocation).ToString)
            .WriteEndElement()
            .WriteStartElement("Color", Nothing)
            .WriteAttributeString("Value", oColor.ToArgb.ToString)
            .WriteEndElement()
            ' This second WriteEndElement closes the RadiusComponent element opened first.
            .WriteEndElement()

            'End the xml doc
            .Flush()
            ' Closing the writer flushes it into the StringBuilder, so sb is read only after this.
            .Close()
        End With
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Parses the string as XML and hands its root element to the node overload; malformed XML
    ''' makes LoadXml throw an XmlException.
    ''' </summary>
    Public Overrides Function LoadSerialization(ByVal ADPSerialization As String, ByVal CheckPKUpdate As Boolean) _
    As String
        'convert the supplied string into an xml doc, then call the serial import for the members level
        Dim NewSerialDoc As New System.Xml.XmlDocument
        Dim NewElement As System.Xml.XmlElement
        NewSerialDoc.LoadXml(ADPSerialization)
        NewElement = NewSerialDoc.DocumentElement
        Return LoadSerialization(NewElement, CheckPKUpdate)
    End Function

    ''' <summary>
    ''' Restores fields from a node written by GetSerialization. A node not named RadiusComponent
    ''' changes nothing, unknown child elements are skipped, and a repeated element overwrites the
    ''' earlier one. Values go straight into the backing fields, so the property setters and
    ''' FixAproximationError are not applied. The returned string is empty on every path that
    ''' completes.
    ''' </summary>
    Public Overrides Function LoadSerialization(ByVal ADPNode As System.Xml.XmlNode, ByVal CheckPKUpdate As Boolean) _
    As String
        Dim ErrorString As String = ""
        'Create a variant to write the data back in a type safe manner
        Dim SetValue As String = ""
        If ADPNode.Name = "RadiusComponent" Then
            'When reading other base levels, only read data one node in
            '(and read the base node yourself to ensure you get everything).  This is because the base level will
            'do its one node in when it is called on from base level.
            Dim SerialNode As Xml.XmlNode
            Dim tempNode As Xml.XmlNode
            Dim ArgBChild As Xml.XmlNode = ADPNode
            Dim ChildNodes As Xml.XmlNodeList = ArgBChild.ChildNodes

            'Now step through and do the evaluations of the data element by element
            For Each tempNode In ChildNodes

                SerialNode = tempNode
                SetValue = ""
                ' A child with no Value attribute leaves SetValue empty, and the numeric parses
                ' below then throw on it.
                If IsNothing(SerialNode.Attributes("Value")) = False Then
                    SetValue = SerialNode.Attributes("Value").Value
                End If
                Select Case SerialNode.Name

                    Case "BrabeRen"
                        'Data type is pointD
                        oBrabeRen = DrawingHelpers.ParsePointD(SetValue, Globalization.CultureInfo.InvariantCulture)
                    Case "Radius"
                        'Data type is double
                        dRadius = Double.Parse(SetValue, Globalization.CultureInfo.InvariantCulture)
                    Case "StartAngle"
                        'Data type is Double
                        dStartAngle = Double.Parse(SetValue, Globalization.CultureInfo.InvariantCulture)
                    Case "EndAngle"
                        'Data type is Double
                        dEndAngle = Double.Parse(SetValue, Globalization.CultureInfo.InvariantCulture)
                    ' CInt's result goes into the enum field with no range check, so an unknown
                    ' number is kept as it is.
                    Case "ComponentLocation"
                        'The data type is ComponentLocations and the field can be set directly
                        oComponentLocation = CInt(SetValue)
                    ' FromArgb with one Integer reads alpha from the top byte, matching the ToArgb
                    ' value GetSerialization writes.
                    Case "Color"
                        'The data type is Color.  It is converted from arbg
                        oColor = Color.FromArgb(CInt(SetValue))
                End Select
            Next tempNode
        End If
        Return ErrorString
    End Function

End Class
