' Models a straight line between two double-precision points so it can stand in wherever an
' IComponent is expected. Points enter through setters that pass each coordinate through
' MathHelpers.FixAproximationError, while the copy constructor and the XML loader write the
' backing fields directly. A line can be built from rendering primes, segments, another component,
' or a start point plus length and angle, and it can be turned back into DrawLine, LineSegment and
' CompSegment objects. Geometry methods either move this instance in place (Rotate, Translate, the
' flips) or return a changed copy that keeps the ID (OffsetComponent, GenerateReverseLine,
' GetTransformedComponent). Intersection tests rely on IsPointOnLine, and the class also writes
' XAML path text, DXF LINE entities and an XML form that it can read back.
Option Explicit On

Imports System.Runtime.InteropServices
Imports TormeVex
Imports System.ComponentModel
Imports ZALDETIA.BMADevelopment
Imports ZALDETIA.Controls.RenderControl.Primes
Imports WeltaRia
Imports System.Xml

Public Class LineComponent : Inherits ASerializableADP : Implements IComponent

#Region "Subclasses"
    ''' <summary>
    ''' Shape classes reported by GetLineOrientation, which checks with a 0.001 tolerance and never
    ''' returns NotSpecified.
    ''' </summary>
    Public Enum LineComponentOrientations As Integer
        NotSpecified
        Vertical
        Horizontal
        Sloped
    End Enum
#End Region

    ''' <summary>
    ''' GeneratePrime passes these to DrawLine as the width and style, so changing them changes
    ''' every prime made afterwards; the copy constructor and Copy carry them over.
    ''' </summary>
    Public DefaultPrimeLineWidth As Double = 0.0
    Public DefaultPrimeLineStyle As Short = 5

    Private sID As String = ""
    Private oStartPoint As PointD
    Private oEndPoint As PointD
    Private oColor As Color = Color.White
    ''' <summary>
    ''' Kept as given; GenerateCompSeg narrows it to the smaller Orientation set when building a
    ''' CompSegment.
    ''' </summary>
    Private oComponentLocation As ComponentLocations
    Private bKeepColorWhenSelected As Boolean = False

#Region "Constructors"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Goes through the StartPoint and EndPoint properties, so both points are rounded by
    ''' FixAproximationError before they are stored.
    ''' </summary>
    Public Sub New(ByVal NewStartPoint As PointD, ByVal NewEndPoint As PointD, Optional ByVal KeepColorWhenSelected As Boolean = False)
        Me.New()
        Me.StartPoint = NewStartPoint
        Me.EndPoint = NewEndPoint
        Me.KeepColorWhenSelected = KeepColorWhenSelected
    End Sub

    ''' <summary>
    ''' NewColor is an ARGB integer, matching what GetSerialization writes with ToArgb.
    ''' </summary>
    Public Sub New(ByVal NewStartPoint As PointD, ByVal NewEndPoint As PointD, ByVal NewColor As Integer, Optional ByVal KeepColorWhenSelected As Boolean = False)
        Me.New(NewStartPoint:=NewStartPoint, NewEndPoint:=NewEndPoint, KeepColorWhenSelected:=KeepColorWhenSelected)
        Me.Color = Color.FromArgb(NewColor)
    End Sub

    ''' <summary>
    ''' The chained call leaves KeepColorWhenSelected at False, so it is set again here from the
    ''' argument.
    ''' </summary>
    Public Sub New(ByVal NewStartPoint As PointD, ByVal NewEndPoint As PointD, ByVal NewComponentLocation As ComponentLocations, Optional KeepColorWhenSelected As Boolean = False)
        Me.New(NewStartPoint:=NewStartPoint, NewEndPoint:=NewEndPoint)
        Me.ComponentLocation = NewComponentLocation
        Me.KeepColorWhenSelected = KeepColorWhenSelected
    End Sub

    ''' <summary>
    ''' Starts the new line at the previous component's end point, so consecutive components join
    ''' end to end.
    ''' </summary>
    Public Sub New(ByVal LastComponent As IComponent, ByVal NewEndPoint As PointD, ByVal NewComponentLocation As ComponentLocations, Optional KeepColorWhenSelected As Boolean = False)
        Me.New(NewStartPoint:=New PointD(LastComponent.EndPoint.X, LastComponent.EndPoint.Y), NewEndPoint:=NewEndPoint, NewComponentLocation:=NewComponentLocation)
        Me.KeepColorWhenSelected = KeepColorWhenSelected
    End Sub

    ''' <summary>
    ''' Builds a vector from Length and Angle and places the end point at the tip of that vector
    ''' laid from NewStartPoint.
    ''' </summary>
    Public Sub New(ByVal NewStartPoint As PointD, ByVal Length As Double, ByVal Angle As Double)
        Dim V As New VectorComponent
        V.GenerateFromMagnitudeAndDirection(Length, Angle)
        Me.StartPoint = NewStartPoint
        Me.EndPoint = V.GetDestinationPoint(NewStartPoint)
    End Sub

    Public Sub New(ByVal NewStartPoint As PointD, ByVal Length As Double, ByVal Angle As Double, ByVal NewColor As Integer)
        Me.New(NewStartPoint, Length, Angle)
        Me.Color = Color.FromArgb(NewColor)
    End Sub

    Public Sub New(ByVal SourceLineSeg As LineSegment)
        Me.New()
        Me.StartPoint = New PointD(CType(SourceLineSeg.StartX, Double), CType(SourceLineSeg.StartY, Double))
        Me.EndPoint = New PointD(CType(SourceLineSeg.EndX, Double), CType(SourceLineSeg.EndY, Double))
    End Sub

    ''' <summary>
    ''' The location comes from the segment's orientation through
    ''' GetComponentLocationFromCompSegOrientation; colour and ID keep their defaults.
    ''' </summary>
    Public Sub New(ByVal SourceCompSeg As CompSegment)
        Me.New()
        Me.StartPoint = New PointD(CType(SourceCompSeg.StartPoint.X, Double), CType(SourceCompSeg.StartPoint.Y, Double))
        Me.EndPoint = New PointD(CType(SourceCompSeg.EndPoint.X, Double), CType(SourceCompSeg.EndPoint.Y, Double))
        Me.ComponentLocation = GetComponentLocationFromCompSegOrientation(SourceCompSeg.Orientation)
    End Sub

    ''' <summary>
    ''' Not an exact inverse of GenerateCompSeg: LeftDoubleSashHead becomes LeftHead here, and
    ''' GenerateCompSeg then turns LeftHead into plain Head. Any orientation not listed becomes
    ''' NotSpecified.
    ''' </summary>
    Public Shared Function GetComponentLocationFromCompSegOrientation(ByVal SourceOrientation As Orientation) As ComponentLocations
        Select Case SourceOrientation
            Case Orientation.Head : Return ComponentLocations.Head
            Case Orientation.LeftSide : Return ComponentLocations.LeftSide
            Case Orientation.LeftDoubleSashHead : Return ComponentLocations.LeftHead
            Case Orientation.RightSide : Return ComponentLocations.RightSide
            Case Orientation.RightDoubleSashHead : Return ComponentLocations.RightHead
            Case Orientation.Sill : Return ComponentLocations.Sill
            Case Else : Return ComponentLocations.NotSpecified
        End Select
    End Function

    ''' <summary>
    ''' Apart from the copy constructors, this is the only constructor that takes colour and the
    ''' keep-colour flag from its source.
    ''' </summary>
    Public Sub New(ByVal SourceDrawLine As ZALDETIA.Controls.RenderControl.Primes.DrawLine)
        Me.New()
        Me.StartPoint = New PointD(CType(SourceDrawLine.X1, Double), CType(SourceDrawLine.Y1, Double))
        Me.EndPoint = New PointD(CType(SourceDrawLine.X2, Double), CType(SourceDrawLine.Y2, Double))
        Me.Color = SourceDrawLine.LineColor
        Me.KeepColorWhenSelected = SourceDrawLine.KeepColorWhenSelected
    End Sub

    ''' <summary>
    ''' Only the coordinates are copied, so the colour stays at its White default.
    ''' </summary>
    Public Sub New(ByVal SourceRegionLine As ZALDETIA.Controls.RenderControl.Primes.DrawRegion.RegionLine)
        Me.New()
        Me.StartPoint = New PointD(CType(SourceRegionLine.X1, Double), CType(SourceRegionLine.Y1, Double))
        Me.EndPoint = New PointD(CType(SourceRegionLine.X2, Double), CType(SourceRegionLine.Y2, Double))
    End Sub

    ''' <summary>
    ''' Copies the fields directly, including sID, so the new line shares this line's ID. Points
    ''' are not passed through FixAproximationError again.
    ''' </summary>
    ''' <summary>A copy of a component known to be a LineComponent (callers pass it as an IComponent).</summary>
    Public Sub New(ByVal SourceComponent As IComponent)
        ' DirectCast throws InvalidCastException when the component is not a LineComponent.
        Me.New(DirectCast(SourceComponent, LineComponent))
    End Sub

    ''' <summary>
    ''' OffsetComponent, GenerateReverseLine and GetTransformedComponent start from this copy and
    ''' then overwrite the points through the rounding setters.
    ''' </summary>
    Public Sub New(ByVal SourceItem As LineComponent)
        Me.New()
        Me.DefaultPrimeLineWidth = SourceItem.DefaultPrimeLineWidth
        Me.DefaultPrimeLineStyle = SourceItem.DefaultPrimeLineStyle
        Me.oStartPoint = SourceItem.oStartPoint
        Me.oEndPoint = SourceItem.oEndPoint
        Me.oColor = SourceItem.oColor
        Me.KeepColorWhenSelected = SourceItem.KeepColorWhenSelected
        Me.oComponentLocation = SourceItem.ComponentLocation
        Me.sID = SourceItem.sID
    End Sub

#End Region

#Region "Properties"

    Public Property ID() As String Implements IComponent.ID
        Get
            Return Me.sID
        End Get
        Set(ByVal value As String)
            Me.sID = value
        End Set
    End Property

    ''' <summary>
    ''' Each single-coordinate setter rounds only its own value and leaves the other coordinate of
    ''' the point as it is.
    ''' </summary>
    Public Property StartX() As Double
        Get
            Return Me.oStartPoint.X
        End Get
        Set(ByVal value As Double)
            Me.oStartPoint.X = SharedLibrary.MathHelpers.FixAproximationError(value)
        End Set
    End Property

    Public Property StartY() As Double
        Get
            Return Me.oStartPoint.Y
        End Get
        Set(ByVal value As Double)
            Me.oStartPoint.Y = SharedLibrary.MathHelpers.FixAproximationError(value)
        End Set
    End Property

    Public Property EndX() As Double
        Get
            Return Me.oEndPoint.X
        End Get
        Set(ByVal value As Double)
            Me.oEndPoint.X = SharedLibrary.MathHelpers.FixAproximationError(value)
        End Set
    End Property

    Public Property EndY() As Double
        Get
            Return Me.oEndPoint.Y
        End Get
        Set(ByVal value As Double)
            Me.oEndPoint.Y = SharedLibrary.MathHelpers.FixAproximationError(value)
        End Set
    End Property

    Public Property Color() As Color
        Get
            Return Me.oColor
        End Get
        Set(ByVal value As Color)
            Me.oColor = value
        End Set
    End Property

    ''' <summary>
    ''' Declared as Object to match the interface; the setter converts the value to Boolean at run
    ''' time, so a value that cannot become a Boolean raises InvalidCastException.
    ''' </summary>
    Public Property KeepColorWhenSelected() As Object Implements IComponent.KeepColorWhenSelected
        Get
            Return Me.bKeepColorWhenSelected
        End Get
        Set(ByVal value As Object)
            Me.bKeepColorWhenSelected = value
        End Set
    End Property

    Public ReadOnly Property Length() As Double Implements IComponent.Length
        Get
            ' Euclidean distance; for example, (0,0) to (3,4) gives sqrt(9 + 16) = 5.
            Return Math.Sqrt((Math.Pow(oStartPoint.X - oEndPoint.X, 2)) + (Math.Pow(oStartPoint.Y - oEndPoint.Y, 2)))
        End Get
    End Property

    Public ReadOnly Property MidPoint() As PointD Implements IComponent.MidPoint
        Get
            ' Keeps the line's direction, cuts the magnitude to half the length and lays that
            ' vector from StartPoint.
            Dim V As VectorComponent = Me.GetVector
            V.Magnitude = Me.Length / 2
            Return V.GetDestinationPoint(Me.StartPoint)
        End Get
    End Property

    Public ReadOnly Property SlopeValue() As Double
        Get
            ' Returns 0 for both horizontal and vertical lines (either delta below 0.001), so
            ' callers must use GetLineOrientation to tell them apart. For example, (0,0) to (2,4)
            ' gives 4 / 2 = 2.
            If Math.Abs(EndY - StartY) < 0.001 Or Math.Abs(EndX - StartX) < 0.001 Then
                Return 0
            Else
                Return (EndY - StartY) / (EndX - StartX)
            End If
        End Get
    End Property

    Public ReadOnly Property XIntercept() As Double
        Get
            ' A vertical line crosses the x axis at its own X. Otherwise the value is -b/m; for
            ' (0,2) to (2,6), the slope is 2 and YIntercept is 2, giving -1.
            If GetLineOrientation() = LineComponentOrientations.Vertical Then Return StartX
            Return -1 * YIntercept / SlopeValue
        End Get
    End Property

    Public ReadOnly Property YIntercept() As Double
        Get
            ' b = y - m·x evaluated at the start point, using the tolerant SlopeValue above.
            Return StartPoint.Y - SlopeValue * StartPoint.X
        End Get
    End Property

#End Region

#Region "Public Methods"

    Public Function GeneratePrime() As DrawLine
        ' The coordinates are narrowed to Single, so precision beyond float range is lost in the
        ' prime.
        Return New DrawLine(CSng(Me.oStartPoint.X), CSng(Me.oStartPoint.Y), CSng(Me.oEndPoint.X), CSng(Me.oEndPoint.Y),
                            CSng(Me.DefaultPrimeLineWidth), Me.Color, Me.DefaultPrimeLineStyle) With {
            .KeepColorWhenSelected = Me.KeepColorWhenSelected
        }
    End Function

    Public Function GenerateCompSeg() As CompSegment
        ' Assigning to the function name builds the return value. The left and right head and sill
        ' locations fold into plain Head or Sill, and anything unlisted becomes NotSpecified.
        GenerateCompSeg = New CompSegment
        Select Case ComponentLocation
            Case ComponentLocations.Head : GenerateCompSeg.Orientation = Orientation.Head
            Case ComponentLocations.LeftSide : GenerateCompSeg.Orientation = Orientation.LeftSide
            Case ComponentLocations.RightSide : GenerateCompSeg.Orientation = Orientation.RightSide
            Case ComponentLocations.Sill : GenerateCompSeg.Orientation = Orientation.Sill
            Case ComponentLocations.LeftSill : GenerateCompSeg.Orientation = Orientation.Sill
            Case ComponentLocations.RightSill : GenerateCompSeg.Orientation = Orientation.Sill
            Case ComponentLocations.LeftHead : GenerateCompSeg.Orientation = Orientation.Head
            Case ComponentLocations.RightHead : GenerateCompSeg.Orientation = Orientation.Head
            Case Else : GenerateCompSeg.Orientation = Orientation.NotSpecified
        End Select
        ' Seg and LineSeg refer to the same LineSegment, built from this line's prime so that it
        ' carries the prime's width, colour and style.
        GenerateCompSeg.Seg = New LineSegment(Me.GeneratePrime)
        GenerateCompSeg.LineSeg = GenerateCompSeg.Seg
        GenerateCompSeg.StartPoint = New ParadigmPlus.Point(CSng(Me.StartPoint.X), CSng(Me.StartPoint.Y))
        GenerateCompSeg.EndPoint = New ParadigmPlus.Point(CSng(Me.EndPoint.X), CSng(Me.EndPoint.Y))
    End Function

    Public Function OffsetComponent(ByVal OffsetDetails As OffsetSettings) As LineComponent
        ' The copy keeps the ID, colour and location. X moves by Left minus Right and Y by Bottom
        ' minus Top; for example, Left 2, Right 0.5, Bottom 0 and Top 1 shift both points by
        ' (+1.5, -1).
        Dim NewLineComponent As New LineComponent(Me)
        NewLineComponent.StartPoint = New PointD(NewLineComponent.StartPoint.X + OffsetDetails.LeftSideOffset - OffsetDetails.RightSideOffset,
                                                 NewLineComponent.StartPoint.Y + OffsetDetails.BottomOffset - OffsetDetails.TopOffset)
        NewLineComponent.EndPoint = New PointD(NewLineComponent.EndPoint.X + OffsetDetails.LeftSideOffset - OffsetDetails.RightSideOffset,
                                               NewLineComponent.EndPoint.Y + OffsetDetails.BottomOffset - OffsetDetails.TopOffset)
        Return NewLineComponent
    End Function

    Public Sub Rotate(ByVal PivotPoint As PointD, ByVal Radians As Double) Implements IComponent.Rotate
        ' The incoming radians are converted to degrees before PrimeHelper.Rotate, so π/2 is
        ' passed as 90. Each point goes through PointF (Single) and then back through the rounding
        ' setter.
        Dim _PivotPoint As PointF = PivotPoint.GeneratePointF : Dim _Point As PointF = StartPoint.GeneratePointF
        PrimeHelper.Rotate(_Point, Radians * (180 / Math.PI), _PivotPoint) : Me.StartPoint = New PointD(_Point)
        _Point = EndPoint.GeneratePointF
        PrimeHelper.Rotate(_Point, Radians * (180 / Math.PI), _PivotPoint) : Me.EndPoint = New PointD(_Point)
    End Sub

    Public Sub Translate(ByVal ReferencePoint As PointD, ByVal DestinationPoint As PointD) Implements IComponent.Translate
        ' Both points move by destination minus reference; for example, reference (1,1) and
        ' destination (4,3) shift the line by (3,2).
        Dim OffsetX As Double = DestinationPoint.X - ReferencePoint.X
        Dim OffsetY As Double = DestinationPoint.Y - ReferencePoint.Y
        Me.StartPoint = New PointD(StartPoint.X + OffsetX, StartPoint.Y + OffsetY)
        Me.EndPoint = New PointD(EndPoint.X + OffsetX, EndPoint.Y + OffsetY)
    End Sub

    Public Sub FlipVertically(ByVal ReferencePoint As PointD) Implements IComponent.FlipVertically
        ' Mirrors across the horizontal line y = ReferencePoint.Y using y' = 2·Ry - y; with Ry =
        ' 5, a point at y = 2 moves to y = 8.
        Me.StartPoint = New PointD(StartPoint.X, StartPoint.Y + (ReferencePoint.Y - StartPoint.Y) * 2)
        Me.EndPoint = New PointD(EndPoint.X, EndPoint.Y + (ReferencePoint.Y - EndPoint.Y) * 2)
    End Sub

    Public Sub FlipHorizontally(ByVal ReferencePoint As PointD) Implements IComponent.FlipHorizontally
        ' Mirrors across the vertical line x = ReferencePoint.X using x' = 2·Rx - x.
        Me.StartPoint = New PointD(StartPoint.X + (ReferencePoint.X - StartPoint.X) * 2, StartPoint.Y)
        Me.EndPoint = New PointD(EndPoint.X + (ReferencePoint.X - EndPoint.X) * 2, EndPoint.Y)
    End Sub

    Public Function GetLineOrientation() As LineComponentOrientations
        ' The vertical test runs first, so a line whose ends coincide within 0.001 reports
        ' Vertical.
        If Math.Abs(StartX - EndX) < 0.001 Then
            Return LineComponentOrientations.Vertical
        ElseIf Math.Abs(StartY - EndY) < 0.001 Then
            Return LineComponentOrientations.Horizontal
        Else
            Return LineComponentOrientations.Sloped
        End If
    End Function

    Public Function GetFacing() As FacingTypes Implements IComponent.GetFacing
        ' A Sloped line has both deltas at least 0.001, so SlopeValue is non-zero there. Package12
        ' is therefore returned only for vertical and horizontal lines.
        If GetLineOrientation() = LineComponentOrientations.Sloped Then
            If SlopeValue > 0 Then
                Return FacingTypes.Package2
            ElseIf SlopeValue < 0 Then
                Return FacingTypes.Package1
            End If
        End If
        Return FacingTypes.Package12
    End Function

    Public Function GenerateReverseLine() As LineComponent
        ' The copy keeps the ID, colour and location; only the two ends are swapped.
        Dim ReverseComponent As New LineComponent(Me) : ReverseComponent.StartPoint = New PointD(Me.EndPoint.X, Me.EndPoint.Y)
        ReverseComponent.EndPoint = New PointD(Me.StartPoint.X, Me.StartPoint.Y) : Return ReverseComponent
    End Function

#End Region

#Region "IComponent Interface Members"

    Public Property EndPoint() As PointD Implements IComponent.EndPoint
        Get
            Return oEndPoint
        End Get
        Set(ByVal value As PointD)
            ' Each coordinate is rounded and a new PointD is built, so every assignment of the
            ' whole point is normalised.
            oEndPoint = New PointD(SharedLibrary.MathHelpers.FixAproximationError(value.X), SharedLibrary.MathHelpers.FixAproximationError(value.Y))
        End Set
    End Property

    Public Property StartPoint() As PointD Implements IComponent.StartPoint
        Get
            Return oStartPoint
        End Get
        Set(ByVal value As PointD)
            oStartPoint = New PointD(SharedLibrary.MathHelpers.FixAproximationError(value.X), SharedLibrary.MathHelpers.FixAproximationError(value.Y))
        End Set
    End Property

    Public ReadOnly Property ComponentType() As ComponentTypes Implements IComponent.ComponentType
        Get
            ' GetIntersectionPoints and Copy branch on this value.
            Return ComponentTypes.Line
        End Get
    End Property

    Public Property ComponentLocation() As ComponentLocations Implements IComponent.ComponentLocation
        Get
            Return Me.oComponentLocation
        End Get
        Set(ByVal value As ComponentLocations)
            Me.oComponentLocation = value
        End Set
    End Property

    Public Function GenerateGeneralPrimeList() As Controls.RenderControl.Primes.ADrawItems() Implements IComponent.GenerateGeneralPrimeList
        ' A line renders as exactly one prime.
        Return New ADrawItems() {Me.GeneratePrime}
    End Function

    Public Function GenerateSegment() As ParadigmPlus.ISegment Implements IComponent.GenerateSegment
        ' Unlike GenerateCompSeg, this builds the segment from coordinates only, with no width,
        ' colour or style.
        Return New LineSegment(CType(StartX, Single), CType(StartY, Single),
                               CType(EndX, Single), CType(EndY, Single))
    End Function

    Public Function GetAllPoints() As System.Collections.Generic.List(Of PointD) Implements IComponent.GetAllPoints
        Return New List(Of PointD)() From {StartPoint, EndPoint}
    End Function

    Public Function GetIntersectionPoints(ByVal CompairComponent As IComponent) As System.Collections.Generic.List(Of PointD) Implements IComponent.GetIntersectionPoints
        ' Only Line and Radius partners are handled; any other component type yields an empty
        ' list.
        GetIntersectionPoints = New List(Of PointD)(3)
        Select Case CompairComponent.ComponentType
            Case ComponentTypes.Line
                ' The ElseIf chain records at most one endpoint that touches the other line,
                ' testing the other line's ends before this line's.
                If IsPointOnLine(CompairComponent.StartPoint) = True Then
                    GetIntersectionPoints.Add(CompairComponent.StartPoint)
                ElseIf IsPointOnLine(CompairComponent.EndPoint) = True Then
                    GetIntersectionPoints.Add(CompairComponent.EndPoint)
                ElseIf CompairComponent.IsPointOnLine(Me.StartPoint) = True Then
                    GetIntersectionPoints.Add(Me.StartPoint)
                ElseIf CompairComponent.IsPointOnLine(Me.EndPoint) = True Then
                    GetIntersectionPoints.Add(Me.EndPoint)
                End If
                If GetIntersectionPoints.Count <= 0 Then
                    Dim ComponentsOnALine As Boolean = False
                    ' Marks the case where one line lies entirely on the other, which skips the
                    ' crossing calculation below.
                    If (IsPointOnLine(CompairComponent.StartPoint) AndAlso IsPointOnLine(CompairComponent.EndPoint)) OrElse
                       (CompairComponent.IsPointOnLine(StartPoint) AndAlso CompairComponent.IsPointOnLine(EndPoint)) _
                    Then : ComponentsOnALine = True : End If
                    If ComponentsOnALine = False Then
                        'Locates the intersection point of an unlimited length line
                        Dim P1 As PointD = Me.StartPoint, P2 As PointD = Me.EndPoint
                        Dim P3 As PointD = CompairComponent.StartPoint, P4 As PointD = CompairComponent.EndPoint
                        ' Ua is the fraction along P1→P2 where the two infinite lines cross. For
                        ' (0,0)-(2,0) against (1,-1)-(1,1), the numerator is 0·1 - 2·(-1) = 2 and
                        ' the denominator is 2·2 - 0·0 = 4, so Ua = 0.5, giving (1,0).
                        Dim Ua As Double = ((P4.X - P3.X) * (P1.Y - P3.Y) - (P4.Y - P3.Y) * (P1.X - P3.X)) /
                                           ((P4.Y - P3.Y) * (P2.X - P1.X) - (P4.X - P3.X) * (P2.Y - P1.Y))
                        Dim PotentialIntersectionPoint As New PointD(P1.X + Ua * (P2.X - P1.X), P1.Y + Ua * (P2.Y - P1.Y))
                        Dim PointExists As Boolean = False
                        For Each GPoint As PointD In GetIntersectionPoints
                            If Math.Abs(GPoint.X - PotentialIntersectionPoint.X) < 0.001 AndAlso Math.Abs(GPoint.Y - PotentialIntersectionPoint.Y) < 0.001 Then _
                                PointExists = True : Exit For
                        Next
                        ' The crossing of the infinite lines counts only if it lies on both finite
                        ' segments.
                        If PointExists = False AndAlso IsPointOnLine(PotentialIntersectionPoint) AndAlso
                           CompairComponent.IsPointOnLine(PotentialIntersectionPoint) Then GetIntersectionPoints.Add(PotentialIntersectionPoint)
                    End If

                    ' Computed points that match an endpoint under PointsAreEqual are replaced by
                    ' that endpoint's stored value, so callers get exact endpoint coordinates
                    ' rather than a recomputed approximation.
                    For i As Integer = 0 To GetIntersectionPoints.Count - 1
                        If SharedLibrary.MathHelpers.PointsAreEqual(StartPoint, GetIntersectionPoints.Item(i)) Then : GetIntersectionPoints.Item(i) = Me.StartPoint
                        ElseIf SharedLibrary.MathHelpers.PointsAreEqual(EndPoint, GetIntersectionPoints.Item(i)) Then : GetIntersectionPoints.Item(i) = Me.EndPoint
                        ElseIf SharedLibrary.MathHelpers.PointsAreEqual(CompairComponent.StartPoint, GetIntersectionPoints.Item(i)) Then : GetIntersectionPoints.Item(i) = CompairComponent.StartPoint
                        ElseIf SharedLibrary.MathHelpers.PointsAreEqual(CompairComponent.EndPoint, GetIntersectionPoints.Item(i)) Then : GetIntersectionPoints.Item(i) = CompairComponent.EndPoint
                        End If
                    Next
                End If

                ' Keeps the first of any points that PointsAreEqual treats as the same and removes
                ' the later ones.
                For i As Integer = 0 To GetIntersectionPoints.Count - 1
                    For r As Integer = i + 1 To GetIntersectionPoints.Count - 1
                        If SharedLibrary.MathHelpers.PointsAreEqual(GetIntersectionPoints.Item(i), GetIntersectionPoints.Item(r)) Then
                            GetIntersectionPoints.RemoveAt(r)
                        End If
                    Next
                Next


            Case ComponentTypes.Radius
                ' Line-to-arc intersection is handed to the RadiusComponent with this line as the
                ' argument.
                GetIntersectionPoints.AddRange(CType(CompairComponent, RadiusComponent).GetIntersectionPoints(Me))
        End Select
    End Function

    Public Function GetIntersectionPoints(ByVal CompairComponents() As IComponent) As System.Collections.Generic.List(Of PointD) Implements IComponent.GetIntersectionPoints
        ' Results from each component are appended in order; duplicates across different
        ' components are not merged.
        GetIntersectionPoints = New List(Of PointD)(3 * CompairComponents.Length)
        For Each Component As IComponent In CompairComponents
            GetIntersectionPoints.AddRange(Me.GetIntersectionPoints(Component))
        Next
    End Function

    Public Function IsPointOnLine(ByVal SourcePoint As PointD) As Boolean Implements IComponent.IsPointOnLine
        ' A point matching either end under PointsAreEqual counts as on the line without further
        ' tests.
        If SharedLibrary.MathHelpers.PointsAreEqual(StartPoint, SourcePoint) Or SharedLibrary.MathHelpers.PointsAreEqual(EndPoint, SourcePoint) Then
            Return True
        Else
            Dim LineLength As Double = SharedLibrary.MathHelpers.GetDistanceBetweenPoints(EndPoint, StartPoint)
            ' T is the projection of the point onto the infinite line, measured in line lengths
            ' from StartPoint. For (0,0)-(4,0) and the point (2,0), T = 8 / 16 = 0.5, so
            ' ClosestPoint is (2,0).
            Dim T As Double = ((SourcePoint.X - StartPoint.X) * (EndPoint.X - StartPoint.X) +
                               (SourcePoint.Y - StartPoint.Y) * (EndPoint.Y - StartPoint.Y)) / (LineLength * LineLength)
            Dim ClosestPoint As New PointD(StartPoint.X + T * (EndPoint.X - StartPoint.X), _
                                           StartPoint.Y + T * (EndPoint.Y - StartPoint.Y))
            ' A distance below 0.001 only proves the point is on the infinite line. The direction
            ' checks below then require it to lie within a quarter turn of the line's direction
            ' seen from the start, and within a quarter turn of the reversed direction seen from
            ' the end. This rejects points beyond either end, such as (6,0) for the line above.
            If SharedLibrary.MathHelpers.GetDistanceBetweenPoints(SourcePoint, ClosestPoint) < 0.001 Then
                Dim LineVector As VectorComponent = GetVector()
                Dim ReverseLineVector As VectorComponent = GetVector()
                Dim StartToPointVector As New VectorComponent
                Dim EndToPointVector As New VectorComponent
                ReverseLineVector.Direction += Math.PI
                StartToPointVector.GenerateFromStartPointEndPoint(StartPoint, SourcePoint)
                EndToPointVector.GenerateFromStartPointEndPoint(EndPoint, SourcePoint)
                ' A direction of 2π is normalised to 0 so that it compares correctly with the ±π/2
                ' window.
                If Math.Abs(LineVector.Direction - Math.PI * 2) < 0.001 Then LineVector.Direction = 0
                If Math.Abs(ReverseLineVector.Direction - Math.PI * 2) < 0.001 Then ReverseLineVector.Direction = 0
                If Math.Abs(StartToPointVector.Direction - Math.PI * 2) < 0.001 Then StartToPointVector.Direction = 0
                If Math.Abs(EndToPointVector.Direction - Math.PI * 2) < 0.001 Then EndToPointVector.Direction = 0
                If StartToPointVector.AbsoluteDirection > LineVector.AbsoluteDirection - Math.PI / 2 - 0.0001 AndAlso
                   StartToPointVector.AbsoluteDirection < LineVector.AbsoluteDirection + Math.PI / 2 + 0.0001 AndAlso
                   EndToPointVector.AbsoluteDirection > ReverseLineVector.AbsoluteDirection - Math.PI / 2 - 0.0001 AndAlso
                   EndToPointVector.AbsoluteDirection < ReverseLineVector.AbsoluteDirection + Math.PI / 2 + 0.0001 Then
                    Return True
                End If
            End If
            Return False
        End If
    End Function

    Public Function GetVector() As VectorComponent
        ' The vector runs from StartPoint to EndPoint; MidPoint, IsPointOnLine and
        ' GetPerpendicularNormalComponent depend on that direction.
        GetVector = New VectorComponent : GetVector.GenerateFromStartPointEndPoint(StartPoint, EndPoint)
    End Function

    Public Function GetTransformedComponent(ByVal ConversionMatrix As System.Drawing.Drawing2D.Matrix) As IComponent Implements IComponent.GetTransformedComponent
        ' Delegates with FlipMatrix set to False.
        Return Me.GetTransformedComponent(ConversionMatrix:=ConversionMatrix, FlipMatrix:=False)
    End Function

    Public Function GetTransformedComponent(ByVal ConversionMatrix As System.Drawing.Drawing2D.Matrix, ByVal FlipMatrix As Boolean) As IComponent Implements IComponent.GetTransformedComponent
        ' The copy keeps the ID and colour. The points pass through PointF, so the matrix works in
        ' Single precision before the setters round the results.
        Dim NewComponent As New LineComponent(Me)
        Dim NewPoints() As PointF = {StartPoint.GeneratePointF, EndPoint.GeneratePointF}
        ConversionMatrix.TransformPoints(NewPoints)
        NewComponent.StartPoint = New PointD(NewPoints(0)) : NewComponent.EndPoint = New PointD(NewPoints(1))
        Return NewComponent
    End Function

    Public Function GetPerpendicularNormalComponent(ByVal Magnitude As Double, ByVal Offset As Double) As LineComponent Implements IComponent.GetPerpendicularNormalComponent
        Dim V1 = GetVector()
        Dim V2 = New VectorComponent()
        Dim V3 = New VectorComponent()
        ' The new line starts at MidPoint shifted by Offset in the direction −π/2 from the line
        ' and runs Magnitude in the direction +π/2. It carries no ID, colour or location.
        V2.GenerateFromMagnitudeAndDirection(Magnitude, V1.Direction + Math.PI / 2)
        V3.GenerateFromMagnitudeAndDirection(Offset, V1.Direction - Math.PI / 2)
        Dim NewMidPoint = V3.GetDestinationPoint(MidPoint)
        Dim NewEndPoint = V2.GetDestinationPoint(NewMidPoint)
        Return New LineComponent(NewStartPoint:=NewMidPoint, NewEndPoint:=NewEndPoint)
    End Function

    Public Function GetXAMLPathString() As String Implements IComponent.GetXAMLPathString
        ' Y is negated to flip the axis for XAML, and invariant "F3" gives three decimals with a
        ' dot. For example, (1,2)-(3,4) becomes "M 1.000,-2.000 L 3.000,-4.000 ".
        Return "M " & Me.StartX.ToString("F3", System.Globalization.CultureInfo.InvariantCulture) & "," &
                      (Me.StartY * -1).ToString("F3", System.Globalization.CultureInfo.InvariantCulture) & " L " &
                      Me.EndX.ToString("F3", System.Globalization.CultureInfo.InvariantCulture) & "," &
                      (Me.EndY * -1).ToString("F3", System.Globalization.CultureInfo.InvariantCulture) & " "
    End Function

    Public Function GetDXFPathString(ByVal LayerName As String) As String Implements IComponent.GetDXFPathString
        ' Writes a DXF LINE entity as code/value pairs separated by CRLF. Code 0 gives the entity
        ' type, 100 the subclass markers, 8 the layer, and 62 the colour index from Color2ACI.
        Dim ACI As String = MyUtility.Color2ACI(Me.Color)
        Dim PathString As String = "  0" & Chr(13) & Chr(10) & "LINE" & Chr(13) & Chr(10) &
                                   "100" & Chr(13) & Chr(10) & "AcDbEntity" & Chr(13) & Chr(10) &
                                   "  8" & Chr(13) & Chr(10) & LayerName & Chr(13) & Chr(10) &
                                   " 62" & Chr(13) & Chr(10) & ACI & Chr(13) & Chr(10) &
                                   "100" & Chr(13) & Chr(10) & "AcDbLine" & Chr(13) & Chr(10)
        ' Codes 10 and 20 are the start X and Y, and 11 and 21 are the end X and Y, written with
        ' invariant culture at full precision.
        PathString &= " 10" & Chr(13) & Chr(10) & Me.StartX.ToString(System.Globalization.CultureInfo.InvariantCulture) & Chr(13) & Chr(10) &
                      " 20" & Chr(13) & Chr(10) & Me.StartY.ToString(System.Globalization.CultureInfo.InvariantCulture) & Chr(13) & Chr(10) &
                      " 11" & Chr(13) & Chr(10) & Me.EndX.ToString(System.Globalization.CultureInfo.InvariantCulture) & Chr(13) & Chr(10) &
                      " 21" & Chr(13) & Chr(10) & Me.EndY.ToString(System.Globalization.CultureInfo.InvariantCulture) & Chr(13) & Chr(10)
        Return PathString
    End Function

    Public Function Copy(ByVal SourceComponent As IComponent) As Boolean Implements IComponent.Copy
        ' ID and location are copied for any component type. The line-specific fields are copied
        ' only from a Line, and only then is True returned; for other types the function falls
        ' through to its default False.
        Me.ID = SourceComponent.ID : Me.ComponentLocation = SourceComponent.ComponentLocation
        If SourceComponent.ComponentType = ComponentTypes.Line Then
            Dim SourceLineComponent As LineComponent = SourceComponent
            Me.DefaultPrimeLineWidth = SourceLineComponent.DefaultPrimeLineWidth
            Me.DefaultPrimeLineStyle = SourceLineComponent.DefaultPrimeLineStyle
            Me.Color = SourceLineComponent.Color
            Me.KeepColorWhenSelected = SourceLineComponent.KeepColorWhenSelected
            ' These assignments go through the setters, so the source points are rounded again.
            Me.StartPoint = SourceLineComponent.StartPoint
            Me.EndPoint = SourceLineComponent.EndPoint
            Return True
        End If
    End Function

    Public Function UpdateStartPoint(ByVal NewPoint As PointD) As Boolean Implements IComponent.UpdateStartPoint
        ' Goes through the rounding setter and always reports success.
        Me.StartPoint = NewPoint : Return True
    End Function

    Public Function UpdateEndPoint(ByVal NewPont As PointD) As Boolean Implements IComponent.UpdateEndPoint
        ' Goes through the rounding setter and always reports success.
        Me.EndPoint = NewPont : Return True
    End Function

#End Region

#Region "Updated October 2010 - Serialization"

    Public Overrides Function GetSerialization(ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean) As String Implements IComponent.GetSerialization
        Dim XMLSerialization As New System.Text.StringBuilder
        ' XmlWriter.Create receives the settings from TormeVex.XmlSettingHelper;
        ' XMLSerialization.ToString() then returns whatever the writer produced under those
        ' settings.
        Dim XMLWriter As XmlWriter = XmlWriter.Create(XMLSerialization, TormeVex.XmlSettingHelper.GetSettings())
        ' Each member is a child element holding a single Value attribute, the shape that
        ' LoadSerialization reads back. ID, line width, style and KeepColorWhenSelected are not
        ' written.
        XMLWriter.WriteStartElement("LineComponent")
        XMLWriter.WriteStartElement("StartPoint") : XMLWriter.WriteAttributeString("Value", SharedLibrary.DrawingHelpers.PointDToString(Me.oStartPoint, System.Globalization.CultureInfo.InvariantCulture)) : XMLWriter.WriteEndElement()
        XMLWriter.WriteStartElement("EndPoint") : XMLWriter.WriteAttributeString("Value", SharedLibrary.DrawingHelpers.PointDToString(Me.oEndPoint, System.Globalization.CultureInfo.InvariantCulture)) : XMLWriter.WriteEndElement()
        ' The location is stored as its integer value and the colour as its ARGB integer.
        XMLWriter.WriteStartElement("ComponentLocation") : XMLWriter.WriteAttributeString("Value", CInt(Me.oComponentLocation).ToString) : XMLWriter.WriteEndElement()
        XMLWriter.WriteStartElement("Color") : XMLWriter.WriteAttributeString("Value", Me.oColor.ToArgb().ToString) : XMLWriter.WriteEndElement()
        XMLWriter.WriteEndElement()
        XMLWriter.Flush() : XMLWriter.Close()
        Return XMLSerialization.ToString()
    End Function

    Public Overrides Function LoadSerialization(ByVal ADPSerialization As String, ByVal CheckPKUpdate As Boolean) As String
        Dim tDoc As New XmlDocument
        ' LoadXml throws XmlException on malformed text; otherwise the root element is handed to
        ' the node overload.
        tDoc.LoadXml(ADPSerialization)
        Return Me.LoadSerialization(ADPNode:=tDoc.DocumentElement, CheckPKUpdate:=CheckPKUpdate)
    End Function

    Public Overrides Function LoadSerialization(ByVal ADPNode As System.Xml.XmlNode, ByVal CheckPKUpdate As Boolean) As String
        Dim ErrorMessage As String = ""
        ' A node with any other name leaves the instance unchanged and still returns an empty
        ' message.
        If ADPNode.Name = "LineComponent" Then
            For Each MemberNode As XmlNode In ADPNode.ChildNodes
                ' A missing Value attribute leaves MemberValue empty. For ComponentLocation or
                ' Color, that empty text fails the implicit integer conversion and throws
                ' InvalidCastException.
                Dim MemberValue As String = "" : If IsNothing(MemberNode.Attributes("Value")) = False Then MemberValue = MemberNode.Attributes("Value").Value
                Select Case MemberNode.Name
                    ' Points are written straight to the fields, so they skip
                    ' FixAproximationError. Unknown child elements are ignored.
                    Case "StartPoint" : Me.oStartPoint = SharedLibrary.DrawingHelpers.ParsePointD(MemberValue, System.Globalization.CultureInfo.InvariantCulture)
                    Case "EndPoint" : Me.oEndPoint = SharedLibrary.DrawingHelpers.ParsePointD(MemberValue, System.Globalization.CultureInfo.InvariantCulture)
                    Case "ComponentLocation" : Me.oComponentLocation = CType(MemberValue, ComponentLocations)
                    Case "Color" : Me.oColor = Color.FromArgb(MemberValue)
                End Select
            Next
        End If
        ' Nothing in this method ever sets ErrorMessage, so it is always returned as an empty
        ' string.
        Return ErrorMessage
    End Function


#End Region

End Class
