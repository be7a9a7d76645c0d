Imports WeltaRia
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Drawing

Partial Public Class SharedLibrary
    Inherits VSAPKLibrary

    Partial Public Class CalcComLengthHelpers
        Inherits VSACommon

        ' oCompSegs must be an array of CompSegments sorted counter-clockwise with respect to the same center
        '   oCompSegs() also must have line and rad segments subtypes set
        ' Output JoineryStartAngle & JoineryEndAngle on each segment, StartPoint & EndPoint
        '   CompLength for this pane is calculated from the OS
        '   RadiusBox, StartPoint, EndPoint, JoineryStartAngle & JoineryEndAngle, RadiusEndAngle & RadiusSweepAngle, Orientation, and Radius are all calculated to either technical or historical edge
        '    based on the OSRadius.
        ' IMPORTANT: Ok, the logic in this routine is difficult to follow. The best way to follow what's going on is to read the logic below and also follow along
        '    with a shop drawing open and with the pub includes open.
        Shared Function CalcCompLengths(ByVal oCompSegs() As CompSegment, Optional ByVal CS As CompSettings = Nothing) As CompSegment()
            Dim i As Integer
            Dim L2Segment As LineSegment
            Dim R2Segment As RadiusSegment
            Dim CurSeg As CompSegment
            Dim CPSeg As CompSegment
            Dim JAngle As Double
            Dim tLineSeg(1) As LineSegment
            Dim tRadSeg(1) As RadiusSegment
            Dim CornerPoint As WeltaRia.Point
            Dim CornerSettings(1) As Single
            Dim I2 As Integer
            Dim La As Double
            Dim Midline As Double
            Dim Length1 As Double
            Dim Length2 As Double
            Dim Length3 As Double
            ' This has the same bounds as the input. A Nothing array makes UBound throw here.
            Dim CompSegs(UBound(oCompSegs)) As CompSegment
            Dim StartX As Single
            Dim EndX As Single
            Dim StartY As Single
            Dim EndY As Single
            Dim SegStartX As Single
            Dim SegStartY As Single
            Dim SegEndX As Single
            Dim SegEndY As Single
            Dim iResult As Boolean
            Dim oLineCompSegs() As CompSegment
            Dim Si As Integer

            ' Clone the CompSegments - we need to modify fields, but we don't want to modify the ones that were passed in
            For i = 0 To UBound(oCompSegs)
                ' Only Orientation and the segment are carried over. Every other field starts at
                ' its default and is worked out below. Each input must have Seg, LineSeg or RadSeg
                ' set, or the type check below fails on Nothing.
                CompSegs(i).Orientation = oCompSegs(i).Orientation
                ' Load radius & line segs from line & radius comp segment subtypes into a shadow array in order
                '   to create a second line segment (which has a reference back to the original line segment).
                '   We need to do this because the code below has an assumption (which shouldn't have been made)
                '   that the line segment referenced from a line type comp segment will not be referenced from
                '   another line type comp segment - when we create additional lineComp segs from existing
                '   lineComp segs, we create new line segments to maintain that relashionship
                '   -- actually, unless we create new line segs, we lose the assosiation with the shop drawing - which is bad.
                '   However, we need to change the lines of the main (shop drawing) line segment, so we need to generate a new
                '   line base on the painted lineSeg instead of the orphan radcompSeg or lineCompSeg.  This is so
                '   that we don't have to recreate the lines as those are the main lines that we paint off of in the
                '   board editor
                'NOTE: there is no need to load black start points here.  Not checking for those in this routine.
                If oCompSegs(i).Seg IsNot Nothing Then
                    If oCompSegs(i).Seg.SegmentType = SegmentTypes.LineSeg Then
                        L2Segment = CType(oCompSegs(i).Seg, LineSegment)
                        CompSegs(i).LineSeg = New LineSegment(L2Segment.StartX, L2Segment.StartY, L2Segment.EndX, L2Segment.EndY)
                        CompSegs(i).Seg = CompSegs(i).LineSeg
                        ' This writes into the caller's array, since a ByVal array still shares
                        ' its elements. LineSeg and Seg are made to agree on the caller's own
                        ' segment, never on the copy.
                        oCompSegs(i).LineSeg = CType(oCompSegs(i).Seg, LineSegment)
                    Else
                        R2Segment = CType(oCompSegs(i).Seg, RadiusSegment)
                        CompSegs(i).RadSeg = New RadiusSegment(R2Segment.Radius, R2Segment.CenterX, R2Segment.CenterY, R2Segment.StartAngle, R2Segment.EndAngle)
                        CompSegs(i).Seg = CompSegs(i).RadSeg
                        oCompSegs(i).RadSeg = CType(oCompSegs(i).Seg, RadiusSegment)
                    End If
                ElseIf oCompSegs(i).LineSeg IsNot Nothing Then
                    CompSegs(i).LineSeg = New LineSegment(oCompSegs(i).LineSeg.StartX, oCompSegs(i).LineSeg.StartY, oCompSegs(i).LineSeg.EndX, oCompSegs(i).LineSeg.EndY)
                    CompSegs(i).Seg = CompSegs(i).LineSeg
                    oCompSegs(i).Seg = oCompSegs(i).LineSeg
                ElseIf oCompSegs(i).RadSeg IsNot Nothing Then
                    CompSegs(i).RadSeg = New RadiusSegment(oCompSegs(i).RadSeg.Radius, oCompSegs(i).RadSeg.CenterX, oCompSegs(i).RadSeg.CenterY, oCompSegs(i).RadSeg.StartAngle, oCompSegs(i).RadSeg.EndAngle)
                    CompSegs(i).Seg = CompSegs(i).RadSeg
                    oCompSegs(i).Seg = oCompSegs(i).RadSeg
                End If
            Next i

            For i = 0 To UBound(CompSegs)
                ' Set the cut angles to -1. If the cutting tool changes the cut angles, then they will be painted at that angle.
                ' The painter decided the -1 would mean paint it vertically, so use -1.
                CompSegs(i).StartCutAngle = -1
                CompSegs(i).EndCutAngle = -1
                ' Set the radii (IN & OS) and line segments
                If CompSegs(i).Seg.SegmentType = SegmentTypes.LineSeg Then
                    CompSegs(i).LineSeg = CType(CompSegs(i).Seg, LineSegment)
                Else
                    CompSegs(i).RadSeg = CType(CompSegs(i).Seg, RadiusSegment)
                    ' A positive EndAngle moves the outer and inner edges away from the centre;
                    ' otherwise they move toward it. E.g. Radius 20, HeadO 1, HeadT 2 gives OS 23
                    ' and IS 21, or 17 and 19.
                    If CompSegs(i).RadSeg.EndAngle > 0 Then
                        CompSegs(i).OSRadius = CompSegs(i).RadSeg.Radius + CS.HeadO + CS.HeadT
                        CompSegs(i).ISRadius = CompSegs(i).RadSeg.Radius + CS.HeadO
                    Else
                        CompSegs(i).OSRadius = CompSegs(i).RadSeg.Radius - CS.HeadO - CS.HeadT
                        CompSegs(i).ISRadius = CompSegs(i).RadSeg.Radius - CS.HeadO
                    End If
                End If
                ' Segment 0 pairs with the last one, which closes the outline.
                If i = 0 Then
                    I2 = UBound(CompSegs)
                Else
                    I2 = i - 1
                End If
                CPSeg = CompSegs(I2)
                ' at this point:
                '   1)  if both the start segment and the end segment are lines, then calc the joint angle using a little trigonomotry
                '   2)  if one is a radius and one is a line, then substitute the center of the radius for a point on the line
                '           and then calc the joint angle between the end of line 1 & center of radius,
                '           the start of line 2 (which is the center of the radius) & the center of the radius (this point will be the center)
                If CompSegs(i).Seg.SegmentType = SegmentTypes.LineSeg And CPSeg.Seg.SegmentType = SegmentTypes.LineSeg Then
                    ' This branch is reached only for a line following a line. Two arcs in a row
                    ' match neither branch, so their joinery angles keep the 0 the fresh array
                    ' starts with.
                    tLineSeg(0) = CType(CPSeg.Seg, LineSegment)
                    tLineSeg(1) = CompSegs(i).LineSeg
                    Length1 = Math.Sqrt(((tLineSeg(0).StartX - tLineSeg(0).EndX) ^ 2) + ((tLineSeg(0).StartY - tLineSeg(0).EndY) ^ 2))
                    Length2 = Math.Sqrt(((tLineSeg(1).StartX - tLineSeg(1).EndX) ^ 2) + ((tLineSeg(1).StartY - tLineSeg(1).EndY) ^ 2))
                    Length3 = Math.Sqrt(((tLineSeg(0).StartX - tLineSeg(1).EndX) ^ 2) + ((tLineSeg(0).StartY - tLineSeg(1).EndY) ^ 2))
                    ' This is the law of cosines at the shared vertex. It assumes the previous
                    ' line ends where this one starts and that both lines have non-zero length.
                    ' E.g. (0,0)-(10,0) then (10,0)-(10,10) give sides 10, 10 and √200, so acos 0
                    ' = π/2. Collinear lines give π.
                    JAngle = Math.Acos(((Length1 ^ 2) + (Length2 ^ 2) - (Length3 ^ 2)) / (2 * Length1 * Length2))
                    CompSegs(i).JoineryStartAngle = JAngle
                    CompSegs(I2).JoineryEndAngle = JAngle
                ElseIf CompSegs(i).Seg.SegmentType = SegmentTypes.LineSeg Or CPSeg.Seg.SegmentType = SegmentTypes.LineSeg Then
                    If CompSegs(i).Seg.SegmentType = SegmentTypes.RadSeg Then
                        tRadSeg(0) = CType(CompSegs(i).Seg, RadiusSegment)
                        tLineSeg(0) = CType(CPSeg.Seg, LineSegment)
                    Else
                        tRadSeg(0) = CType(CPSeg.Seg, RadiusSegment)
                        tLineSeg(0) = CType(CompSegs(i).Seg, LineSegment)
                    End If

                    Length1 = Math.Sqrt(((tLineSeg(0).StartX - tLineSeg(0).EndX) ^ 2) + ((tLineSeg(0).StartY - tLineSeg(0).EndY) ^ 2))
                    If CompSegs(i).Seg.SegmentType = SegmentTypes.RadSeg Then
                        ' The line comes before the arc here, so the joint is the line's end.
                        ' Length2 runs from the centre to the joint.
                        Length2 = Math.Sqrt(((tRadSeg(0).CenterX - tLineSeg(0).EndX) ^ 2) + ((tRadSeg(0).CenterY - tLineSeg(0).EndY) ^ 2))
                        Length3 = Math.Sqrt(((tRadSeg(0).CenterX - tLineSeg(0).StartX) ^ 2) + ((tRadSeg(0).CenterY - tLineSeg(0).StartY) ^ 2))
                        JAngle = Math.Acos(((Length1 ^ 2) + (Length2 ^ 2) - (Length3 ^ 2)) / (2 * Length1 * Length2))
                        Midline = DrawingHelpers.GetAngle(tRadSeg(0).CenterX, tRadSeg(0).CenterY, tLineSeg(0).EndX, tLineSeg(0).EndY)
                        ' The arc's tangent at the joint is perpendicular to the radius, so the
                        ' joint angle is a quarter turn plus or minus the line-to-centre angle.
                        ' Which way depends on the direction from the centre to the joint. The
                        ' branch below flips the signs because there the joint is at the line's
                        ' start.
                        If Midline > (Math.PI / 2) Then
                            JAngle = (Math.PI / 2) + JAngle
                        Else
                            JAngle = (Math.PI / 2) - JAngle
                        End If
                    Else
                        Length2 = Math.Sqrt(((tRadSeg(0).CenterX - tLineSeg(0).StartX) ^ 2) + ((tRadSeg(0).CenterY - tLineSeg(0).StartY) ^ 2))
                        Length3 = Math.Sqrt(((tRadSeg(0).CenterX - tLineSeg(0).EndX) ^ 2) + ((tRadSeg(0).CenterY - tLineSeg(0).EndY) ^ 2))
                        JAngle = Math.Acos(((Length1 ^ 2) + (Length2 ^ 2) - (Length3 ^ 2)) / (2 * Length1 * Length2))
                        Midline = DrawingHelpers.GetAngle(tRadSeg(0).CenterX, tRadSeg(0).CenterY, tLineSeg(0).StartX, tLineSeg(0).StartY)
                        If Midline > (Math.PI / 2) Then
                            JAngle = (Math.PI / 2) - JAngle
                        Else
                            JAngle = (Math.PI / 2) + JAngle
                        End If
                    End If
                    CompSegs(i).JoineryStartAngle = JAngle
                    CompSegs(I2).JoineryEndAngle = JAngle
                End If
            Next i
            ' Set the maximum required overhang to be the overhang used.
            If CS.SideO <> 0.0 And CS.LeftSideO = 0.0 And CS.RightSideO = 0.0 Then
                CS.LeftSideO = CS.SideO
                CS.RightSideO = CS.SideO
                CS.LeftSideT = CS.SideT
                CS.RightSideT = CS.SideT
            End If
            ' Now set the corner points. Try to use an existing point associated with a line segment. This will only
            '  be possible if 2 line segments meet. If a radius is involved, then create new points. Also calculate the
            '  comp length for each side at this point.

            Dim DrawingAngle1 As Double
            Dim DrawingAngle2 As Double
            Dim SweepAngle As Double
            For i = 0 To UBound(CompSegs)
                CurSeg = CompSegs(i)
                If i = 0 Then
                    CPSeg = CompSegs(UBound(CompSegs))
                Else
                    CPSeg = CompSegs(i - 1)
                End If
                ' Pass the Comp Segment this comp seg joins onto
                CornerSettings = GetSettings(CurSeg, CPSeg, CS, False)
                ' In both calls, index 0 of CornerSettings goes with CurSeg and index 1 with the
                ' neighbour. Only the segment order flips, so the earlier segment in the outline
                ' always comes first.
                CornerPoint = GetConnectionLoc(CPSeg, CurSeg, CornerSettings(1), CornerSettings(0))
                CurSeg.StartPoint = CornerPoint
                If CurSeg.Seg.SegmentType = SegmentTypes.RadSeg Then
                    DrawingAngle1 = DrawingHelpers.GetAngle(CurSeg.RadSeg.CenterX, CurSeg.RadSeg.CenterY, CornerPoint.X, CornerPoint.Y)
                    ' The start corner goes into RadiusEndAngle and the end corner into
                    ' RadiusStartAngle. GetSweepAngle reads both, so this must be set before the
                    ' end corner is handled.
                    CurSeg.RadiusEndAngle = DrawingAngle1
                End If
                If i = UBound(CompSegs) Then
                    CPSeg = CompSegs(0)
                Else
                    CPSeg = CompSegs(i + 1)
                End If
                ' Pass the Comp Segment this comp seg joins onto
                CornerSettings = GetSettings(CurSeg, CPSeg, CS, True)
                CornerPoint = GetConnectionLoc(CurSeg, CPSeg, CornerSettings(0), CornerSettings(1))
                CurSeg.EndPoint = CornerPoint
                If CurSeg.Seg.SegmentType = SegmentTypes.RadSeg Then
                    DrawingAngle2 = DrawingHelpers.GetAngle(CurSeg.RadSeg.CenterX, CurSeg.RadSeg.CenterY, CornerPoint.X, CornerPoint.Y)
                    CurSeg.RadiusStartAngle = DrawingAngle2
                    CurSeg.RadiusSweepAngle = GetSweepAngle(CurSeg.RadSeg.EndAngle, CurSeg.RadiusStartAngle, CurSeg.RadiusEndAngle)
                End If
                If CurSeg.Seg.SegmentType = SegmentTypes.LineSeg Then
                    JAngle = DrawingHelpers.GetAngle(CurSeg.LineSeg)
                    La = Math.Sqrt(((CurSeg.EndPoint.X - CurSeg.StartPoint.X) ^ 2) + ((CurSeg.EndPoint.Y - CurSeg.StartPoint.Y) ^ 2))
                    Midline = Math.Abs(DrawingHelpers.GetAngle(CurSeg.StartPoint.X, CurSeg.StartPoint.Y, CurSeg.EndPoint.X, CurSeg.EndPoint.Y) - JAngle)
                    ' The corner-to-corner distance is projected onto the line's direction. E.g.
                    ' corners 10 apart on a chord 0.1 rad off the line give 10 × cos 0.1 ≈ 9.95.
                    ' Cosine ignores the sign of the difference. Corners in reverse order give
                    ' about −10.
                    CurSeg.CompLength = La * Math.Cos(Midline)
                Else
                    SweepAngle = CurSeg.RadiusSweepAngle
                    ' Arc length is OSRadius times the sweep, e.g. 23 × 0.5 = 11.5. It is positive
                    ' only when the sweep has the same sign as RadSeg.EndAngle; otherwise it is
                    ' negative so the filter below drops it.
                    If (CurSeg.RadSeg.EndAngle < 0 And SweepAngle < 0) Or (CurSeg.RadSeg.EndAngle >= 0 And SweepAngle >= 0) Then
                        CurSeg.CompLength = Math.Abs(CurSeg.OSRadius * SweepAngle)
                    Else
                        CurSeg.CompLength = -Math.Abs(CurSeg.OSRadius * SweepAngle)
                    End If
                    CurSeg.RadiusBox = GetArcWidthHeight(CurSeg.RadSeg.CenterX, CurSeg.RadSeg.CenterY, CurSeg.OSRadius, CurSeg.RadiusStartAngle, CurSeg.RadiusSweepAngle)
                End If
                ' CompSegment is a value type, since the new array's elements are written to above
                ' without New. CurSeg is therefore a copy, and every change made to it in this
                ' loop is lost unless it is written back here.
                CompSegs(i) = CurSeg
            Next i

            ' set the orientation on all line segments
            For i = 0 To UBound(CompSegs)
                If CompSegs(i).Seg.SegmentType = SegmentTypes.LineSeg Then
                    If CompSegs(i).Orientation = Orientation.Diagonal Then
                        ' Only Diagonal lines change, and only when the ends differ in X by less
                        ' than 0.03125 either way. Such lines become Vertical whichever way they run in Y.
                        ' Other orientations stay as given.
                        If (CompSegs(i).LineSeg.StartX + 0.03125 > CompSegs(i).LineSeg.EndX) And (CompSegs(i).LineSeg.StartX - 0.03125 < CompSegs(i).LineSeg.EndX) Then
                            CompSegs(i).Orientation = Orientation.Vertical
                        End If
                    End If
                End If
            Next i

            ' Get the min/max x,y values in order to set the pane's OAWidth & OAHeight
            '  form the bounding rect around this pane at the OS plane
            For i = 0 To UBound(CompSegs)
                ' Lines never set OSRadius, so it stays 0 and their corner points are used. Arcs
                ' use their box from GetArcWidthHeight. An arc whose OSRadius is not positive is
                ' also measured by its corners.
                If CompSegs(i).OSRadius > 0 Then
                    SegStartX = CompSegs(i).RadiusBox.StartPoint.X
                    SegStartY = CompSegs(i).RadiusBox.StartPoint.Y
                    SegEndX = CompSegs(i).RadiusBox.EndPoint.X
                    SegEndY = CompSegs(i).RadiusBox.EndPoint.Y
                Else
                    SegStartX = CompSegs(i).StartPoint.X
                    SegStartY = CompSegs(i).StartPoint.Y
                    SegEndX = CompSegs(i).EndPoint.X
                    SegEndY = CompSegs(i).EndPoint.Y
                End If
                If i = 0 Then
                    StartX = SegStartX
                    StartY = SegStartY
                    EndX = SegEndX
                    EndY = SegEndY
                End If

                If StartX > SegStartX Then StartX = SegStartX
                If StartX > SegEndX Then StartX = SegEndX
                If EndY < SegStartY Then EndY = SegStartY
                If EndY < SegEndY Then EndY = SegEndY

                If EndX < SegStartX Then EndX = SegStartX
                If EndX < SegEndX Then EndX = SegEndX
                If StartY > SegStartY Then StartY = SegStartY
                If StartY > SegEndY Then StartY = SegEndY
            Next i
            ' iResult is True whenever there is at least one segment. With empty input every loop
            ' is skipped, no size is set and an empty array comes back.
            iResult = False
            For i = 0 To UBound(CompSegs)
                iResult = True
            Next i
            If iResult = True Then
                ' Only the first segment carries the pane's overall size. After a recursive call
                ' this is the first surviving segment.
                CompSegs(0).OAWidth = EndX - StartX
                CompSegs(0).OAHeight = EndY - StartY
            End If

            ' remove any zero length segments from comp segment list
            ReDim oLineCompSegs(0)
            Si = 0
            For i = 0 To UBound(CompSegs)
                ' Negative lengths are dropped along with zero ones. These come from an arc swept
                ' against the sign of its EndAngle, or a line whose corners come out reversed.
                If CompSegs(i).CompLength > 0 Then
                    ReDim Preserve oLineCompSegs(Si)
                    oLineCompSegs(Si) = CompSegs(i)
                    Si = Si + 1
                End If
            Next
            ' This runs again only when something was dropped and at least two segments survive.
            ' With one survivor or none, UBound of oLineCompSegs is 0, so the unfiltered array is
            ' returned with its zero and negative lengths. The survivors now meet different
            ' neighbours, so corners, joinery angles and lengths must all be redone. Each call has
            ' fewer segments, so the recursion ends.
            If UBound(CompSegs) <> UBound(oLineCompSegs) Then
                If UBound(oLineCompSegs) > 0 Then
                    CompSegs = CalcCompLengths(oLineCompSegs, CS)
                End If
            End If
            Return CompSegs
        End Function


        ' Note that though StartAngle & EndAngle could be defined from -inf to +inf, in this routine they are assumed to be positive
        '   so that this function returns the minimum x,y & maximum x,y values encompassing the arc at this angle
        Public Shared Function GetArcWidthHeight(ByVal CenterX As Single, ByVal CenterY As Single, ByVal Radius As Single, ByVal StartAngle As Double, ByVal ArcAngle As Double) As RadiusBox
            ' Returns the arc's bounding box: StartPoint holds the minimum X and Y, and EndPoint
            ' the maximum, narrowed to Single.
            Dim EndAngle As Double
            Dim X2 As Double
            Dim Y2 As Double
            Dim X As Double
            Dim Y As Double
            Dim Ang1 As Double
            Dim Ang2 As Double
            Dim UseAngle As Double

            ' A negative sweep is turned into the same arc swept forward. E.g. start 1.0 with
            ' sweep −0.5 becomes start 0.5 with sweep 0.5, ending at 1.0.
            If ArcAngle < 0 Then
                StartAngle = StartAngle + ArcAngle
                ArcAngle = Math.Abs(ArcAngle)
            End If
            EndAngle = StartAngle + ArcAngle
            ' Only one turn is added, so a start below −2π stays negative. After this EndAngle can
            ' pass 2π, which is why the tests below also check 2π, 5π/2 and 7π/2.
            If StartAngle < 0 Then
                StartAngle = StartAngle + (2 * Math.PI)
                EndAngle = EndAngle + (2 * Math.PI)
            End If
            If (StartAngle <= Math.PI And EndAngle >= Math.PI) Or (StartAngle <= 3 * Math.PI And EndAngle >= 3 * Math.PI) Then
                X = CenterX - Radius
            Else
                Ang1 = Math.Abs(Math.PI - StartAngle)
                Ang2 = Math.Abs(Math.PI - EndAngle)
                If Ang1 < Ang2 Then UseAngle = Ang1 Else UseAngle = Ang2
                ' The arc does not pass π, so its lower X is at whichever end lies nearer π.
                X = CenterX - (Radius * Math.Cos(UseAngle))
            End If
            If (StartAngle <= 2 * Math.PI And EndAngle >= 2 * Math.PI) Then
                X2 = CenterX + Radius
            Else
                If StartAngle > Math.PI Then
                    Ang1 = 2 * Math.PI - StartAngle
                Else
                    Ang1 = StartAngle
                End If
                If EndAngle > Math.PI Then
                    Ang2 = 2 * Math.PI - EndAngle
                Else
                    Ang2 = EndAngle
                End If
                If Ang1 < Ang2 Then UseAngle = Ang1 Else UseAngle = Ang2
                ' The arc does not pass 2π, so its higher X is at whichever end lies nearer 0 or
                ' 2π.
                X2 = CenterX + (Radius * Math.Cos(UseAngle))
            End If
            ' An arc spanning 3π/2, or 7π/2 once it wraps past 2π, holds the circle's lowest
            ' point.
            If (StartAngle < ((3 * Math.PI) / 2) And EndAngle > ((3 * Math.PI) / 2)) _
              Or (StartAngle < ((7 * Math.PI) / 2) And EndAngle > ((7 * Math.PI) / 2)) Then
                Y = CenterY - Radius
            Else
                If StartAngle < (Math.PI / 2) Then
                    Ang1 = (Math.PI / 2) + StartAngle
                ElseIf StartAngle > ((3 * Math.PI) / 2) Then
                    Ang1 = StartAngle - ((3 * Math.PI) / 2)
                Else
                    Ang1 = (2 * Math.PI) - (StartAngle - (Math.PI / 2))
                End If
                If EndAngle < (Math.PI / 2) Then
                    Ang2 = (Math.PI / 2) + EndAngle
                ElseIf EndAngle > ((3 * Math.PI) / 2) Then
                    Ang2 = EndAngle - ((3 * Math.PI) / 2)
                Else
                    Ang2 = ((3 * Math.PI) / 2) - EndAngle
                End If
                If Ang1 < Ang2 Then UseAngle = Ang1 Else UseAngle = Ang2
                Y = CenterY - (Radius * Math.Cos(UseAngle))
            End If
            ' An arc spanning π/2, or 5π/2 once it wraps past 2π, holds the circle's highest
            ' point.
            If (StartAngle <= (Math.PI / 2) And EndAngle >= (Math.PI / 2)) _
              Or (StartAngle <= ((5 * Math.PI) / 2) And EndAngle >= ((5 * Math.PI) / 2)) Then
                Y2 = CenterY + Radius
            Else
                If StartAngle <= (Math.PI / 2) Then
                    Ang1 = (Math.PI / 2) - StartAngle
                ElseIf StartAngle >= ((3 * Math.PI) / 2) Then
                    Ang1 = ((5 * Math.PI) / 2) - StartAngle
                Else
                    Ang1 = StartAngle - (Math.PI / 2)
                End If

                If EndAngle <= (Math.PI / 2) Then
                    Ang2 = (Math.PI / 2) - EndAngle
                ElseIf EndAngle >= ((3 * Math.PI) / 2) Then
                    Ang2 = ((5 * Math.PI) / 2) - EndAngle
                Else
                    Ang2 = EndAngle - (Math.PI / 2)
                End If
                If Ang1 < Ang2 Then UseAngle = Ang1 Else UseAngle = Ang2
                Y2 = CenterY + (Radius * Math.Cos(UseAngle))
            End If
            Dim r As RadiusBox
            Dim oPoint As New WeltaRia.Point
            oPoint.X = CSng(X)
            oPoint.Y = CSng(Y)
            r.StartPoint = oPoint
            oPoint = New WeltaRia.Point
            oPoint.X = CSng(X2)
            oPoint.Y = CSng(Y2)
            r.EndPoint = oPoint
            Return r
        End Function


    End Class

End Class
