' Builds closed outlines out of line and arc components, one private function per layout variant,
' each appending its pieces to the shared oComponents list. Every variant reads StartX, StartY,
' Width, Radius and FaceDimension, and appends in the order left side, head, right side, sill. The
' quarter-arch variants also branch on Facing and return False with nothing added when it is
' neither Right nor Left; they use Acos(Width / Radius), so they need Width <= Radius. The ogee
' variants use Asin((Width / 2) / (2 * Radius)), so they need Width <= 4 * Radius; outside either
' range System.Math returns NaN. The remaining variants always return True.
Imports ZALDETIA.Utilities
Imports System.Math
Imports WeltaRia
Imports ZALDETIA.Core
Imports System.Drawing

Partial Public MustInherit Class AAdvacnedDrawingParametric
  Inherits WeltaRia.ASerializableADP
  Implements PKLibrary.IAdvancedDrawingParametric
#Region "Members"
#End Region
#Region "Layouts"
  ''' <summary>
  ''' The sill arc is worked out first because its box height h fixes every other piece. The sides
  ''' start at StartY + h and rise by FaceDimension, and the head arc is laid across at StartY + h +
  ''' FaceDimension. This function always returns True.
  ''' </summary>
  Private Function GC_ArchOutInvArchIn() As Boolean
    Dim b As Boolean = False

    '#1 Radius Component
    Dim rc1 As New RadiusComponent(ComponentLocations.Head)
    Dim rc2 As New RadiusComponent(ComponentLocations.Sill)
    rc2.CalculateFromStartPointEndPointRadius(New PointD(StartX, StartY), New PointD(StartX + Width, StartY), Radius)
    ' The reversed arc replaces the computed one, and it is this reversed arc that is measured,
    ' moved and added as the sill.
    rc2 = rc2.GenerateReverseLine
    Dim rect As RectangleF = rc2.GetRadiusBox
    ' The head arc is computed from the right end to the left end and is then added in reversed
    ' form.
    rc1.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width, StartY + Math.Abs(rect.Height) + FaceDimension),
                                              New PointD(StartX, StartY + Math.Abs(rect.Height) + FaceDimension), Radius)

    oComponents.Add(New LineComponent(New PointD(StartX, StartY + Math.Abs(rect.Height)),
                                      New PointD(StartX, StartY + Math.Abs(rect.Height) + FaceDimension), ComponentLocations.LeftSide, False))
    oComponents.Add(rc1.GenerateReverseLine)
    ' This side is built from oComponents(Count - 1), which is the reversed head arc only because
    ' that arc was added on the line before; any Add placed between the two would change what this
    ' side is built from.
    oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1), New PointD(StartX + Width, StartY + Math.Abs(rect.Height)), ComponentLocations.RightSide, False))

    ' The two points differ only by h in Y, so the sill arc moves up by h to meet the feet of the
    ' side lines at StartY + h.
    rc2.Translate(rc2.StartPoint, New PointD(rc2.StartPoint.X, rc2.StartPoint.Y + Math.Abs(rect.Height)))
    oComponents.Add(rc2)

    Return True
  End Function

  ''' <summary>
  ''' The head arc is the sill arc raised by FaceDimension, so both left and right sides are
  ''' FaceDimension long.
  ''' </summary>
  Private Function GC_QtrArchOutQtrArchIn() As Boolean

    Dim b As Boolean = False

    Select Case Me.Facing
      Case FacingTypes.Right
        '#1 Radius Component
        Dim rc1 As New RadiusComponent(ComponentLocations.Sill)
        Dim rc2 As New RadiusComponent(ComponentLocations.Head)

        ' With a = Acos(Width / Radius), Tan(a) * Width equals Radius * Sin(a), so the point at
        ' angle PI - a is Width left of the centre and Radius * Sin(a) above it, which is exactly
        ' (StartX, StartY). Example: Width 3 and Radius 5 give Tan(a) * 3 = 4, a centre at (StartX
        ' + 3, StartY - 4), and a top at angle PI / 2 of (StartX + 3, StartY + 1).
        rc1.BrabeRen = New PointD(StartX + Width, StartY - Tan(Acos(Width / Radius)) * Width)
        rc1.Radius = Radius
        rc1.StartAngle = PI / 2
        ' Width equal to Radius gives a = 0 and a full quarter circle, with the centre at (StartX
        ' + Width, StartY).
        rc1.EndAngle = PI - Acos(Width / Radius)

        ' Only the location and the centre are changed after building rc2 from rc1, so rc2 shares
        ' the sill's radius and angles.
        rc2 = New RadiusComponent(rc1)
        rc2.ComponentLocation = ComponentLocations.Head
        rc2.BrabeRen = New PointD(rc2.BrabeRen.X, rc2.BrabeRen.Y + Me.FaceDimension)


        ' Both ends at angle PI - a lie on x = StartX, so this side is vertical.
        oComponents.Add(New LineComponent(rc1.EndPoint, rc2.EndPoint, ComponentLocations.LeftSide, False))
        oComponents.Add(rc2.GenerateReverseLine)
        ' The right side joins the two tops at angle PI / 2, which lie over StartX + Width.
        oComponents.Add(New LineComponent(rc2.StartPoint, rc1.StartPoint, ComponentLocations.RightSide, False))

        oComponents.Add(rc1)
        b = True
      Case FacingTypes.Left
        Dim rc1 As New RadiusComponent(ComponentLocations.Sill)
        Dim rc2 As New RadiusComponent(ComponentLocations.Head)

        ' This is the mirror of the Right branch. With the centre over StartX, angle a gives
        ' (StartX + Width, StartY) and angle PI / 2 gives the high end over StartX.
        rc1.BrabeRen = New PointD(StartX, StartY - Tan(Acos(Width / Radius)) * Width)
        rc1.Radius = Radius
        rc1.StartAngle = 0 + Acos(Width / Radius)
        rc1.EndAngle = PI / 2

        rc2 = New RadiusComponent(rc1)
        rc2.ComponentLocation = ComponentLocations.Head
        rc2.BrabeRen = New PointD(rc2.BrabeRen.X, rc2.BrabeRen.Y + Me.FaceDimension)

        ' In this branch the arc's end point is the high end, at angle PI / 2.
        oComponents.Add(New LineComponent(rc1.EndPoint, rc2.EndPoint, ComponentLocations.LeftSide, False))
        oComponents.Add(rc2.GenerateReverseLine)
        oComponents.Add(New LineComponent(rc2.StartPoint, rc1.StartPoint, ComponentLocations.RightSide, False))

        oComponents.Add(rc1)
        b = True

    End Select

    Return b
  End Function
  ''' <summary>
  ''' A quarter-arch head sits over a flat sill running from (StartX + Width, StartY) back to
  ''' (StartX, StartY).
  ''' </summary>
  Private Function GC_QtrArchOutRectIn() As Boolean

    Dim b As Boolean = False

    Select Case Me.Facing
      Case FacingTypes.Right

        '#1 Radius Component
        Dim rc1 As New RadiusComponent(ComponentLocations.Head)

        rc1.BrabeRen = New PointD(StartX + Width, StartY - Tan(Acos(Width / Radius)) * Width)
        rc1.Radius = Radius
        rc1.StartAngle = PI / 2
        rc1.EndAngle = PI - Acos(Width / Radius)

        ' This is the same circle as the quarter-arch sill, moved up by FaceDimension. The arc's
        ' low end lands at (StartX, StartY + FaceDimension), so the right side is longer than the
        ' left by the rise Radius * (1 - Sin(a)), which is 1 for Width 3 and Radius 5.
        rc1.Translate(rc1.StartPoint, New PointD(rc1.StartPoint.X, rc1.StartPoint.Y + FaceDimension))


        oComponents.Add(New LineComponent(New PointD(StartX, StartY), rc1.EndPoint, ComponentLocations.LeftSide, False))
        oComponents.Add(rc1.GenerateReverseLine)
        oComponents.Add(New LineComponent(rc1.StartPoint, New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
        oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY), New PointD(StartX, StartY), ComponentLocations.Sill, False))

        b = True
      Case FacingTypes.Left

        Dim rc1 As New RadiusComponent(ComponentLocations.Head)


        ' In this branch, after the shift, the low end is the start point at (StartX + Width,
        ' StartY + FaceDimension) and the high end is the end point over StartX.
        rc1.BrabeRen = New PointD(StartX, StartY - Tan(Acos(Width / Radius)) * Width)
        rc1.Radius = Radius
        rc1.StartAngle = 0 + Acos(Width / Radius)
        rc1.EndAngle = PI / 2

        rc1.Translate(rc1.StartPoint, New PointD(rc1.StartPoint.X, rc1.StartPoint.Y + FaceDimension))
        oComponents.Add(New LineComponent(New PointD(StartX, StartY), rc1.EndPoint, ComponentLocations.LeftSide, False))
        oComponents.Add(rc1.GenerateReverseLine)
        oComponents.Add(New LineComponent(rc1.StartPoint, New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
        oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY), New PointD(StartX, StartY), ComponentLocations.Sill, False))
        b = True
    End Select

    Return b
  End Function
  ''' <summary>
  ''' A flat head is drawn FaceDimension above the sill arc's top, the point at angle PI / 2.
  ''' </summary>
  Private Function GC_RectOutQtrArchIn() As Boolean

    Dim b As Boolean = False

    Select Case Me.Facing
      Case FacingTypes.Right
        '#1 Radius Component
        Dim rc1 As New RadiusComponent(ComponentLocations.Sill)

        rc1.BrabeRen = New PointD(StartX + Width, StartY - Tan(Acos(Width / Radius)) * Width)
        rc1.Radius = Radius
        rc1.StartAngle = PI / 2
        rc1.EndAngle = PI - Acos(Width / Radius)

        ' In this branch rc1.StartPoint is the arc's top, so the left side spans the arc's rise
        ' plus FaceDimension.
        oComponents.Add(New LineComponent(rc1.EndPoint, New PointD(StartX, rc1.StartPoint.Y + FaceDimension), ComponentLocations.LeftSide, False))
        oComponents.Add(New LineComponent(New PointD(StartX, rc1.StartPoint.Y + FaceDimension),
                                          New PointD(StartX + Width, rc1.StartPoint.Y + FaceDimension), ComponentLocations.Head, False))
        oComponents.Add(New LineComponent(New PointD(StartX + Width, rc1.StartPoint.Y + FaceDimension),
                                          rc1.StartPoint, ComponentLocations.RightSide, False))
        oComponents.Add(rc1)
        b = True
      Case FacingTypes.Left

        Dim rc1 As New RadiusComponent(ComponentLocations.Sill)

        rc1.BrabeRen = New PointD(StartX, StartY - Tan(Acos(Width / Radius)) * Width)
        rc1.Radius = Radius
        rc1.StartAngle = 0 + Acos(Width / Radius)
        rc1.EndAngle = PI / 2

        ' Here the top is the end point at angle PI / 2, so EndPoint.Y gives the same head height.
        oComponents.Add(New LineComponent(rc1.EndPoint, New PointD(StartX, rc1.EndPoint.Y + FaceDimension), ComponentLocations.LeftSide, False))
        oComponents.Add(New LineComponent(New PointD(StartX, rc1.EndPoint.Y + FaceDimension),
                                          New PointD(StartX + Width, rc1.EndPoint.Y + FaceDimension), ComponentLocations.Head, False))
        oComponents.Add(New LineComponent(New PointD(StartX + Width, rc1.EndPoint.Y + FaceDimension),
                                          rc1.StartPoint, ComponentLocations.RightSide, False))
        oComponents.Add(rc1)
        b = True
    End Select

    Return b

  End Function
  ''' <summary>
  ''' Both arcs come from the lower part of a circle centred Radius above StartY, and the head
  ''' circle is the sill circle raised by FaceDimension.
  ''' </summary>
  Private Function GC_InvQtrArchOutInvQtrArchIn() As Boolean

    Dim b As Boolean = False

    Select Case Me.Facing
      Case FacingTypes.Right
        Dim rc1 As New RadiusComponent(ComponentLocations.Sill)
        Dim rc2 As New RadiusComponent(ComponentLocations.Head)
        ' Angle 3 * PI / 2 is the low end at (StartX + Width, StartY). Angle PI + a, with a =
        ' Acos(Width / Radius), lies Width to the left and Radius * Sin(a) below the centre, at
        ' (StartX, StartY + Radius * (1 - Sin(a))); for Width 3 and Radius 5 that is 1 above
        ' StartY.
        rc1.BrabeRen = New PointD(StartX + Width, StartY + Radius)
        rc1.Radius = Radius
        rc1.StartAngle = PI + Acos(Width / Radius)
        rc1.EndAngle = 3 * PI / 2

        rc2 = New RadiusComponent(rc1)
        rc2.ComponentLocation = ComponentLocations.Head
        rc2.BrabeRen = New PointD(rc2.BrabeRen.X, rc2.BrabeRen.Y + Me.FaceDimension)

        ' The head arc is added as built and the sill arc reversed, because here each arc's own
        ' start point, at angle PI + a, is on the left.
        oComponents.Add(New LineComponent(rc1.StartPoint, rc2.StartPoint, ComponentLocations.LeftSide, False))
        oComponents.Add(rc2)
        oComponents.Add(New LineComponent(rc2.EndPoint, rc1.EndPoint, ComponentLocations.RightSide, False))
        oComponents.Add(rc1.GenerateReverseLine)

        b = True
      Case FacingTypes.Left
        '#1 Radius Component
        Dim rc1 As New RadiusComponent(ComponentLocations.Sill)
        Dim rc2 As New RadiusComponent(ComponentLocations.Head)

        ' In this mirror, angle 3 * PI / 2 gives the low end at (StartX, StartY), and 2 * PI - a
        ' gives the raised end over StartX + Width.
        rc1.BrabeRen = New PointD(StartX, StartY + Radius)
        rc1.Radius = Radius
        rc1.StartAngle = 3 * PI / 2
        rc1.EndAngle = 2 * PI - Acos(Width / Radius)

        rc2 = New RadiusComponent(rc1)
        rc2.ComponentLocation = ComponentLocations.Head
        rc2.BrabeRen = New PointD(rc2.BrabeRen.X, rc2.BrabeRen.Y + Me.FaceDimension)

        oComponents.Add(New LineComponent(rc1.StartPoint, rc2.StartPoint, ComponentLocations.LeftSide, False))
        oComponents.Add(rc2)
        oComponents.Add(New LineComponent(rc2.EndPoint, rc1.EndPoint, ComponentLocations.RightSide, False))
        oComponents.Add(rc1.GenerateReverseLine)

        b = True
    End Select

    Return b
  End Function
  ''' <summary>
  ''' The head arc's centre is Radius above StartY + FaceDimension, so its low end lies
  ''' FaceDimension above the flat sill.
  ''' </summary>
  Private Function GC_InvQtrArchOutRectIn() As Boolean

    Dim b As Boolean = False

    Select Case Me.Facing
      Case FacingTypes.Right
        '#1 Radius Component
        Dim rc1 As New RadiusComponent(ComponentLocations.Head)

        rc1.BrabeRen = New PointD(StartX + Width, StartY + FaceDimension + Radius)
        rc1.Radius = Radius
        rc1.StartAngle = PI + Acos(Width / Radius)
        rc1.EndAngle = 3 * PI / 2

        ' In this branch the arc's start at angle PI + a is the raised end, so the left side is
        ' the longer one.
        oComponents.Add(New LineComponent(New PointD(StartX, StartY), rc1.StartPoint, ComponentLocations.LeftSide, False))
        oComponents.Add(rc1)
        oComponents.Add(New LineComponent(rc1.EndPoint, New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
        oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY), New PointD(StartX, StartY), ComponentLocations.Sill, False))

        b = True
      Case FacingTypes.Left
        '#1 Radius Component
        Dim rc1 As New RadiusComponent(ComponentLocations.Head)

        rc1.BrabeRen = New PointD(StartX, StartY + FaceDimension + Radius)
        rc1.Radius = Radius
        rc1.StartAngle = 3 * PI / 2
        rc1.EndAngle = 2 * PI - Acos(Width / Radius)

        ' Here the start at 3 * PI / 2 is the low end at (StartX, StartY + FaceDimension), so the
        ' left side is only FaceDimension long.
        oComponents.Add(New LineComponent(New PointD(StartX, StartY), rc1.StartPoint, ComponentLocations.LeftSide, False))
        oComponents.Add(rc1)
        oComponents.Add(New LineComponent(rc1.EndPoint, New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
        oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY), New PointD(StartX, StartY), ComponentLocations.Sill, False))

        b = True
    End Select

    Return b
  End Function
  ''' <summary>
  ''' A flat head is drawn FaceDimension above the raised end of an inverted quarter-arch sill.
  ''' </summary>
  Private Function GC_RectOutInvQtrArchIn() As Boolean


    Dim b As Boolean = False

    Select Case Me.Facing
      Case FacingTypes.Right
        '#1 Radius Component
        Dim rc1 As New RadiusComponent(ComponentLocations.Sill)

        rc1.BrabeRen = New PointD(StartX + Width, StartY + Radius)
        rc1.Radius = Radius
        rc1.StartAngle = PI + Acos(Width / Radius)
        rc1.EndAngle = 3 * PI / 2

        ' The raised end is the start point at angle PI + a, so its Y plus FaceDimension sets the
        ' head line.
        oComponents.Add(New LineComponent(rc1.StartPoint, New PointD(StartX, rc1.StartPoint.Y + FaceDimension), ComponentLocations.LeftSide, False))
        oComponents.Add(New LineComponent(New PointD(StartX, rc1.StartPoint.Y + FaceDimension),
                                          New PointD(StartX + Width, rc1.StartPoint.Y + FaceDimension), ComponentLocations.Head, False))
        oComponents.Add(New LineComponent(New PointD(StartX + Width, rc1.StartPoint.Y + FaceDimension), rc1.EndPoint, ComponentLocations.RightSide, False))
        oComponents.Add(rc1.GenerateReverseLine)

        b = True

      Case FacingTypes.Left
        '#1 Radius Component
        Dim rc1 As New RadiusComponent(ComponentLocations.Sill)

        rc1.BrabeRen = New PointD(StartX, StartY + Radius)
        rc1.Radius = Radius
        rc1.StartAngle = 3 * PI / 2
        rc1.EndAngle = 2 * PI - Acos(Width / Radius)

        ' Here the raised end is the end point at 2 * PI - a, so EndPoint.Y sets the head height,
        ' while the left side still starts at the low start point (StartX, StartY).
        oComponents.Add(New LineComponent(rc1.StartPoint, New PointD(StartX, rc1.EndPoint.Y + FaceDimension), ComponentLocations.LeftSide, False))
        oComponents.Add(New LineComponent(New PointD(StartX, rc1.EndPoint.Y + FaceDimension),
                                          New PointD(StartX + Width, rc1.EndPoint.Y + FaceDimension), ComponentLocations.Head, False))
        oComponents.Add(New LineComponent(New PointD(StartX + Width, rc1.EndPoint.Y + FaceDimension), rc1.EndPoint, ComponentLocations.RightSide, False))
        oComponents.Add(rc1.GenerateReverseLine)

        b = True

    End Select

    Return b
  End Function
  ''' <summary>
  ''' The head and the sill are each three touching arcs of Radius: two end circles centred over the
  ''' side edges and a middle circle whose centre is exactly 2 * Radius from both. Because of that
  ''' spacing, neighbouring arcs meet at the midpoint between their centres. This function always
  ''' returns True.
  ''' </summary>
  Private Function GC_OgeeOutOgeeIn() As Boolean
    '#Get the Angle from the Intersection Point A of Start Point A and End Point A
    '#Get the Angle from the Intersection Point B of Start Point B and End Point B
    '#Assign the Radius Component Details of the Radius Components
    Dim r1X As Double = Cos(Asin(((Width / 2) / (Radius + Radius)))) * (Radius + Radius)
    '#First Radius Component
    Dim r2X As Double = Cos(Asin((Width / 2) / (Radius + Radius)))

    Dim r1Coord = Radius
    Dim r2Coord = Radius

    ' The end centres sit Radius above StartY + FaceDimension, so angle 3 * PI / 2 on them lands
    ' on the side-line tops (StartX, StartY + FaceDimension) and (StartX + Width, StartY +
    ' FaceDimension).
    Dim sp1 As New PointD(StartX, StartY + FaceDimension + Radius)
    ' With Width 12 and Radius 5, sp1 to ip1 is (6, -8), of length 10, so the two arcs meet at the
    ' midpoint (StartX + 3, sp1.Y - 4).
    Dim ip1 As New PointD(StartX + (Width / 2), sp1.Y - r1X)
    Dim ep1 As New PointD(StartX + Width, StartY + FaceDimension + Radius)


    Dim v1 As New VectorComponent
    v1.GenerateFromStartPointEndPoint(sp1, ip1)
    ' o1 is the direction from sp1 toward ip1, where the end arc meets the middle arc. After the
    ' vector is turned by PI, i1 is the direction of that same meeting point as seen from ip1.
    Dim o1 As Double = v1.AbsoluteDirection
    Dim i1 As Double
    v1.Direction += PI
    i1 = v1.AbsoluteDirection

    Dim v3 As New VectorComponent
    v3.GenerateFromStartPointEndPoint(ep1, ip1)
    Dim o3 As Double = v3.AbsoluteDirection
    Dim i3 As Double
    v3.Direction += PI
    i3 = v3.AbsoluteDirection


    Dim r3X As Double = Cos(Asin(((Width / 2) / (Radius + Radius)))) * (Radius + Radius)
    '#First Radius Component
    Dim r4X As Double = Cos(Asin((Width / 2) / (Radius + Radius)))

    Dim r3Coord = Radius
    Dim r4Coord = Radius

    ' The sill repeats the head's construction with centres Radius above StartY, giving the same
    ' ogee FaceDimension lower.
    Dim sp2 As New PointD(StartX, StartY + Radius)
    Dim ip2 As New PointD(StartX + (Width / 2), sp2.Y - r3X)
    Dim ep2 As New PointD(StartX + Width, StartY + Radius)


    Dim v2 As New VectorComponent
    v2.GenerateFromStartPointEndPoint(sp2, ip2)
    Dim o2 As Double = v2.AbsoluteDirection
    Dim i2 As Double
    v2.Direction += PI
    i2 = v2.AbsoluteDirection

    Dim v4 As New VectorComponent
    v4.GenerateFromStartPointEndPoint(ep2, ip2)
    Dim o4 As Double = v4.AbsoluteDirection
    Dim i4 As Double
    v4.Direction += PI
    i4 = v4.AbsoluteDirection
    'first end point
    'second intersection point
    'third end point, second start point
    'fourth intersection point
    'fifth start point

    '#Radius Component1
    '#Radius Component2
    '#Radius Component3

    oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + FaceDimension), ComponentLocations.LeftSide, False))
    ' Each head arc runs between meeting points: from the left side's top to o1, then i1 to i3,
    ' then o3 to the right side's top.
    oComponents.Add(New RadiusComponent(Radius, sp1, 3 * PI / 2, o1, ComponentLocations.Head))
    oComponents.Add(New RadiusComponent(Radius, ip1, i1, i3, ComponentLocations.Head))
    oComponents.Add(New RadiusComponent(Radius, ep1, o3, PI * 3 / 2, ComponentLocations.Head))
    oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY + FaceDimension), New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))

    ' The sill arcs go from right to left, starting at ep2's bottom (StartX + Width, StartY) where
    ' the right side ends, and each takes its angles in the opposite order to its head
    ' counterpart.
    oComponents.Add(New RadiusComponent(Radius, ep2, PI * 3 / 2, o4, ComponentLocations.Sill))
    oComponents.Add(New RadiusComponent(Radius, ip2, i4, i2, ComponentLocations.Sill))
    oComponents.Add(New RadiusComponent(Radius, sp2, o2, PI * 3 / 2, ComponentLocations.Sill))
    Return True

  End Function
  ''' <summary>
  ''' The head is the ogee from GC_OgeeOutOgeeIn, sitting over a flat sill at StartY; this function
  ''' always returns True.
  ''' </summary>
  Private Function GC_OgeeOutRectIn() As Boolean
    Dim v1X As Double = Cos(Asin(((Width / 2) / (Radius + Radius)))) * (Radius + Radius)
    '#First Radius Component
    Dim v2X As Double = Cos(Asin((Width / 2) / (Radius + Radius)))
    Dim v1Coord = Radius
    Dim v2Coord = Radius
    Dim sp1 As New PointD(StartX, StartY + FaceDimension + Radius)
    Dim ip1 As New PointD(StartX + ((Width / 2)), sp1.Y - v1X)
    Dim ep1 As New PointD(StartX + Width, StartY + FaceDimension + Radius)

    Dim v1 As New VectorComponent
    v1.GenerateFromStartPointEndPoint(sp1, ip1)
    Dim o1 As Double = v1.AbsoluteDirection
    Dim i1 As Double
    v1.Direction += PI
    i1 = v1.AbsoluteDirection

    Dim v3 As New VectorComponent
    v3.GenerateFromStartPointEndPoint(ep1, ip1)
    Dim o3 As Double = v3.AbsoluteDirection
    Dim i3 As Double
    v3.Direction += PI
    i3 = v3.AbsoluteDirection


    oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + FaceDimension), ComponentLocations.LeftSide, False))
    oComponents.Add(New RadiusComponent(Radius, sp1, 3 * PI / 2, o1, ComponentLocations.Head))
    oComponents.Add(New RadiusComponent(Radius, ip1, i1, i3, ComponentLocations.Head))
    oComponents.Add(New RadiusComponent(Radius, ep1, o3, PI * 3 / 2, ComponentLocations.Head))
    oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY + FaceDimension), New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
    ' The flat sill closes the loop back at (StartX, StartY), where the left side began.
    oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY), New PointD(StartX, StartY), ComponentLocations.Sill, False))
    Return True

  End Function
  ''' <summary>
  ''' A flat head at StartY + FaceDimension sits over an ogee sill whose end centres are Radius
  ''' above StartY; this function always returns True.
  ''' </summary>
  Private Function GC_RectOutOgeeIn() As Boolean
    Dim v1X As Double = Cos(Asin(((Width / 2) / (Radius + Radius)))) * (Radius + Radius)
    '#First Radius Component
    Dim v2X As Double = Cos(Asin((Width / 2) / (Radius + Radius)))
    Dim v1Coord = Radius
    Dim v2Coord = Radius

    Dim sp1 As New PointD(StartX, StartY + Radius)
    Dim ip1 As New PointD(StartX + ((Width / 2)), sp1.Y - v1X)
    Dim ep1 As New PointD(StartX + Width, StartY + Radius)

    Dim v1 As New VectorComponent
    v1.GenerateFromStartPointEndPoint(sp1, ip1)
    Dim o1 As Double = v1.AbsoluteDirection
    Dim i1 As Double


    v1.Direction += PI
    i1 = v1.AbsoluteDirection

    Dim v3 As New VectorComponent
    v3.GenerateFromStartPointEndPoint(ep1, ip1)
    Dim o3 As Double = v3.AbsoluteDirection
    Dim i3 As Double
    v3.Direction += PI
    i3 = v3.AbsoluteDirection


    oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + FaceDimension), ComponentLocations.LeftSide, False))
    oComponents.Add(New LineComponent(New PointD(StartX, StartY + FaceDimension), New PointD(StartX + Width, StartY + FaceDimension), ComponentLocations.Head, False))
    oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY + FaceDimension), New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))

    ' The sill arcs run from right to left: from ep1's bottom (StartX + Width, StartY) to o3, then
    ' i3 to i1, then o1 to sp1's bottom (StartX, StartY).
    oComponents.Add(New RadiusComponent(Radius, ep1, PI * 3 / 2, o3, ComponentLocations.Sill))
    oComponents.Add(New RadiusComponent(Radius, ip1, i3, i1, ComponentLocations.Sill))
    oComponents.Add(New RadiusComponent(Radius, sp1, o1, PI * 3 / 2, ComponentLocations.Sill))
    Return True

  End Function
  ''' <summary>
  ''' The end centres sit Radius below each base line and the middle centre 2 * Radius above them,
  ''' so each ogee starts and ends at angle PI / 2, the tops of the end circles. After building, the
  ''' whole list is raised by the measured depth of the sill's dip. This function always returns
  ''' True.
  ''' </summary>
  Private Function GC_InvOgeeOutInvOgeeIn() As Boolean

    Dim v1X As Double = Cos(Asin(((Width / 2) / (Radius + Radius)))) * (Radius + Radius)
    '#First Radius Component
    Dim v2X As Double = Cos(Asin((Width / 2) / (Radius + Radius)))
    Dim v1Coord = Radius
    Dim v2Coord = Radius

    ' Angle PI / 2 on sp1 and ep1 gives the side-line tops at StartY + FaceDimension.
    Dim sp1 As New PointD(StartX, StartY + FaceDimension - Radius)
    Dim ip1 As New PointD(StartX + ((Width / 2)), sp1.Y + v1X)
    Dim ep1 As New PointD(StartX + Width, StartY + FaceDimension - Radius)

    Dim v1 As New VectorComponent
    v1.GenerateFromStartPointEndPoint(sp1, ip1)
    Dim o1 As Double = v1.AbsoluteDirection
    Dim i1 As Double
    v1.Direction += PI
    i1 = v1.AbsoluteDirection

    Dim v3 As New VectorComponent
    v3.GenerateFromStartPointEndPoint(ep1, ip1)

    Dim o3 As Double = v3.AbsoluteDirection
    Dim i3 As Double
    v3.Direction += PI
    i3 = v3.AbsoluteDirection

    Dim v11X As Double = Cos(Asin(((Width / 2) / (Radius + Radius)))) * (Radius + Radius)
    '#First Radius Component
    Dim v22X As Double = Cos(Asin((Width / 2) / (Radius + Radius)))
    Dim v1Coord1 = Radius
    Dim v2Coord1 = Radius
    ' The tops of sp2 and ep2 are the sill corners at StartY, and the arcs between them dip below
    ' StartY. For Width 12 and Radius 5 the middle centre is at StartY + 3, so the arcs meet at
    ' StartY - 1 and bottom out at StartY - 2.
    Dim sp2 As New PointD(StartX, StartY - Radius)
    Dim ip2 As New PointD(StartX + ((Width / 2)), sp2.Y + v11X)
    Dim ep2 As New PointD(StartX + Width, StartY - Radius)

    Dim v4 As New VectorComponent
    v4.GenerateFromStartPointEndPoint(sp2, ip2)
    Dim o4 As Double = v4.AbsoluteDirection
    Dim i4 As Double
    v4.Direction += PI
    i4 = v4.AbsoluteDirection


    Dim v6 As New VectorComponent
    v6.GenerateFromStartPointEndPoint(ep2, ip2)


    Dim o6 As Double = v6.AbsoluteDirection

    Dim i6 As Double
    v6.Direction += PI
    i6 = v6.AbsoluteDirection

    oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + FaceDimension), ComponentLocations.LeftSide, False))
    oComponents.Add(New RadiusComponent(Radius, sp1, PI / 2, o1, ComponentLocations.Head))
    oComponents.Add(New RadiusComponent(Radius, ip1, i1, i3, ComponentLocations.Head))
    oComponents.Add(New RadiusComponent(Radius, ep1, o3, PI / 2, ComponentLocations.Head))
    oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY + FaceDimension), New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))

    ' The sill arcs run from right to left, from ep2's top at the right side's foot to sp2's top
    ' at (StartX, StartY).
    oComponents.Add(New RadiusComponent(Radius, ep2, PI / 2, o6, ComponentLocations.Sill))
    oComponents.Add(New RadiusComponent(Radius, ip2, i6, i4, ComponentLocations.Sill))
    oComponents.Add(New RadiusComponent(Radius, sp2, o4, PI / 2, ComponentLocations.Sill))


    ' The box heights of the left sill arc and the middle sill arc together span the dip below
    ' StartY; in the example above that is 1 + 1 = 2.
    Dim dTalabi As Double = 0
    ' The indices come from Me.Components.Count; when that counts this same list, the last two
    ' items are the sp2 and ip2 sill arcs, which the CType casts need to be RadiusComponents.
    dTalabi += Math.Abs(CType(oComponents(Me.Components.Count - 1), RadiusComponent).GetRadiusBox.Height)
    dTalabi += Math.Abs(CType(oComponents(Me.Components.Count - 2), RadiusComponent).GetRadiusBox.Height)
    ' Every component in oComponents is raised by dTalabi, including any that were in the list
    ' before this call.
    For Each line As IComponent In oComponents
      line.Translate(New PointD(0, 0), New PointD(0, dTalabi))
    Next
    Return True

  End Function
  ''' <summary>
  ''' The head is the inverted ogee from GC_InvOgeeOutInvOgeeIn, over a flat sill at StartY and
  ''' without the later upward shift; this function always returns True.
  ''' </summary>
  Private Function GC_InvOgeeOutRectIn() As Boolean
    Dim v1X As Double = Cos(Asin(((Width / 2) / (Radius + Radius)))) * (Radius + Radius)
    '#First Radius Component
    Dim v2X As Double = Cos(Asin((Width / 2) / (Radius + Radius)))
    Dim v1Coord = Radius
    Dim v2Coord = Radius

    Dim sp1 As New PointD(StartX, StartY + FaceDimension - Radius)
    Dim ip1 As New PointD(StartX + ((Width / 2)), sp1.Y + v1X)
    Dim ep1 As New PointD(StartX + Width, StartY + FaceDimension - Radius)

    Dim v1 As New VectorComponent
    v1.GenerateFromStartPointEndPoint(sp1, ip1)

    Dim o1 As Double = v1.AbsoluteDirection
    Dim i1 As Double
    v1.Direction += PI
    i1 = v1.AbsoluteDirection

    Dim v3 As New VectorComponent
    v3.GenerateFromStartPointEndPoint(ep1, ip1)
    Dim o3 As Double = v3.AbsoluteDirection
    Dim i3 As Double
    v3.Direction += PI
    i3 = v3.AbsoluteDirection
    oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + FaceDimension), ComponentLocations.LeftSide, False))
    oComponents.Add(New RadiusComponent(Radius, sp1, PI / 2, o1, ComponentLocations.Head))
    oComponents.Add(New RadiusComponent(Radius, ip1, i1, i3, ComponentLocations.Head))
    oComponents.Add(New RadiusComponent(Radius, ep1, o3, PI / 2, ComponentLocations.Head))
    oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY + FaceDimension), New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
    oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY), New PointD(StartX, StartY), ComponentLocations.Sill, False))
    Return True

  End Function
  ''' <summary>
  ''' A flat head sits over an inverted-ogee sill. Instead of translating the finished list, this
  ''' function measures the dip first and builds each piece already raised by it. It always returns
  ''' True.
  ''' </summary>
  Private Function GC_RectOutInvOgeeIn() As Boolean
    Dim v1X As Double = Cos(Asin(((Width / 2) / (Radius + Radius)))) * (Radius + Radius)
    '#First Radius Component
    Dim v2X As Double = Cos(Asin((Width / 2) / (Radius + Radius)))
    Dim v1Coord = Radius
    Dim v2Coord = Radius
    Dim sp1 As New PointD(StartX, StartY - Radius)
    Dim ip1 As New PointD(StartX + ((Width / 2)), sp1.Y + v1X)
    Dim ep1 As New PointD(StartX + Width, StartY - Radius)

    Dim v1 As New VectorComponent
    v1.GenerateFromStartPointEndPoint(sp1, ip1)
    Dim o1 As Double = v1.AbsoluteDirection
    Dim i1 As Double
    v1.Direction += PI
    i1 = v1.AbsoluteDirection

    Dim v3 As New VectorComponent
    v3.GenerateFromStartPointEndPoint(ep1, ip1)
    Dim o3 As Double = v3.AbsoluteDirection
    Dim i3 As Double
    v3.Direction += PI
    i3 = v3.AbsoluteDirection


    ' These two arcs are built only to be measured. By the left-right symmetry of the centres, the
    ' right end arc and the middle arc span the same dip as the left end arc and the middle arc
    ' would.
    Dim rTalabi = New RadiusComponent(Radius, ep1, PI / 2, o3, ComponentLocations.Sill)
    Dim rTalabi2 = New RadiusComponent(Radius, ip1, i3, i1, ComponentLocations.Sill)

    Dim dTalabi As Double = 0
    dTalabi += Math.Abs(rTalabi.GetRadiusBox.Height)
    dTalabi += Math.Abs(rTalabi2.GetRadiusBox.Height)

    ' Moving all three centres by the same amount keeps the directions between them, so o1, i1, o3
    ' and i3 computed earlier still fit.
    sp1.Y += dTalabi
    ip1.Y += dTalabi
    ep1.Y += dTalabi

    ' Each line point carries + dTalabi so the sides and the head meet the raised arcs.
    oComponents.Add(New LineComponent(New PointD(StartX, StartY + dTalabi), New PointD(StartX, StartY + FaceDimension + dTalabi),
                                      ComponentLocations.LeftSide, False))
    oComponents.Add(New LineComponent(New PointD(StartX, StartY + FaceDimension + dTalabi),
                                      New PointD(StartX + Width, StartY + FaceDimension + dTalabi), ComponentLocations.Head, False))
    oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY + FaceDimension + dTalabi),
                                      New PointD(StartX + Width, StartY + dTalabi), ComponentLocations.RightSide, False))

    ' After the shift, ep1's top is (StartX + Width, StartY + dTalabi), the foot of the right
    ' side, and the sill arcs run from there to the left.
    oComponents.Add(New RadiusComponent(Radius, ep1, PI / 2, o3, ComponentLocations.Sill))
    oComponents.Add(New RadiusComponent(Radius, ip1, i3, i1, ComponentLocations.Sill))
    oComponents.Add(New RadiusComponent(Radius, sp1, o1, PI / 2, ComponentLocations.Sill))

    Return True

  End Function
#End Region

End Class
