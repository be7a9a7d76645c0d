''' <summary>
''' Turns a closed loop of line and arc segments into surround members that sit at set offsets from
''' it, and either draws them or returns them as grille bars. The entry points label each segment
''' with an Orientation through GetCompSegments. They then run CalcCompLengths once with negated
''' offsets and once with width minus offset, and pair the two results into closed outlines.
''' CalcCompLengths fills in joinery angles around the whole loop first, because GetSettings reads
''' them when it picks each joint's offsets from CompSettings. GetConnectionLoc then offsets both
''' neighbours and intersects them through Fillet. The other shared helpers intersect lines, arcs
''' and circles, test points against them, trim line/arc pairs and compute bounding boxes.
''' </summary>
Public Class DrawSurroundRoutines

#Region " Enumerations "
    ''' <summary>
    ''' How two meeting members are joined. GetSettings reads the value stored in CompSettings for
    ''' the kind of joint and, for each member, returns either its offset alone (O) or its offset
    ''' plus thickness (O+T). A variable of this type that is declared without a value starts as
    ''' Miter, the value 0, and GetSettings relies on that when no branch assigns a construction.
    ''' </summary>
    Public Enum ConstructionType
        Miter
        LapSillThrough
        LapHeadThrough
        LapSideThrough
        LapThroughClockwise
    End Enum

    ''' <summary>
    ''' The role a segment plays in the outline. GetSettings branches on None, Sill, LeftSide,
    ''' RightSide, Head, LeftStepHead, RightStepHead and OctagonHead; the other members are not
    ''' tested anywhere in this file. None is the default value, so any entry that GetCompSegments
    ''' does not label keeps None.
    ''' </summary>
    Public Enum Orientation
        None
        Sill
        LeftSide
        Head
        RightSide
        LeftStepHead
        RightStepHead
        OctagonHead
        Bottom
        Top
        Left
        TopLeft
        BottomLeft
        Right
        Vertical
        Diagleft
        Diagright
        Horizontal
        LHS
        RHS
        LeftHead
        RightHead
        LHRail
        RHRail
    End Enum

#End Region

#Region " Structures "
    ''' <summary>
    ''' Working record for one member of the surround. The caller fills Seg (or LineSeg/RadSeg) and
    ''' Orientation. CalcCompLengths fills the joinery and cut angles, corner points, lengths, radii
    ''' and arc angles, and writes the overall extents on index 0 only.
    ''' </summary>
    Public Structure CompSegment
        Public SegList As SegmentList
        ''' <summary>
        ''' The segment being worked on. CalcCompLengths and GetConnectionLoc keep LineSeg or RadSeg
        ''' pointing at this same object, chosen by Seg.SegmentType, so the typed fields can be read
        ''' without casting.
        ''' </summary>
        Public Seg As ISegment
        ''' <summary>
        ''' Set by the caller, usually through GetCompSegments, and read by GetSettings to choose
        ''' offsets; CalcCompLengths may relabel a near-vertical head line as a side.
        ''' </summary>
        Public Orientation As Orientation
        ''' <summary>
        ''' Typed view of Seg when it is a line. It stays Nothing for arcs unless the caller set it,
        ''' and the code below tests for Nothing to tell the two kinds apart.
        ''' </summary>
        Public LineSeg As LineSegment
        ''' <summary>
        ''' Typed view of Seg when it is an arc, with a centre, a radius, a start angle and a signed
        ''' sweep stored in EndAngle.
        ''' </summary>
        Public RadSeg As RadiusSegment
        ''' <summary>
        ''' Interior angle, in radians, at the joint with the previous member in loop order, found
        ''' with the law of cosines. Radius/radius joints leave it at 0.
        ''' </summary>
        Public JoineryStartAngle As Double
        ''' <summary>
        ''' Interior angle at the joint with the next member. It is the same value that is stored as
        ''' that member's JoineryStartAngle.
        ''' </summary>
        Public JoineryEndAngle As Double
        ''' <summary>
        ''' CalcCompLengths sets both cut angles to -1, meaning "not set". GetSettings fills
        ''' StartCutAngle first and fills EndCutAngle once StartCutAngle is 0 or more.
        ''' </summary>
        Public StartCutAngle As Double
        Public EndCutAngle As Double
        ''' <summary>
        ''' Corner with the previous member after both were offset, as returned by GetConnectionLoc.
        ''' </summary>
        Public StartPoint As Point
        ''' <summary>
        ''' Corner with the next member after both were offset.
        ''' </summary>
        Public EndPoint As Point
        ''' <summary>
        ''' For lines, the corner-to-corner distance projected onto the source line's direction. For
        ''' arcs, OSRadius times the sweep, negative when the sweep has turned against the source
        ''' arc. CalcCompLengths drops every entry whose length is not positive.
        ''' </summary>
        Public CompLength As Double
        ''' <summary>
        ''' Outer radius of an arc member: the source radius plus HeadO+HeadT for a positive sweep,
        ''' or minus it for a negative sweep. Lines leave it at 0, and later code treats OSRadius
        ''' &gt; 0 as meaning "this member is an arc".
        ''' </summary>
        Public OSRadius As Single
        ''' <summary>
        ''' Radius offset by HeadO alone, following the same sign rule as OSRadius.
        ''' </summary>
        Public ISRadius As Single
        ''' <summary>
        ''' Set from the angle of EndPoint as seen from the arc centre; it is paired with
        ''' RadiusEndAngle to give RadiusSweepAngle.
        ''' </summary>
        Public RadiusStartAngle As Double
        ''' <summary>
        ''' Set from the angle of StartPoint as seen from the arc centre.
        ''' </summary>
        Public RadiusEndAngle As Double
        ''' <summary>
        ''' RadiusEndAngle minus RadiusStartAngle, shifted by whole turns in GetSweepAngle so that
        ''' its sign matches the source arc's sweep.
        ''' </summary>
        Public RadiusSweepAngle As Double
        ''' <summary>
        ''' Width of the box around all members. Only index 0 carries the four overall values.
        ''' </summary>
        Public OAWidth As Single
        Public OAHeight As Single
        ''' <summary>
        ''' Minimum X of the overall box; the Sub overload of DrawSurround hands it to the glass as
        ''' DOStartX.
        ''' </summary>
        Public OAStartX As Single
        ''' <summary>
        ''' Minimum Y of the overall box; the Sub overload of DrawSurround hands it to the glass as
        ''' DOStartY.
        ''' </summary>
        Public OAStartY As Single
        ''' <summary>
        ''' Box around the outer arc (at OSRadius) between the corner angles. Lines leave it empty.
        ''' </summary>
        Public RadiusBox As RadiusBox
    End Structure

    ''' <summary>
    ''' Axis-aligned box: StartPoint holds the minimum X and Y, EndPoint the maximum X and Y.
    ''' </summary>
    Public Structure RadiusBox
        Public StartPoint As Point
        Public EndPoint As Point
    End Structure
    ''' <summary>
    ''' Per-side offsets and construction choices that GetSettings reads. Each O is a member's
    ''' offset from the source loop and each T is its thickness; at a joint a member contributes
    ''' either O or O+T. Both DrawSurround overloads set only O values, so within them every T is 0
    ''' and every ConstructionType is Miter.
    ''' </summary>
    Public Structure CompSettings
        ''' <summary>
        ''' Both DrawSurround overloads pass the negated distance from the base outline for the
        ''' first pass, and width minus that distance for the second.
        ''' </summary>
        Public SillO As Single
        ''' <summary>
        ''' Default side offset. CalcCompLengths copies it into LeftSideO and RightSideO only when
        ''' SideO is non-zero and both of those are 0; the GrilleBarList overload of DrawSurround
        ''' sets only this one.
        ''' </summary>
        Public SideO As Single
        ''' <summary>
        ''' Offset of a LeftSide member. The Sub overload of DrawSurround sets it, and RightSideO,
        ''' directly.
        ''' </summary>
        Public LeftSideO As Single
        Public RightSideO As Single
        ''' <summary>
        ''' Offset for head members. CalcCompLengths also uses it for the OSRadius and ISRadius of
        ''' every arc, whatever the arc's Orientation.
        ''' </summary>
        Public HeadO As Single
        ''' <summary>
        ''' Added to SillO at joints where GetSettings uses the sill's full depth.
        ''' </summary>
        Public SillT As Single
        ''' <summary>
        ''' Copied into LeftSideT and RightSideT together with SideO when the side defaults are
        ''' applied.
        ''' </summary>
        Public SideT As Single
        Public LeftSideT As Single
        Public RightSideT As Single
        ''' <summary>
        ''' Included in the OSRadius of arcs but not in their ISRadius.
        ''' </summary>
        Public HeadT As Single
        ''' <summary>
        ''' Used at sill/side, side/sill and line head/sill joints whose joinery angle is within
        ''' 1/32 rad of π/2.
        ''' </summary>
        Public RectSill As ConstructionType
        ''' <summary>
        ''' Used at line side/head and head/side joints within 1/32 rad of π/2, and at joints
        ''' between step heads and sides whose ends are handled by the table.
        ''' </summary>
        Public RectHead As ConstructionType
        ''' <summary>
        ''' Used at head/head joints of two lines where neither line is exactly horizontal.
        ''' </summary>
        Public PolyPointHead As ConstructionType
        ''' <summary>
        ''' Used at sill/side and side/sill joints below π/2, at sill/head joints of two lines, and
        ''' at line head/sill joints that are not near π/2.
        ''' </summary>
        Public PolyPointSill As ConstructionType
        ''' <summary>
        ''' Used at side/head and head/side joints above π/2 when neither member is an arc.
        ''' </summary>
        Public PolyTrapSSide As ConstructionType
        ''' <summary>
        ''' Used at side/head and head/side joints below π/2 when neither member is an arc.
        ''' </summary>
        Public PolyTrapTSide As ConstructionType
        ''' <summary>
        ''' Assigned at line head/head joints where one line is exactly horizontal. The offsets
        ''' there are fixed, so this value only decides which cut-angle formula applies.
        ''' </summary>
        Public PolyClipHead As ConstructionType
        ''' <summary>
        ''' Used at sill/side and side/sill joints above π/2.
        ''' </summary>
        Public PolyParaSill As ConstructionType
        ''' <summary>
        ''' PolyParaHead and RadSill are not read anywhere in this file.
        ''' </summary>
        Public PolyParaHead As ConstructionType
        Public RadSill As ConstructionType
        ''' <summary>
        ''' Used at sill/head joints unless both members are lines, and at head/sill joints that
        ''' involve an arc.
        ''' </summary>
        Public RadEyeSill As ConstructionType
        ''' <summary>
        ''' Used at side/head and head/side joints below π/2 that involve an arc.
        ''' </summary>
        Public RadQEyeTSide As ConstructionType
        ''' <summary>
        ''' Used at side/head and head/side joints above π/2 that involve an arc.
        ''' </summary>
        Public RadExtEyeSide As ConstructionType
        ''' <summary>
        ''' Used at head/head joints between two arcs that do not continue one into the other.
        ''' </summary>
        Public RadGothicHead As ConstructionType
    End Structure

#End Region

#Region " Methods "
    ''' <summary>
    ''' Returns a new array of members offset by CS. The passes run in a fixed order over the loop,
    ''' wrapping the last entry round to the first: joinery angles for the whole loop, then both
    ''' corners and the length of each member, then relabelling of near-vertical head lines, then
    ''' the overall box on index 0. Members whose length is not positive are dropped and the whole
    ''' calculation is redone on the survivors, so that new neighbours get fresh corners. Every
    ''' input entry needs Seg, LineSeg or RadSeg set.
    ''' </summary>
    Public Shared Function CalcCompLengths(ByVal oCompSegs() As CompSegment, ByVal CS As CompSettings) As CompSegment()

        ' Sides of the triangle for the law of cosines: 12 and 13 meet at the joint, and 23 closes
        ' the triangle.
        Dim dJDist12 As Double
        Dim dJDist13 As Double
        Dim dJDist23 As Double
        Dim dJoineryAngle As Double
        Dim LineSeg As LineSegment()
        Dim RadSegs As RadiusSegment()
        ' Corner returned by GetConnectionLoc, reused for the start and then the end of each
        ' member.
        Dim ConnectionPoint As Point
        Dim LoopRadSeg As RadiusSegment
        Dim LoopLineSeg As LineSegment
        Dim CompSegs() As CompSegment
        Dim A3 As Double

        Dim dAngle As Double
        Dim FloatArray() As Single

        Dim LenOfSeg As Double
        Dim dSweepAngle As Double
        Dim JoineryAngle As Double
        Dim LoopCompSeg As CompSegment
        ' Index of the previous member, wrapping to the last entry when the current index is 0.
        Dim InitVal As Integer
        ' Offsets from GetSettings: CompOffset belongs to the current member and CompOffset2 to
        ' its neighbour.
        Dim CompOffset As Double
        Dim CompOffset2 As Double
        Dim CurrentCompSeg As CompSegment

        Dim LastCompSeg As CompSegment
        Dim X1 As Single
        Dim Y1 As Single
        Dim X2 As Single
        Dim Y2 As Single
        Dim AllMinX As Single
        Dim AllMinY As Single
        Dim AllMaxX As Single
        Dim AllMaxY As Single
        Dim LoopIndex As Integer
        ' Two-slot scratch arrays. The mixed line/arc branch uses only slot 0, and GetSettings
        ' replaces FloatArray with its own two-element result.
        ReDim LineSeg(1)
        ReDim RadSegs(1)
        ReDim FloatArray(1)
        ' Same upper bound as the input. Entries keep their positions until the drop step at the
        ' end.
        ReDim CompSegs(UBound(oCompSegs))

        ' Builds fresh LineSegment and RadiusSegment objects for the result, so that later
        ' offsetting and filleting work on copies; the input entry only gets its missing Seg or
        ' typed view filled in.
        For LoopIndex = 0 To UBound(oCompSegs)
            CompSegs(LoopIndex).Orientation = oCompSegs(LoopIndex).Orientation
            ' When Seg is set it takes priority; otherwise LineSeg is tried before RadSeg.
            If oCompSegs(LoopIndex).Seg IsNot Nothing Then
                If oCompSegs(LoopIndex).Seg.SegmentType = Segment.SegmentTypes.Line Then
                    ' The ISegment is narrowed to LineSegment by an implicit conversion, so Seg
                    ' must really hold a LineSegment here.
                    LoopLineSeg = oCompSegs(LoopIndex).Seg
                    CompSegs(LoopIndex).LineSeg = New LineSegment(LoopLineSeg.StartX, LoopLineSeg.StartY, LoopLineSeg.EndX, LoopLineSeg.EndY)
                    CompSegs(LoopIndex).Seg = CompSegs(LoopIndex).LineSeg
                    ' Writes into the caller's element. The array is a reference type, so the
                    ' caller sees this change.
                    oCompSegs(LoopIndex).LineSeg = oCompSegs(LoopIndex).Seg
                Else
                    LoopRadSeg = oCompSegs(LoopIndex).Seg
                    CompSegs(LoopIndex).RadSeg = New RadiusSegment(LoopRadSeg.Radius, LoopRadSeg.CenterX, LoopRadSeg.CenterY, LoopRadSeg.StartAngle, LoopRadSeg.EndAngle)
                    CompSegs(LoopIndex).Seg = CompSegs(LoopIndex).RadSeg
                    ' Same as for lines: the caller's entry gains its RadSeg view.
                    oCompSegs(LoopIndex).RadSeg = oCompSegs(LoopIndex).Seg
                End If
            Else
                ' Seg was empty, so the copy is built from whichever typed view the caller
                ' supplied, and the caller's Seg is filled from it.
                If oCompSegs(LoopIndex).LineSeg IsNot Nothing Then
                    CompSegs(LoopIndex).LineSeg = New LineSegment(oCompSegs(LoopIndex).LineSeg.StartX, oCompSegs(LoopIndex).LineSeg.StartY, oCompSegs(LoopIndex).LineSeg.EndX, oCompSegs(LoopIndex).LineSeg.EndY)
                    CompSegs(LoopIndex).Seg = CompSegs(LoopIndex).LineSeg
                    oCompSegs(LoopIndex).Seg = oCompSegs(LoopIndex).LineSeg
                ElseIf oCompSegs(LoopIndex).RadSeg IsNot Nothing Then
                    CompSegs(LoopIndex).RadSeg = New RadiusSegment(oCompSegs(LoopIndex).RadSeg.Radius, oCompSegs(LoopIndex).RadSeg.CenterX, oCompSegs(LoopIndex).RadSeg.CenterY, oCompSegs(LoopIndex).RadSeg.StartAngle, oCompSegs(LoopIndex).RadSeg.EndAngle)
                    CompSegs(LoopIndex).Seg = CompSegs(LoopIndex).RadSeg
                    oCompSegs(LoopIndex).Seg = oCompSegs(LoopIndex).RadSeg
                End If
            End If
        Next LoopIndex

        'Get the new Joinery angles (Joinery angle does not change with component thickness)
        For LoopIndex = 0 To UBound(CompSegs)
            ' Both cut angles start at -1 so that GetSettings can tell which end it has already
            ' filled.
            CompSegs(LoopIndex).StartCutAngle = -1
            CompSegs(LoopIndex).EndCutAngle = -1
            ' Refreshes the typed view from Seg so the checks below can read LineSeg or RadSeg.
            If CompSegs(LoopIndex).Seg.SegmentType = Segment.SegmentTypes.Line Then
                CompSegs(LoopIndex).LineSeg = CompSegs(LoopIndex).Seg
            Else
                'Radius
                CompSegs(LoopIndex).RadSeg = CompSegs(LoopIndex).Seg

                ' The offset radii follow the sign of the sweep. For example, radius 20 with HeadO
                ' 1 and HeadT 2 gives OSRadius 23 and ISRadius 21 for a positive sweep, and 17 and
                ' 19 for a negative one.
                If CompSegs(LoopIndex).RadSeg.EndAngle > 0 Then
                    CompSegs(LoopIndex).OSRadius = CompSegs(LoopIndex).RadSeg.Radius + CS.HeadO + CS.HeadT
                    CompSegs(LoopIndex).ISRadius = CompSegs(LoopIndex).RadSeg.Radius + CS.HeadO
                Else
                    CompSegs(LoopIndex).OSRadius = CompSegs(LoopIndex).RadSeg.Radius - CS.HeadO - CS.HeadT
                    CompSegs(LoopIndex).ISRadius = CompSegs(LoopIndex).RadSeg.Radius - CS.HeadO
                End If
            End If

            ' The first member's predecessor is the last member, which closes the loop.
            If LoopIndex = 0 Then
                InitVal = UBound(CompSegs)
            Else
                InitVal = LoopIndex - 1
            End If

            'Previous segment
            LoopCompSeg = CompSegs(InitVal)

            'Check if segments contain lines.
            'Run these checks for Each Line/Line, Line/Radius, or Radius/Radius

            If CompSegs(LoopIndex).Seg.SegmentType = Segment.SegmentTypes.Line And LoopCompSeg.Seg.SegmentType = Segment.SegmentTypes.Line Then
                ' Each joint is visited once, as the current member's start, and the result is
                ' written to both sides of it. Radius/radius joints match neither branch and keep
                ' joinery angles of 0.
                LineSeg(0) = LoopCompSeg.Seg
                LineSeg(1) = CompSegs(LoopIndex).LineSeg
                ' The lengths of the previous and current lines and the distance from the previous
                ' line's start to the current line's end. Taking the angle at the shared vertex
                ' assumes the previous line ends where the current one starts.
                dJDist12 = Math.Sqrt((Math.Pow(LineSeg(0).StartX - LineSeg(0).EndX, 2)) + (Math.Pow(LineSeg(0).StartY - LineSeg(0).EndY, 2)))
                dJDist13 = Math.Sqrt((Math.Pow(LineSeg(1).StartX - LineSeg(1).EndX, 2)) + (Math.Pow(LineSeg(1).StartY - LineSeg(1).EndY, 2)))
                dJDist23 = Math.Sqrt((Math.Pow(LineSeg(0).StartX - LineSeg(1).EndX, 2)) + (Math.Pow(LineSeg(0).StartY - LineSeg(1).EndY, 2)))

                ' Law of cosines. Worked case: previous (0,0)-(10,0) and current (10,0)-(10,10)
                ' give sides 10, 10 and √200, so cos = (100+100-200)/200 = 0 and the angle is π/2.
                ' A straight run such as (0,0)-(10,0) then (10,0)-(20,0) gives cos = -1, so the
                ' angle is π. A zero-length line makes the divisor 0 and the result NaN.
                dJoineryAngle = Math.Acos((Math.Pow(dJDist12, 2) + Math.Pow(dJDist13, 2) - Math.Pow(dJDist23, 2)) / (2 * dJDist12 * dJDist13))

                CompSegs(LoopIndex).JoineryStartAngle = dJoineryAngle

                ' Processing index 0 sets the last member's end angle, so every line/line and
                ' line/arc joint gets both of its sides filled during this pass.
                CompSegs(InitVal).JoineryEndAngle = dJoineryAngle

            ElseIf CompSegs(LoopIndex).Seg.SegmentType = Segment.SegmentTypes.Line Or LoopCompSeg.Seg.SegmentType = Segment.SegmentTypes.Line Then

                ' The line always goes into LineSeg(0) and the arc into RadSegs(0), so the
                ' formulas below only need to know which side of the joint the arc is on.
                If CompSegs(LoopIndex).Seg.SegmentType = Segment.SegmentTypes.Radius Then
                    RadSegs(0) = CompSegs(LoopIndex).Seg
                    LineSeg(0) = LoopCompSeg.Seg
                Else
                    RadSegs(0) = LoopCompSeg.Seg
                    LineSeg(0) = CompSegs(LoopIndex).Seg
                End If

                ' The line's length is side a in the cosine rule below.
                dJDist12 = Math.Sqrt((Math.Pow(LineSeg(0).StartX - LineSeg(0).EndX, 2)) + (Math.Pow(LineSeg(0).StartY - LineSeg(0).EndY, 2)))
                'a = LengthOfSeg1
                If CompSegs(LoopIndex).Seg.SegmentType = Segment.SegmentTypes.Radius Then
                    'Line to the end of the radius
                    'b = distance from the radius center to the end of the line
                    dJDist13 = Math.Sqrt((Math.Pow(RadSegs(0).CenterX - LineSeg(0).EndX, 2)) + (Math.Pow(RadSegs(0).CenterY - LineSeg(0).EndY, 2)))
                    'c = distance from the radius center to the start of the line
                    dJDist23 = Math.Sqrt((Math.Pow(RadSegs(0).CenterX - LineSeg(0).StartX, 2)) + (Math.Pow(RadSegs(0).CenterY - LineSeg(0).StartY, 2)))
                    'cos C = (Math.Pow(a, 2) + Math.Pow(b, 2) - Math.Pow(c, 2)) / 2ab

                    dJoineryAngle = Math.Acos((Math.Pow(dJDist12, 2) + Math.Pow(dJDist13, 2) - Math.Pow(dJDist23, 2)) / (2 * dJDist12 * dJDist13))
                    'Add this angle to 90 degree to make it perpendicular. (If the radius center is left to the end of the joinery line, otherwise subtract it.
                    'Get the angle of the line from the radius center to the end of the line segment
                    dAngle = SharedLibrary.DrawingHelpers.GetAngle(RadSegs(0).CenterX, RadSegs(0).CenterY, LineSeg(0).EndX, LineSeg(0).EndY)
                    ' The cosine rule measures the angle against the radius drawn to the joint;
                    ' adding it to π/2 or subtracting it from π/2 turns it into an angle against
                    ' the arc's tangent. A line that touches the arc tangentially gives π/2 from
                    ' the rule, and so π or 0 here.
                    If dAngle > Math.PI / 2 Then
                        dJoineryAngle = Math.PI / 2 + dJoineryAngle
                    Else
                        dJoineryAngle = Math.PI / 2 - dJoineryAngle
                    End If

                Else
                    'Line to the start of the radius
                    'b = distance from the radius center to the start of the line
                    dJDist13 = Math.Sqrt((Math.Pow(RadSegs(0).CenterX - LineSeg(0).StartX, 2)) + (Math.Pow(RadSegs(0).CenterY - LineSeg(0).StartY, 2)))
                    'c = distance from the radius center to the end of the line
                    dJDist23 = Math.Sqrt((Math.Pow(RadSegs(0).CenterX - LineSeg(0).EndX, 2)) + (Math.Pow(RadSegs(0).CenterY - LineSeg(0).EndY, 2)))
                    'cos C = (Math.Pow(a, 2) + Math.Pow(b, 2) - Math.Pow(c, 2)) / 2ab

                    dJoineryAngle = Math.Acos((Math.Pow(dJDist12, 2) + Math.Pow(dJDist13, 2) - Math.Pow(dJDist23, 2)) / (2 * dJDist12 * dJDist13))
                    'Add this angle to 90 degree to make it perpendicular. (If the radius center is left to the start of the joinery line, otherwise subtract it.
                    'Get the angle of the line from the radius center to the start of the line segment
                    dAngle = SharedLibrary.DrawingHelpers.GetAngle(RadSegs(0).CenterX, RadSegs(0).CenterY, LineSeg(0).StartX, LineSeg(0).StartY)
                    ' Mirror of the branch above for a line that leaves the arc: the signs are
                    ' swapped because the angle is now taken at the line's start.
                    If dAngle > Math.PI / 2 Then
                        dJoineryAngle = Math.PI / 2 - dJoineryAngle
                    Else
                        dJoineryAngle = Math.PI / 2 + dJoineryAngle
                    End If

                End If
                ' The same value closes both sides of the joint, as in the line/line case.
                CompSegs(LoopIndex).JoineryStartAngle = dJoineryAngle

                CompSegs(InitVal).JoineryEndAngle = dJoineryAngle

            End If

        Next LoopIndex

        'CS.SideO = the default side offset.
        'the right side offset and left side offset derive from this only if left side/right side offset = 0.
        If CS.SideO <> 0 And CS.LeftSideO = 0 And CS.RightSideO = 0 Then
            ' CS is a structure passed ByVal, so this defaulting affects only this call and any
            ' recursive call it makes, never the caller's settings.
            CS.LeftSideO = CS.SideO
            CS.RightSideO = CS.SideO
            CS.LeftSideT = CS.SideT
            CS.RightSideT = CS.SideT
        End If

        'loop through all components and calculate connection points.
        For LoopIndex = 0 To UBound(CompSegs)
            ' Each member is worked on as a local copy and stored back at the end of the
            ' iteration. Any changes GetSettings makes to LastCompSeg are not kept.
            CurrentCompSeg = CompSegs(LoopIndex)
            If LoopIndex = 0 Then
                LastCompSeg = CompSegs(UBound(CompSegs))
            Else
                LastCompSeg = CompSegs(LoopIndex - 1)
            End If
            ' RetVal(0) is the offset for the first argument and RetVal(1) the offset for the
            ' second. False tells GetSettings that the first argument comes after the second in
            ' loop order, which only matters at line/arc joints.
            FloatArray = GetSettings(CurrentCompSeg, LastCompSeg, CS, False)
            CompOffset = FloatArray(0)
            CompOffset2 = FloatArray(1)
            ' The arguments are swapped so the previous member is filleted into the current one,
            ' each member keeping its own offset.
            ConnectionPoint = GetConnectionLoc(LastCompSeg, CurrentCompSeg, CompOffset2, CompOffset)
            CurrentCompSeg.StartPoint = ConnectionPoint
            If CurrentCompSeg.Seg.SegmentType = Segment.SegmentTypes.Radius Then
                ' For an arc, the angle of the start corner from the centre is kept in
                ' RadiusEndAngle.
                A3 = SharedLibrary.DrawingHelpers.GetAngle(CurrentCompSeg.RadSeg.CenterX, CurrentCompSeg.RadSeg.CenterY, ConnectionPoint.X, ConnectionPoint.Y)
                CurrentCompSeg.RadiusEndAngle = A3
            End If

            If LoopIndex = UBound(CompSegs) Then
                ' The last member's successor is the first member.
                LastCompSeg = CompSegs(0)
            Else
                LastCompSeg = CompSegs(LoopIndex + 1)
            End If

            ' True: here the current member comes before the next one.
            FloatArray = GetSettings(CurrentCompSeg, LastCompSeg, CS, True)
            CompOffset = FloatArray(0)
            CompOffset2 = FloatArray(1)

            ' The same intersection, now between this member's end and the next member's start.
            ConnectionPoint = GetConnectionLoc(CurrentCompSeg, LastCompSeg, CompOffset, CompOffset2)
            CurrentCompSeg.EndPoint = ConnectionPoint

            If CurrentCompSeg.Seg.SegmentType = Segment.SegmentTypes.Radius Then
                A3 = SharedLibrary.DrawingHelpers.GetAngle(CurrentCompSeg.RadSeg.CenterX, CurrentCompSeg.RadSeg.CenterY, ConnectionPoint.X, ConnectionPoint.Y)
                CurrentCompSeg.RadiusStartAngle = A3
                ' Sweep from the end corner's angle to the start corner's angle, brought to the
                ' sign of the source sweep; see GetSweepAngle.
                CurrentCompSeg.RadiusSweepAngle = GetSweepAngle(CurrentCompSeg.RadSeg.EndAngle, CurrentCompSeg.RadiusStartAngle, CurrentCompSeg.RadiusEndAngle)
            End If

            If CurrentCompSeg.Seg.SegmentType = Segment.SegmentTypes.Line Then

                dAngle = SharedLibrary.DrawingHelpers.GetAngle(CurrentCompSeg.LineSeg)
                ' Projects the corner-to-corner distance onto the source line's direction. When
                ' the two GetAngle results match, the full distance counts: corners at (1,0) and
                ' (9,0) on a line running along +X give 8. When the offsets push the corners past
                ' each other, the angles differ by π, the length turns negative, and the member is
                ' dropped below.
                LenOfSeg = Math.Sqrt(Math.Pow(CurrentCompSeg.EndPoint.X - CurrentCompSeg.StartPoint.X, 2) + Math.Pow(CurrentCompSeg.EndPoint.Y - CurrentCompSeg.StartPoint.Y, 2))
                dSweepAngle = Math.Abs(SharedLibrary.DrawingHelpers.GetAngle(CurrentCompSeg.StartPoint.X, CurrentCompSeg.StartPoint.Y, CurrentCompSeg.EndPoint.X, CurrentCompSeg.EndPoint.Y) - dAngle)
                CurrentCompSeg.CompLength = (LenOfSeg * Math.Cos(dSweepAngle))

            Else 'Radius.
                JoineryAngle = CurrentCompSeg.RadiusSweepAngle
                ' The length is positive when the new sweep still turns the same way as the source
                ' arc. Example: OSRadius 23 with sweep 0.5 on a positive source arc gives 11.5; a
                ' sweep of -0.5 gives -11.5 and the member is dropped.
                If (CurrentCompSeg.RadSeg.EndAngle < 0 And JoineryAngle < 0) Or (CurrentCompSeg.RadSeg.EndAngle >= 0 And JoineryAngle >= 0) Then
                    CurrentCompSeg.CompLength = Math.Abs(CurrentCompSeg.OSRadius * JoineryAngle)
                Else
                    CurrentCompSeg.CompLength = -(Math.Abs(CurrentCompSeg.OSRadius * JoineryAngle))
                End If
                ' Box of the outer arc, used below for the overall extents.
                CurrentCompSeg.RadiusBox = GetArcWidthHeight(CurrentCompSeg.RadSeg.CenterX, CurrentCompSeg.RadSeg.CenterY, CurrentCompSeg.OSRadius, CurrentCompSeg.RadiusStartAngle, CurrentCompSeg.RadiusSweepAngle)
            End If
            CompSegs(LoopIndex) = CurrentCompSeg
        Next

        'Switch vertical head lines to side orientations
        For LoopIndex = 0 To UBound(CompSegs)
            If CompSegs(LoopIndex).Seg.SegmentType = Segment.SegmentTypes.Line Then
                If CompSegs(LoopIndex).Orientation = Orientation.Head Then
                    ' A head line whose end X is within 0.03125 of its start X counts as vertical:
                    ' running up (StartY < EndY) it becomes LeftSide, otherwise RightSide. This
                    ' runs after all corners were found, so it only changes how later users treat
                    ' the member, such as the recursive call below or a second pass on the
                    ' returned array.
                    If CompSegs(LoopIndex).LineSeg.StartX + 0.03125F > CompSegs(LoopIndex).LineSeg.EndX And CompSegs(LoopIndex).LineSeg.StartX - 0.03125F < CompSegs(LoopIndex).LineSeg.EndX Then
                        If CompSegs(LoopIndex).LineSeg.StartY < CompSegs(LoopIndex).LineSeg.EndY Then
                            CompSegs(LoopIndex).Orientation = Orientation.LeftSide
                        Else
                            CompSegs(LoopIndex).Orientation = Orientation.RightSide
                        End If
                    End If
                End If
            End If
        Next LoopIndex

        For LoopIndex = 0 To UBound(CompSegs)

            ' Arcs contribute their arc box and lines their two corners. An arc is recognised by
            ' OSRadius > 0, not by SegmentType.
            If CompSegs(LoopIndex).OSRadius > 0 Then
                X1 = CompSegs(LoopIndex).RadiusBox.StartPoint.X
                Y1 = CompSegs(LoopIndex).RadiusBox.StartPoint.Y
                X2 = CompSegs(LoopIndex).RadiusBox.EndPoint.X
                Y2 = CompSegs(LoopIndex).RadiusBox.EndPoint.Y
            Else
                X1 = CompSegs(LoopIndex).StartPoint.X
                Y1 = CompSegs(LoopIndex).StartPoint.Y
                X2 = CompSegs(LoopIndex).EndPoint.X
                Y2 = CompSegs(LoopIndex).EndPoint.Y
            End If

            ' Seeds the totals from the first member so that no starting value has to be guessed.
            If LoopIndex = 0 Then
                AllMinX = X1
                AllMinY = Y1
                AllMaxX = X2
                AllMaxY = Y2
            End If

            ' Both points are tested against every bound because neither point is known to be the
            ' smaller.
            If AllMinX > X1 Then AllMinX = X1
            If AllMinX > X2 Then AllMinX = X2
            If AllMaxY < Y1 Then AllMaxY = Y1
            If AllMaxY < Y2 Then AllMaxY = Y2
            If AllMaxX < X1 Then AllMaxX = X1
            If AllMaxX < X2 Then AllMaxX = X2
            If AllMinY > Y1 Then AllMinY = Y1
            If AllMinY > Y2 Then AllMinY = Y2

        Next LoopIndex

        Dim blnRisumBB As Boolean = False

        For LoopIndex = 0 To UBound(CompSegs)
            ' The flag becomes True whenever the array has an entry, so the box is written for
            ' every non-empty result.
            blnRisumBB = True
        Next LoopIndex

        If blnRisumBB Then
            ' Only index 0 holds the overall box; the Sub overload of DrawSurround copies it to
            ' the glass.
            CompSegs(0).OAStartX = AllMinX
            CompSegs(0).OAStartY = AllMinY
            CompSegs(0).OAWidth = (AllMaxX - AllMinX)
            CompSegs(0).OAHeight = (AllMaxY - AllMinY)
        End If

        'Drop segments with no length and recalculate.
        Dim NewOCompSegs() As CompSegment
        ' Starts with one default slot. nIndex (Nothing is 0 for an Integer) counts the entries
        ' kept.
        ReDim NewOCompSegs(0)

        Dim nIndex As Integer = Nothing

        For LoopIndex = 0 To UBound(CompSegs)
            ' A length of zero or below means the offsets consumed the member.
            If CompSegs(LoopIndex).CompLength > 0 Then
                ReDim Preserve NewOCompSegs(nIndex)
                NewOCompSegs(nIndex) = CompSegs(LoopIndex)
                nIndex = nIndex + 1
            End If
        Next

        ' Recalculates only when something was dropped and at least two members survive; with one
        ' survivor or none, the unreduced array is returned. Each recursive call has fewer
        ' entries, so the recursion ends. The joints between the new neighbours need new angles
        ' and corners, which is why the whole calculation is redone.
        If UBound(CompSegs) <> UBound(NewOCompSegs) AndAlso UBound(NewOCompSegs) > 0 Then

            ' CS here already carries the side defaults applied above.
            CompSegs = CalcCompLengths(NewOCompSegs, CS)

        End If

        Return CompSegs
    End Function

    ''' <summary>
    ''' Returns the min/max box of an arc given by a start angle and a signed sweep in radians. Each
    ''' side of the box is the circle's extreme when the arc passes through that direction, and
    ''' otherwise comes from the nearer end of the arc. Example: centre (0,0), radius 10, start 0,
    ''' sweep π/2 gives MinX 0, MaxX 10, MinY 0, MaxY 10.
    ''' </summary>
    Public Shared Function GetArcWidthHeight(ByVal CenterX As Single, ByVal CenterY As Single, ByVal Radius As Single, ByVal StartAngle As Double, ByVal ArcAngle As Double) As RadiusBox
        'Returns the bounding box of an arc.

        Dim NewRadiusBox As RadiusBox
        Dim EndAngle As Double
        Dim MinX As Double
        Dim MinY As Double
        Dim MaxX As Double
        Dim MaxY As Double
        Dim Angle1 As Double
        Dim Angle2 As Double
        Dim ReferenceAngle As Double

        ' A negative sweep is turned into the same arc drawn forward from its other end: start 1
        ' with sweep -0.5 becomes start 0.5 with sweep 0.5.
        If ArcAngle < 0 Then
            ' reversed. swap begin and end.
            Dim Swap As Double = StartAngle
            StartAngle = StartAngle + ArcAngle
            ArcAngle = Math.Abs(ArcAngle)
        End If

        ' EndAngle can go past 2π, which is why the later tests also look at 5π/2 and 7π/2.
        EndAngle = StartAngle + ArcAngle
        ' Coerce begin and end to all positive angles.
        If StartAngle < 0 Then
            ' Only one turn is added, so a start angle below -2π stays negative.
            StartAngle = StartAngle + 2 * Math.PI
            EndAngle = EndAngle + 2 * Math.PI
        End If

        'Get MinX
        If StartAngle <= Math.PI And EndAngle >= Math.PI Then
            ' The arc covers the angle π, so the leftmost point of the circle is on it.
            MinX = (CenterX - Radius)
        Else
            Angle1 = Math.Abs(Math.PI - StartAngle)
            Angle2 = Math.Abs(Math.PI - EndAngle)

            ' Otherwise the end angle closer to π sets the left edge through the cosine.
            If Angle1 < Angle2 Then
                ReferenceAngle = Angle1
            Else
                ReferenceAngle = Angle2
            End If
            MinX = CenterX - (Radius * Math.Cos(ReferenceAngle))
        End If

        'Get MaxX
        If StartAngle <= 2 * Math.PI And EndAngle >= 2 * Math.PI Then
            ' Covering 2π means the arc wraps through the rightmost direction.
            MaxX = CenterX + Radius
        Else

            ' Each end's angular distance from 0 (or from 2π); the smaller distance sets the right
            ' edge.
            If StartAngle > Math.PI Then
                Angle1 = 2 * Math.PI - StartAngle
            Else
                Angle1 = StartAngle
            End If

            If EndAngle > Math.PI Then
                Angle2 = 2 * Math.PI - EndAngle
            Else
                Angle2 = EndAngle
            End If

            If Angle1 < Angle2 Then
                ReferenceAngle = Angle1
            Else
                ReferenceAngle = Angle2
            End If
            MaxX = CenterX + (Radius * Math.Cos(ReferenceAngle))
        End If

        'Get MinY
        If (StartAngle < 3 * Math.PI / 2 And EndAngle > 3 * Math.PI / 2) _
                Or (StartAngle < 7 * Math.PI / 2 And EndAngle > 7 * Math.PI / 2) Then
            ' The bottom direction (3π/2), or the same direction one turn later (7π/2), lies
            ' strictly inside the arc.
            MinY = CenterY - Radius
        Else

            ' Otherwise each end gets a reference angle by range, and the smaller of the two sets
            ' the bottom edge through the cosine.
            If StartAngle < Math.PI / 2 Then
                Angle1 = Math.PI / 2 + StartAngle
            ElseIf StartAngle > 3 * Math.PI / 2 Then
                Angle1 = StartAngle - 3 * Math.PI / 2
            Else
                Angle1 = 2 * Math.PI - (StartAngle - Math.PI / 2)
            End If

            If EndAngle < Math.PI / 2 Then
                Angle2 = Math.PI / 2 + EndAngle
            ElseIf EndAngle > 3 * Math.PI / 2 Then
                Angle2 = EndAngle - 3 * Math.PI / 2
            Else
                Angle2 = 3 * Math.PI / 2 - EndAngle
            End If

            If Angle1 < Angle2 Then
                ReferenceAngle = Angle1
            Else
                ReferenceAngle = Angle2
            End If
            MinY = CenterY - (Radius * Math.Cos(ReferenceAngle))
        End If

        'Get MaxY
        If (StartAngle <= Math.PI / 2 And EndAngle >= Math.PI / 2) _
            Or (StartAngle <= 5 * Math.PI / 2 And EndAngle >= 5 * Math.PI / 2) Then
            ' The top direction (π/2), or the same direction one turn later (5π/2), lies inside
            ' the arc; these tests use inclusive bounds.
            MaxY = CenterY + Radius
        Else
            ' Each end's angular distance from π/2 (or from 5π/2); the smaller distance sets the
            ' top edge.
            If StartAngle <= Math.PI / 2 Then
                Angle1 = Math.PI / 2 - StartAngle
            ElseIf StartAngle >= 3 * Math.PI / 2 Then
                Angle1 = 5 * Math.PI / 2 - StartAngle
            Else
                Angle1 = StartAngle - Math.PI / 2
            End If

            If EndAngle <= Math.PI / 2 Then
                Angle2 = Math.PI / 2 - EndAngle
            ElseIf EndAngle >= 3 * Math.PI / 2 Then
                Angle2 = 5 * Math.PI / 2 - EndAngle
            Else
                Angle2 = EndAngle - Math.PI / 2
            End If

            If Angle1 < Angle2 Then
                ReferenceAngle = Angle1
            Else
                ReferenceAngle = Angle2
            End If
            MaxY = CenterY + (Radius * Math.Cos(ReferenceAngle))
        End If

        Dim NewPoint As Point
        NewPoint = New Point
        NewPoint.X = CSng(MinX)
        NewPoint.Y = CSng(MinY)
        NewRadiusBox.StartPoint = NewPoint

        NewPoint = New Point
        NewPoint.X = CSng(MaxX)
        NewPoint.Y = CSng(MaxY)
        NewRadiusBox.EndPoint = NewPoint

        ' StartPoint holds the minimum corner and EndPoint the maximum corner.
        GetArcWidthHeight = NewRadiusBox

    End Function

    ''' <summary>
    ''' Picks the two offsets used at the joint between oCompSeg1 and oCompSeg2: RetVal(0) for
    ''' oCompSeg1 and RetVal(1) for oCompSeg2, each being a member's O or O+T from CSettings. The
    ''' choice depends on the pair's orientations, the joint's joinery angle, whether arcs are
    ''' involved, and the ConstructionType stored for that kind of joint. Pairs and types with no
    ''' branch return 0 for both. The method also writes a cut angle into the ByRef members, and
    ''' oCompSeg1First only matters at line/arc joints.
    ''' </summary>
    Public Shared Function GetSettings(ByRef oCompSeg1 As CompSegment, ByRef oCompSeg2 As CompSegment, ByVal CSettings As CompSettings, Optional ByVal oCompSeg1First As Boolean = True) As Single()
        ' Joinery angle of this joint, taken from oCompSeg1. It stays 0 for arc/arc pairs, which
        ' match neither branch below.
        Dim snglJoinSweepAng As Double
        Dim RetVal(1) As Single

        Dim oX1 As Double
        Dim oY1 As Double
        Dim oX2 As Double
        Dim oY2 As Double
        ' Not assigned on every path, so unmatched cases leave it at Miter (0); that in turn
        ' selects the mitre cut-angle formula for two lines.
        Dim ConstType As ConstructionType
        Dim NewAngle As Double

        ' Works out which of oCompSeg1's stored joinery angles belongs to this joint by checking
        ' which end touches oCompSeg2.
        If oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Line Or oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Line Then
            If oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Line Then
                oX1 = oCompSeg1.LineSeg.StartX
                oY1 = oCompSeg1.LineSeg.StartY
            Else
                ' For an arc, the point at StartAngle+EndAngle, which is the end of its sweep.
                NewAngle = (oCompSeg1.RadSeg.StartAngle + oCompSeg1.RadSeg.EndAngle)
                oX1 = oCompSeg1.RadSeg.CenterX + (oCompSeg1.RadSeg.Radius * Math.Cos(NewAngle))
                oY1 = oCompSeg1.RadSeg.CenterY + (oCompSeg1.RadSeg.Radius * Math.Sin(NewAngle))
            End If
            If oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Line Then
                oX2 = oCompSeg2.LineSeg.EndX
                oY2 = oCompSeg2.LineSeg.EndY
            Else
                ' For an arc in second place, the start of its sweep.
                NewAngle = (oCompSeg2.RadSeg.StartAngle)
                oX2 = oCompSeg2.RadSeg.CenterX + (oCompSeg2.RadSeg.Radius * Math.Cos(NewAngle))
                oY2 = oCompSeg2.RadSeg.CenterY + (oCompSeg2.RadSeg.Radius * Math.Sin(NewAngle))
            End If
            ' Being within 1/32 in both X and Y means oCompSeg2 ends where oCompSeg1 starts, so
            ' the joint is at oCompSeg1's start; otherwise oCompSeg1's end angle is used.
            If oX1 + (1 / 32) > oX2 And oX1 - (1 / 32) < oX2 And oY1 + (1 / 32) > oY2 And oY1 - (1 / 32) < oY2 Then
                snglJoinSweepAng = oCompSeg1.JoineryStartAngle
            Else
                snglJoinSweepAng = oCompSeg1.JoineryEndAngle
            End If
        ElseIf oCompSeg1.Seg.SegmentType <> Segment.SegmentTypes.Line AndAlso oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Line Then
        End If

        ' A member with no orientation uses the sill offset on both sides.
        If oCompSeg1.Orientation = Orientation.None Or oCompSeg2.Orientation = Orientation.None Then
            RetVal(0) = CSettings.SillO
            RetVal(1) = CSettings.SillO

        Else 'Connected Cases
            Select Case oCompSeg1.Orientation
                Case Orientation.Sill
                    Select Case oCompSeg2.Orientation
                        ' Sill/sill has no branch and returns 0, 0; so do the sill/step-head pairs
                        ' below.
                        Case Orientation.Sill
                        ' Right-angle test: within 1/32 rad of π/2. Example: 1.58 differs from
                        ' 1.5708 by about 0.009, so RectSill applies; 1.65 differs by about 0.079
                        ' and goes to the obtuse branch.
                        Case Orientation.LeftSide, Orientation.RightSide
                            'Sill/Side Cases
                            If snglJoinSweepAng + (1 / 32) > Math.PI / 2 And snglJoinSweepAng - (1 / 32) < Math.PI / 2 Then
                                ' At a right angle the sill uses SillO alone in every
                                ' construction; only the side's value changes with ConstType.
                                ConstType = CSettings.RectSill
                                RetVal(0) = CSettings.SillO
                                Select Case ConstType
                                    Case ConstructionType.LapSideThrough
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = CSettings.LeftSideO
                                        Else
                                            RetVal(1) = CSettings.RightSideO
                                        End If
                                    ' Mitre and sill-through give the side its full depth.
                                    Case ConstructionType.Miter, ConstructionType.LapSillThrough
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(1) = CSettings.RightSideO + CSettings.RightSideT
                                        End If
                                    ' Clockwise lap: the left side keeps its thickness and the
                                    ' right side does not.
                                    Case ConstructionType.LapThroughClockwise
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(1) = CSettings.RightSideO
                                        End If
                                    ' No values are set here, so RetVal(1) stays 0.
                                    Case ConstructionType.LapHeadThrough
                                        'This case should not be allowed
                                End Select
                            ElseIf snglJoinSweepAng > Math.PI / 2 Then
                                ' Obtuse joints: unlike the right-angle case, a mitre here adds
                                ' the sill's thickness as well.
                                ConstType = CSettings.PolyParaSill
                                Select Case ConstType
                                    ' Side runs through: each member uses its offset alone.
                                    Case ConstructionType.LapSideThrough
                                        RetVal(0) = CSettings.SillO
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = CSettings.LeftSideO
                                        Else
                                            RetVal(1) = CSettings.RightSideO
                                        End If
                                    ' Sill runs through: the side takes its full depth and the
                                    ' sill its offset alone.
                                    Case ConstructionType.LapSillThrough
                                        RetVal(0) = CSettings.SillO
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(1) = CSettings.RightSideO + CSettings.RightSideT
                                        End If
                                    Case ConstructionType.Miter
                                        RetVal(0) = CSettings.SillO + CSettings.SillT
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(1) = CSettings.RightSideO + CSettings.RightSideT
                                        End If
                                    Case ConstructionType.LapThroughClockwise
                                        RetVal(0) = CSettings.SillO
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(1) = CSettings.RightSideO
                                        End If
                                    Case ConstructionType.LapHeadThrough
                                        'This case should not be allowed
                                End Select

                            Else
                                ' Acute joints: the sill uses SillO+SillT in every handled
                                ' construction, and only the side's share varies.
                                ConstType = CSettings.PolyPointSill
                                Select Case ConstType
                                    Case ConstructionType.LapSideThrough
                                        RetVal(0) = CSettings.SillO + CSettings.SillT
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = CSettings.LeftSideO
                                        Else
                                            RetVal(1) = CSettings.RightSideO
                                        End If

                                    Case ConstructionType.LapSillThrough
                                        RetVal(0) = CSettings.SillO + CSettings.SillT
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(1) = CSettings.RightSideO + CSettings.RightSideT
                                        End If

                                    Case ConstructionType.Miter
                                        RetVal(0) = CSettings.SillO + CSettings.SillT
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(1) = CSettings.RightSideO + CSettings.RightSideT
                                        End If

                                    Case ConstructionType.LapThroughClockwise
                                        RetVal(0) = CSettings.SillO + CSettings.SillT
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(1) = CSettings.RightSideO
                                        End If
                                    Case ConstructionType.LapHeadThrough
                                        'This case should not be allowed
                                End Select
                            End If

                        ' Sill followed by a step head has no branch and returns 0, 0.
                        Case Orientation.LeftStepHead
                        Case Orientation.RightStepHead
                        Case Orientation.Head
                            ' Sill/head: the joint angle is not consulted. Two lines use
                            ' PolyPointSill, and anything involving an arc uses RadEyeSill.
                            If (oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Line And _
                                oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Line) Then
                                ConstType = CSettings.PolyPointSill
                            Else
                                ConstType = CSettings.RadEyeSill
                            End If
                            Select Case ConstType
                                ' Head runs through: the head keeps only its offset, while the
                                ' sill has its full depth.
                                Case ConstructionType.LapHeadThrough
                                    RetVal(0) = CSettings.SillO + CSettings.SillT
                                    RetVal(1) = CSettings.HeadO
                                Case ConstructionType.LapSillThrough
                                    RetVal(0) = CSettings.SillO + CSettings.SillT
                                    RetVal(1) = CSettings.HeadO + CSettings.HeadT
                                Case ConstructionType.Miter
                                    RetVal(0) = CSettings.SillO + CSettings.SillT
                                    RetVal(1) = CSettings.HeadO + CSettings.HeadT
                                Case ConstructionType.LapThroughClockwise
                                    ' Clockwise lap gives the head its thickness only when the
                                    ' sill is a line.
                                    If oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Line Then
                                        RetVal(0) = CSettings.SillO + CSettings.SillT
                                        RetVal(1) = CSettings.HeadO + CSettings.HeadT
                                    Else
                                        RetVal(0) = CSettings.SillO + CSettings.SillT
                                        RetVal(1) = CSettings.HeadO
                                    End If
                                Case ConstructionType.LapSideThrough
                                    'This case should not be allowed
                            End Select
                    End Select
                ' Side first: RetVal(0) is the side's value and RetVal(1) the partner's.
                Case Orientation.LeftSide, Orientation.RightSide
                    Select Case oCompSeg2.Orientation
                        Case Orientation.Sill
                            ' Right-angle side/sill, with the same 1/32 rad tolerance as the
                            ' sill/side case.
                            If snglJoinSweepAng + (1 / 32) > Math.PI / 2 And snglJoinSweepAng - (1 / 32) < Math.PI / 2 Then
                                ConstType = CSettings.RectSill
                                Select Case ConstType
                                    ' Side runs through: the side drops its thickness and the sill
                                    ' keeps it.
                                    Case ConstructionType.LapSideThrough
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO
                                        Else
                                            RetVal(0) = CSettings.RightSideO
                                        End If

                                        RetVal(1) = CSettings.SillO + CSettings.SillT

                                    ' Sill runs through: the side takes its full depth and the
                                    ' sill its offset alone.
                                    Case ConstructionType.LapSillThrough
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(0) = CSettings.RightSideO + CSettings.RightSideT
                                        End If

                                        RetVal(1) = CSettings.SillO

                                    Case ConstructionType.Miter
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(0) = CSettings.RightSideO + CSettings.RightSideT
                                        End If
                                        RetVal(1) = CSettings.SillO + CSettings.SillT

                                    ' Clockwise lap: the left side keeps its thickness and the
                                    ' sill does not; for the right side it is the other way round.
                                    Case ConstructionType.LapThroughClockwise
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            RetVal(1) = CSettings.SillO
                                        Else
                                            RetVal(0) = CSettings.RightSideO
                                            RetVal(1) = CSettings.SillO + CSettings.SillT
                                        End If
                                    Case ConstructionType.LapHeadThrough
                                        'This case should not be allowed
                                End Select

                                'Poly Cases 
                            ElseIf snglJoinSweepAng > Math.PI / 2 Then
                                ' Obtuse side/sill joints use the PolyParaSill choice.
                                ConstType = CSettings.PolyParaSill
                                Select Case ConstType
                                    Case ConstructionType.LapSideThrough
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO
                                        Else
                                            RetVal(0) = CSettings.RightSideO
                                        End If

                                        RetVal(1) = CSettings.SillO + CSettings.SillT
                                    ' Sill runs through: here the side also uses its offset alone,
                                    ' unlike the right-angle table.
                                    Case ConstructionType.LapSillThrough
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO
                                        Else
                                            RetVal(0) = CSettings.RightSideO
                                        End If

                                        RetVal(1) = CSettings.SillO

                                    Case ConstructionType.Miter
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(0) = CSettings.RightSideO + CSettings.RightSideT
                                        End If
                                        RetVal(1) = CSettings.SillO + CSettings.SillT

                                    Case ConstructionType.LapThroughClockwise
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            RetVal(1) = CSettings.SillO
                                        Else
                                            RetVal(0) = CSettings.RightSideO
                                            RetVal(1) = CSettings.SillO + CSettings.SillT
                                        End If
                                    Case ConstructionType.LapHeadThrough
                                        'This case should not be allowed
                                End Select

                            Else
                                ConstType = CSettings.PolyPointSill
                                Select Case ConstType
                                    ' Acute side/sill: side-through still gives the side its full
                                    ' depth here.
                                    Case ConstructionType.LapSideThrough
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(0) = CSettings.RightSideO + CSettings.RightSideT
                                        End If

                                        RetVal(1) = CSettings.SillO + CSettings.SillT

                                    Case ConstructionType.LapSillThrough
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = (CSettings.LeftSideO + CSettings.LeftSideT)
                                        Else
                                            RetVal(0) = (CSettings.RightSideO + CSettings.RightSideT)
                                        End If

                                        RetVal(1) = CSettings.SillO

                                    Case ConstructionType.Miter
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(0) = CSettings.RightSideO + CSettings.RightSideT
                                        End If
                                        RetVal(1) = CSettings.SillO + CSettings.SillT

                                    ' Clockwise lap at an acute joint gives the side its full
                                    ' depth on both hands, while only the right-hand case adds the
                                    ' sill's thickness.
                                    Case ConstructionType.LapThroughClockwise
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            RetVal(1) = CSettings.SillO
                                        Else
                                            RetVal(0) = CSettings.RightSideO + CSettings.RightSideT
                                            RetVal(1) = CSettings.SillO + CSettings.SillT
                                        End If
                                    Case ConstructionType.LapHeadThrough
                                        'This case should not be allowed
                                End Select
                            End If
                        ' Side/side has no branch and returns 0, 0.
                        Case Orientation.LeftSide, Orientation.RightSide
                        ' Side to left step head: the comparison of the two ends is exact, with no
                        ' tolerance, and reads LineSeg of both members, so both must be lines.
                        Case Orientation.LeftStepHead
                            'Side/Step head
                            If oCompSeg1.LineSeg.StartX = oCompSeg2.LineSeg.EndX And oCompSeg1.LineSeg.StartY = oCompSeg2.LineSeg.EndY Then
                                ' Coincident ends get a fixed mitre with both members at their
                                ' offset alone; otherwise the RectHead choice decides.
                                ConstType = ConstructionType.Miter
                                If oCompSeg1.Orientation = Orientation.LeftSide Then
                                    RetVal(0) = CSettings.LeftSideO
                                Else
                                    RetVal(0) = CSettings.RightSideO
                                End If
                                RetVal(1) = CSettings.HeadO
                            Else
                                ConstType = CSettings.RectHead
                                Select Case ConstType
                                    ' Head runs through: both members use their offset alone.
                                    Case ConstructionType.LapHeadThrough
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO
                                        Else
                                            RetVal(0) = CSettings.RightSideO
                                        End If
                                        RetVal(1) = CSettings.HeadO

                                    ' Side runs through: the side keeps its thickness and the head
                                    ' does not.
                                    Case ConstructionType.LapSideThrough
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = (CSettings.LeftSideO + CSettings.LeftSideT)
                                        Else
                                            RetVal(0) = (CSettings.RightSideO + CSettings.RightSideT)
                                        End If
                                        RetVal(1) = (CSettings.HeadO)

                                    Case ConstructionType.Miter
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(0) = CSettings.RightSideO + CSettings.RightSideT
                                        End If
                                        RetVal(1) = (CSettings.HeadO + CSettings.HeadT)

                                    ' Clockwise lap: the left side keeps its thickness and the
                                    ' right does not; the head uses HeadO in both cases.
                                    Case ConstructionType.LapThroughClockwise
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            RetVal(1) = CSettings.HeadO
                                        Else
                                            RetVal(0) = CSettings.RightSideO
                                            RetVal(1) = CSettings.HeadO
                                        End If

                                    Case ConstructionType.LapSillThrough
                                        'This case should not be allowed
                                End Select
                            End If

                        Case Orientation.RightStepHead
                            ' The reverse of the left step-head case: coincident ends use the
                            ' RectHead table and separated ends get a fixed mitre.
                            If oCompSeg1.LineSeg.StartX = oCompSeg2.LineSeg.EndX And oCompSeg1.LineSeg.StartY = oCompSeg2.LineSeg.EndY Then
                                ConstType = CSettings.RectHead
                                Select Case ConstType
                                    ' Head runs through: the side still keeps its full depth and
                                    ' the head uses its offset alone.
                                    Case ConstructionType.LapHeadThrough
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = (CSettings.LeftSideO + CSettings.LeftSideT)
                                        Else
                                            RetVal(0) = (CSettings.RightSideO + CSettings.RightSideT)
                                        End If
                                        RetVal(1) = CSettings.HeadO

                                    Case ConstructionType.LapSideThrough
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = (CSettings.LeftSideO + CSettings.LeftSideT)
                                        Else
                                            RetVal(0) = (CSettings.RightSideO + CSettings.RightSideT)
                                        End If
                                        RetVal(1) = (CSettings.HeadO + CSettings.HeadT)

                                    Case ConstructionType.Miter
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = (CSettings.LeftSideO + CSettings.LeftSideT)
                                        Else
                                            RetVal(0) = (CSettings.RightSideO + CSettings.RightSideT)
                                        End If
                                        RetVal(1) = CSettings.HeadO + CSettings.HeadT
                                    ' Clockwise lap: with a left side the head keeps its
                                    ' thickness; with a right side it drops it.
                                    Case ConstructionType.LapThroughClockwise
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            RetVal(1) = CSettings.HeadO + CSettings.HeadT
                                        Else
                                            RetVal(0) = CSettings.RightSideO + CSettings.RightSideT
                                            RetVal(1) = CSettings.HeadO
                                        End If
                                    Case ConstructionType.LapSillThrough
                                        'This case should not be allowed
                                End Select

                            Else
                                ConstType = ConstructionType.Miter

                                If oCompSeg1.Orientation = Orientation.LeftSide Then
                                    RetVal(0) = CSettings.LeftSideO
                                Else
                                    RetVal(0) = CSettings.RightSideO
                                End If

                                RetVal(1) = CSettings.HeadO
                            End If

                        ' Side/head, the joint most of the curved shapes reach.
                        Case Orientation.Head
                            'Side/Head
                            If snglJoinSweepAng + (1 / 32) > Math.PI / 2 And snglJoinSweepAng - (1 / 32) < Math.PI / 2 And _
                                oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Line And oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Line Then
                                ' Right-angle side/head between two lines. An arc at a right angle
                                ' goes to the obtuse or acute branch according to the angle alone.
                                ConstType = CSettings.RectHead
                                Select Case ConstType
                                    ' Head runs through: both members use their offset alone.
                                    Case ConstructionType.LapHeadThrough
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO
                                        Else
                                            RetVal(0) = CSettings.RightSideO
                                        End If
                                        RetVal(1) = CSettings.HeadO

                                    ' Side runs through in this table gives the head its thickness
                                    ' and the side only its offset.
                                    Case ConstructionType.LapSideThrough
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO
                                        Else
                                            RetVal(0) = CSettings.RightSideO
                                        End If
                                        RetVal(1) = CSettings.HeadO + CSettings.HeadT

                                    Case ConstructionType.LapSillThrough
                                        'This case should not be allowed
                                    Case ConstructionType.Miter
                                        ' Mitre: both members at full depth.
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = (CSettings.LeftSideO + CSettings.LeftSideT)
                                        Else
                                            RetVal(0) = (CSettings.RightSideO + CSettings.RightSideT)
                                        End If
                                        RetVal(1) = (CSettings.HeadO + CSettings.HeadT)

                                    ' Clockwise lap: a left side leaves the head its thickness, a
                                    ' right side does not.
                                    Case ConstructionType.LapThroughClockwise
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO
                                            RetVal(1) = (CSettings.HeadO + CSettings.HeadT)
                                        Else
                                            RetVal(0) = CSettings.RightSideO
                                            RetVal(1) = (CSettings.HeadO)
                                        End If
                                End Select

                            ElseIf snglJoinSweepAng > Math.PI / 2 Then

                                ' Obtuse side/head: arcs use RadExtEyeSide and two lines use
                                ' PolyTrapSSide.
                                If oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Radius Or oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Radius Then
                                    ConstType = CSettings.RadExtEyeSide
                                Else
                                    ConstType = CSettings.PolyTrapSSide
                                End If
                                ' Because And binds tighter than Or, this branch runs whenever
                                ' oCompSeg1 is an arc, or when oCompSeg2 is an arc and the angle
                                ' is within 1/32 rad of π.
                                If oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Radius Or oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Radius And _
                                        snglJoinSweepAng + (1 / 32) > Math.PI And snglJoinSweepAng - (1 / 32) < Math.PI Then
                                    ConstType = ConstructionType.Miter
                                    RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                    RetVal(1) = (CSettings.HeadO + CSettings.HeadT)

                                    Dim sngHSideO As Single

                                    ' The side's full depth, falling back to SideO+SideT when that
                                    ' side's own total is 0.
                                    If (oCompSeg1.Orientation = Orientation.LeftSide And (CSettings.LeftSideO + CSettings.LeftSideT) <> 0) Then
                                        sngHSideO = CSettings.LeftSideO + CSettings.LeftSideT
                                    ElseIf (oCompSeg1.Orientation = Orientation.RightSide And (CSettings.RightSideO + CSettings.RightSideT) <> 0) Then
                                        sngHSideO = CSettings.RightSideO + CSettings.RightSideT
                                    Else
                                        sngHSideO = CSettings.SideO + CSettings.SideT
                                    End If

                                    ' When the head is deeper, the side gets the smaller depth.
                                    ' Example: a head of 1+2 = 3 against a side of 0.5+1.5 = 2
                                    ' gives {2, 3}; a side of 4 gives {3, 3}.
                                    If CSettings.HeadO + CSettings.HeadT > sngHSideO Then
                                        RetVal(0) = sngHSideO
                                        RetVal(1) = (CSettings.HeadO + CSettings.HeadT)
                                    Else
                                        RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                        RetVal(1) = (CSettings.HeadO + CSettings.HeadT)
                                    End If

                                Else

                                    ' Two lines at an obtuse joint: the same pattern as the
                                    ' right-angle table above.
                                    Select Case ConstType
                                        Case ConstructionType.LapHeadThrough
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                RetVal(0) = CSettings.LeftSideO
                                            Else
                                                RetVal(0) = CSettings.RightSideO
                                            End If
                                            RetVal(1) = CSettings.HeadO

                                        Case ConstructionType.LapSideThrough
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                RetVal(0) = CSettings.LeftSideO
                                            Else
                                                RetVal(0) = CSettings.RightSideO
                                            End If
                                            RetVal(1) = (CSettings.HeadO + CSettings.HeadT)

                                        Case ConstructionType.LapSillThrough
                                            'This case should not be allowed
                                        Case ConstructionType.Miter
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                RetVal(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                RetVal(0) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                            RetVal(1) = (CSettings.HeadO + CSettings.HeadT)
                                        Case ConstructionType.LapThroughClockwise
                                            If oCompSeg1.Orientation = Orientation.LeftSide Then
                                                RetVal(0) = CSettings.LeftSideO
                                                RetVal(1) = (CSettings.HeadO + CSettings.HeadT)
                                            Else
                                                RetVal(0) = CSettings.RightSideO
                                                RetVal(1) = (CSettings.HeadO)
                                            End If
                                    End Select
                                End If

                            Else
                                ' Acute side/head: arcs use RadQEyeTSide and two lines use
                                ' PolyTrapTSide.
                                If oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Radius Or oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Radius Then
                                    ConstType = CSettings.RadQEyeTSide
                                Else
                                    ConstType = CSettings.PolyTrapTSide
                                End If
                                Select Case ConstType

                                    ' At acute joints the side keeps its full depth in every
                                    ' handled construction; only the head's share changes.
                                    Case ConstructionType.LapHeadThrough
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(0) = CSettings.RightSideO + CSettings.RightSideT
                                        End If

                                        RetVal(1) = (CSettings.HeadO)

                                    Case ConstructionType.LapSideThrough
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(0) = CSettings.RightSideO + CSettings.RightSideT
                                        End If

                                        RetVal(1) = (CSettings.HeadO + CSettings.HeadT)

                                    Case ConstructionType.LapSillThrough
                                        'This case should not be allowed
                                    Case ConstructionType.Miter
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(0) = CSettings.RightSideO + CSettings.RightSideT
                                        End If

                                        RetVal(1) = (CSettings.HeadO + CSettings.HeadT)
                                    ' Clockwise lap: with a left side the head keeps its
                                    ' thickness; with a right side it does not.
                                    Case ConstructionType.LapThroughClockwise
                                        If oCompSeg1.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.LeftSideO + CSettings.LeftSideT
                                            RetVal(1) = (CSettings.HeadO + CSettings.HeadT)
                                        Else
                                            RetVal(0) = CSettings.RightSideO + CSettings.RightSideT
                                            RetVal(1) = CSettings.HeadO
                                        End If
                                End Select
                            End If
                    End Select
                ' Head first: RetVal(0) is the head's value and RetVal(1) the partner's.
                Case Orientation.Head
                    Select Case oCompSeg2.Orientation
                        Case Orientation.Sill
                            ' Head/sill: an arc on either side selects RadEyeSill before the angle
                            ' is checked.
                            If oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Radius Or oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Radius Then
                                ConstType = CSettings.RadEyeSill
                            ElseIf snglJoinSweepAng + (1 / 32) > Math.PI / 2 And snglJoinSweepAng - (1 / 32) < Math.PI / 2 Then
                                ConstType = CSettings.RectSill
                            Else
                                ConstType = CSettings.PolyPointSill
                            End If

                            Select Case ConstType
                                ' The head takes its thickness in every handled construction. Only
                                ' a sill running through drops the sill's thickness, and
                                ' head-through gives the same values as side-through.
                                Case ConstructionType.LapHeadThrough
                                    RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                    RetVal(1) = (CSettings.SillO + CSettings.SillT)

                                Case ConstructionType.LapSideThrough
                                    RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                    RetVal(1) = (CSettings.SillO + CSettings.SillT)

                                Case ConstructionType.LapSillThrough
                                    RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                    RetVal(1) = (CSettings.SillO)

                                Case ConstructionType.Miter
                                    RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                    RetVal(1) = (CSettings.SillO + CSettings.SillT)

                                Case ConstructionType.LapThroughClockwise
                                    'This case should not be allowed
                            End Select
                        ' Head/side, the mirror of the side/head case, with the side's value in
                        ' RetVal(1).
                        Case Orientation.LeftSide, Orientation.RightSide
                            'Head/Side Cases
                            If snglJoinSweepAng + (1 / 32) > Math.PI / 2 And snglJoinSweepAng - (1 / 32) < Math.PI / 2 And _
                                        oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Line And oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Line Then
                                ' Right-angle head/side between two lines.
                                ConstType = CSettings.RectHead
                                Select Case ConstType
                                    ' Head runs through: the head uses its offset alone and the
                                    ' side its full depth.
                                    Case ConstructionType.LapHeadThrough
                                        RetVal(0) = CSettings.HeadO
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(1) = CSettings.RightSideO + CSettings.RightSideT
                                        End If

                                    ' Side runs through: both members use their offset alone.
                                    Case ConstructionType.LapSideThrough
                                        RetVal(0) = CSettings.HeadO
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = CSettings.LeftSideO
                                        Else
                                            RetVal(1) = CSettings.RightSideO
                                        End If

                                    Case ConstructionType.LapSillThrough
                                        'This case should not be allowed

                                    Case ConstructionType.Miter
                                        RetVal(0) = (CSettings.HeadO + CSettings.HeadT)

                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = (CSettings.LeftSideO + CSettings.LeftSideT)
                                        Else
                                            RetVal(1) = (CSettings.RightSideO + CSettings.RightSideT)
                                        End If

                                    ' Clockwise lap: with a left side the side drops its
                                    ' thickness; with a right side it keeps it. The head uses
                                    ' HeadO in both cases.
                                    Case ConstructionType.LapThroughClockwise
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.HeadO
                                            RetVal(1) = CSettings.LeftSideO
                                        Else
                                            RetVal(0) = CSettings.HeadO
                                            RetVal(1) = CSettings.RightSideO + CSettings.RightSideT
                                        End If
                                End Select
                                'Greater than PiOver2
                            ElseIf snglJoinSweepAng > Math.PI / 2 Then

                                ' Obtuse head/side: arcs use RadExtEyeSide and two lines use
                                ' PolyTrapSSide.
                                If oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Radius Or oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Radius Then
                                    ConstType = CSettings.RadExtEyeSide
                                Else
                                    ConstType = CSettings.PolyTrapSSide
                                End If
                                ' With an arc involved the construction table runs first, and a
                                ' straight joint may then replace its values.
                                If (oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Radius Or oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Radius) Then
                                    Dim sngSideO As Single
                                    ' Every handled construction here gives the head arc its full
                                    ' depth.
                                    Select Case ConstType
                                        Case ConstructionType.LapHeadThrough
                                            RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                RetVal(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                RetVal(1) = CSettings.RightSideO + CSettings.RightSideT
                                            End If

                                        Case ConstructionType.LapSideThrough
                                            RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                RetVal(1) = CSettings.LeftSideO
                                            Else
                                                RetVal(1) = CSettings.RightSideO
                                            End If

                                        Case ConstructionType.LapSillThrough
                                            'This case should not be allowed

                                        Case ConstructionType.Miter
                                            RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                RetVal(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                RetVal(1) = CSettings.RightSideO + CSettings.RightSideT
                                            End If

                                            ' The side's full depth, falling back to SideO+SideT
                                            ' when that side's total is 0. It is stored in
                                            ' RetVal(1), which changes the value set just above
                                            ' only in that fallback case.
                                            If (oCompSeg1.Orientation = Orientation.LeftSide Or oCompSeg2.Orientation = Orientation.LeftSide) _
                                                And (CSettings.LeftSideO + CSettings.LeftSideT) <> 0 Then
                                                sngSideO = CSettings.LeftSideO + CSettings.LeftSideT
                                            ElseIf (oCompSeg1.Orientation = Orientation.RightSide Or oCompSeg2.Orientation = Orientation.RightSide) _
                                                And (CSettings.RightSideO + CSettings.RightSideT) <> 0 Then
                                                sngSideO = CSettings.RightSideO + CSettings.RightSideT
                                            Else
                                                sngSideO = CSettings.SideO + CSettings.SideT
                                            End If

                                            RetVal(1) = sngSideO
                                            RetVal(0) = (CSettings.HeadO + CSettings.HeadT)

                                        Case ConstructionType.LapThroughClockwise
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                                RetVal(1) = CSettings.LeftSideO
                                            Else
                                                RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                                RetVal(1) = CSettings.RightSideO + CSettings.RightSideT
                                            End If
                                    End Select

                                    ' Exact match after rounding both values to Single, stricter
                                    ' than the 1/32 tolerance used elsewhere: 3.1415927 matches,
                                    ' 3.14 does not. A straight head/side joint then becomes a
                                    ' mitre in which the shallower member takes the smaller depth.
                                    If CSng(snglJoinSweepAng) = CSng(Math.PI) Then
                                        ConstType = ConstructionType.Miter
                                        RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                        RetVal(1) = (CSettings.HeadO + CSettings.HeadT)

                                        Dim sngSideO2 As Single

                                        ' oCompSeg1 is the head member in this branch, so neither
                                        ' orientation test matches and SideO+SideT is the depth
                                        ' compared.
                                        If (oCompSeg1.Orientation = Orientation.LeftSide And (CSettings.LeftSideO + CSettings.LeftSideT) <> 0) Then
                                            sngSideO2 = CSettings.LeftSideO + CSettings.LeftSideT
                                        ElseIf (oCompSeg1.Orientation = Orientation.RightSide And (CSettings.RightSideO + CSettings.RightSideT) <> 0) Then
                                            sngSideO2 = CSettings.RightSideO + CSettings.RightSideT
                                        Else
                                            sngSideO2 = CSettings.SideO + CSettings.SideT
                                        End If

                                        ' If the head is deeper, the head member gets the side's
                                        ' depth and the side gets the head's; otherwise both take
                                        ' the head's depth.
                                        If CSettings.HeadO + CSettings.HeadT > sngSideO2 Then
                                            RetVal(0) = sngSideO2
                                            RetVal(1) = (CSettings.HeadO + CSettings.HeadT)
                                        Else
                                            RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                            RetVal(1) = (CSettings.HeadO + CSettings.HeadT)
                                        End If

                                    End If

                                Else
                                    ' Two lines at an obtuse head/side joint: the same values as
                                    ' the right-angle table.
                                    Select Case ConstType

                                        Case ConstructionType.LapHeadThrough
                                            RetVal(0) = CSettings.HeadO
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                RetVal(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                RetVal(1) = CSettings.RightSideO + CSettings.RightSideT
                                            End If

                                        Case ConstructionType.LapSideThrough
                                            RetVal(0) = CSettings.HeadO
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                RetVal(1) = CSettings.LeftSideO
                                            Else
                                                RetVal(1) = CSettings.RightSideO
                                            End If

                                        Case ConstructionType.LapSillThrough
                                            'This case should not be allowed

                                        Case ConstructionType.Miter
                                            RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                RetVal(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                            Else
                                                RetVal(1) = CSettings.RightSideO + CSettings.RightSideT
                                            End If

                                        Case ConstructionType.LapThroughClockwise
                                            If oCompSeg2.Orientation = Orientation.LeftSide Then
                                                RetVal(0) = CSettings.HeadO
                                                RetVal(1) = CSettings.LeftSideO
                                            Else
                                                RetVal(0) = CSettings.HeadO
                                                RetVal(1) = (CSettings.RightSideO + CSettings.RightSideT)
                                            End If
                                    End Select
                                End If
                            Else
                                If oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Radius Or oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Radius Then
                                    ConstType = CSettings.RadQEyeTSide
                                Else
                                    ConstType = CSettings.PolyTrapTSide
                                End If
                                ' Acute head/side: the head keeps its thickness in every handled
                                ' construction.
                                Select Case ConstType

                                    Case ConstructionType.LapHeadThrough
                                        RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(1) = CSettings.RightSideO + CSettings.RightSideT
                                        End If

                                    Case ConstructionType.LapSideThrough
                                        RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = CSettings.LeftSideO
                                        Else
                                            RetVal(1) = CSettings.RightSideO
                                        End If

                                    Case ConstructionType.LapSillThrough
                                        'This case should not be allowed

                                    Case ConstructionType.Miter
                                        RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(1) = CSettings.LeftSideO + CSettings.LeftSideT
                                        Else
                                            RetVal(1) = CSettings.RightSideO + CSettings.RightSideT
                                        End If

                                    Case ConstructionType.LapThroughClockwise
                                        If oCompSeg2.Orientation = Orientation.LeftSide Then
                                            RetVal(0) = CSettings.HeadO + CSettings.HeadT
                                            RetVal(1) = CSettings.LeftSideO
                                        Else
                                            RetVal(0) = CSettings.HeadO + CSettings.HeadT
                                            RetVal(1) = CSettings.RightSideO + CSettings.RightSideT
                                        End If
                                End Select
                            End If

                        ' Head to step head is a fixed mitre: full head depth when an arc is
                        ' involved, head offset alone between two lines.
                        Case Orientation.LeftStepHead
                            ConstType = ConstructionType.Miter
                            If oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Radius Or oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Radius Then
                                RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                RetVal(1) = (CSettings.HeadO + CSettings.HeadT)
                            Else
                                RetVal(0) = CSettings.HeadO
                                RetVal(1) = CSettings.HeadO
                            End If

                        Case Orientation.RightStepHead
                            ConstType = ConstructionType.Miter
                            If oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Radius Or oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Radius Then
                                RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                RetVal(1) = (CSettings.HeadO + CSettings.HeadT)
                            Else
                                RetVal(0) = CSettings.HeadO
                                RetVal(1) = CSettings.HeadO
                            End If

                        Case Orientation.Head

                            If oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Radius And oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Radius Then
                                ' Two arcs that continue one into the other (one's start equals
                                ' the other's start plus sweep, exactly) are treated as a single
                                ' run, with full head depth on both.
                                If (oCompSeg1.RadSeg.StartAngle = oCompSeg2.RadSeg.StartAngle + oCompSeg2.RadSeg.EndAngle) _
                                    Or (oCompSeg1.RadSeg.StartAngle + oCompSeg1.RadSeg.EndAngle) = oCompSeg2.RadSeg.StartAngle Then
                                    RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                    RetVal(1) = (CSettings.HeadO + CSettings.HeadT)
                                Else
                                    ConstType = CSettings.RadGothicHead
                                    Select Case ConstType

                                        Case ConstructionType.LapHeadThrough, ConstructionType.LapThroughClockwise
                                            ' For the lap constructions, when the first member's
                                            ' centre lies further right both keep full depth;
                                            ' otherwise the second member loses its thickness.
                                            If oCompSeg1.RadSeg.CenterX > oCompSeg2.RadSeg.CenterX Then

                                                RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                                RetVal(1) = (CSettings.HeadO + CSettings.HeadT)
                                            Else
                                                RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                                RetVal(1) = (CSettings.HeadO)
                                            End If

                                        Case ConstructionType.Miter
                                            RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                            RetVal(1) = (CSettings.HeadO + CSettings.HeadT)
                                    End Select
                                End If

                            ElseIf oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Radius Or oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Radius Then
                                ' A line meeting an arc in the head uses full head depth on both
                                ' members.
                                RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                RetVal(1) = (CSettings.HeadO + CSettings.HeadT)

                            Else 'Line / Line
                                ' A horizontal line (exactly equal Y values) at a head/head joint
                                ' gets full depth on both members. PolyClipHead is read only for
                                ' the cut-angle step below, which uses the mitre formula just when
                                ' that setting is Miter.
                                If oCompSeg1.LineSeg.StartY = oCompSeg1.LineSeg.EndY Or oCompSeg2.LineSeg.StartY = oCompSeg2.LineSeg.EndY Then
                                    'This Case Should only be Allowed on Clipped Poly Head cases
                                    ConstType = CSettings.PolyClipHead
                                    RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                    RetVal(1) = (CSettings.HeadO + CSettings.HeadT)

                                Else

                                    ConstType = CSettings.PolyPointHead
                                    Select Case ConstType

                                        Case ConstructionType.LapHeadThrough, ConstructionType.LapThroughClockwise
                                            ' Which member starts further left, and whether its
                                            ' joinery angle at this joint is at least π/2, decide
                                            ' which members keep their thickness.
                                            If oCompSeg1.LineSeg.StartX < oCompSeg2.LineSeg.StartX Then
                                                ' oCompSeg1 starts further left: at π/2 or more it
                                                ' drops its thickness; below that both members keep
                                                ' it.
                                                If oCompSeg1.JoineryEndAngle >= Math.PI / 2 Then
                                                    RetVal(0) = (CSettings.HeadO)
                                                    RetVal(1) = (CSettings.HeadO + CSettings.HeadT)

                                                Else
                                                    RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                                    RetVal(1) = (CSettings.HeadO + CSettings.HeadT)
                                                End If
                                            Else
                                                ' oCompSeg1 does not start further left: at π/2 or
                                                ' more both members drop their thickness; below that
                                                ' only oCompSeg2 does.
                                                If oCompSeg1.JoineryStartAngle >= Math.PI / 2 Then
                                                    RetVal(0) = (CSettings.HeadO)
                                                    RetVal(1) = (CSettings.HeadO)

                                                Else
                                                    RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                                    RetVal(1) = (CSettings.HeadO)
                                                End If

                                            End If

                                        Case ConstructionType.LapSillThrough
                                            'This case should not be allowed

                                        Case ConstructionType.LapSideThrough
                                            'This case should not be allowed

                                        Case ConstructionType.Miter
                                            RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                            RetVal(1) = (CSettings.HeadO + CSettings.HeadT)
                                    End Select
                                End If

                            End If

                    End Select
                ' Left step head first: only LeftSide and Head partners have branches.
                Case Orientation.LeftStepHead

                    Select Case oCompSeg2.Orientation
                        Case Orientation.Sill

                        Case Orientation.LeftSide
                            ' Exact comparison with no tolerance. LineSeg is read, so both members
                            ' must be lines.
                            If oCompSeg1.LineSeg.StartX = oCompSeg2.LineSeg.EndX And oCompSeg1.LineSeg.StartY = oCompSeg2.LineSeg.EndY Then
                                ConstType = CSettings.RectHead
                                Select Case ConstType
                                    ' Head runs through: the head uses its offset alone and the
                                    ' side its full depth.
                                    Case ConstructionType.LapHeadThrough
                                        RetVal(0) = CSettings.HeadO
                                        RetVal(1) = (CSettings.LeftSideO + CSettings.LeftSideT)

                                    ' Side-through and clockwise lap share values: the head at
                                    ' full depth, the side at its offset alone.
                                    Case ConstructionType.LapSideThrough, ConstructionType.LapThroughClockwise
                                        RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                        RetVal(1) = (CSettings.LeftSideO)

                                    Case ConstructionType.Miter
                                        RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                        RetVal(1) = (CSettings.LeftSideO + CSettings.LeftSideT)

                                    Case ConstructionType.LapSillThrough
                                        'This case should not be allowed
                                End Select
                            Else
                                ' Separated ends: a fixed mitre with both members at their offset
                                ' alone.
                                ConstType = ConstructionType.Miter
                                RetVal(0) = CSettings.HeadO
                                RetVal(1) = CSettings.LeftSideO

                            End If
                        Case Orientation.RightSide
                        Case Orientation.LeftStepHead
                        Case Orientation.RightStepHead
                        Case Orientation.Head
                            ' Step head to head: a fixed mitre at the head offset on both sides.
                            ConstType = ConstructionType.Miter
                            RetVal(0) = CSettings.HeadO
                            RetVal(1) = CSettings.HeadO

                    End Select
                Case Orientation.RightStepHead

                    Select Case oCompSeg2.Orientation
                        Case Orientation.Sill
                        Case Orientation.LeftSide
                        Case Orientation.RightSide
                            ' Mirror of the left step-head case: coincident ends get a fixed mitre
                            ' and separated ends use RectHead.
                            If oCompSeg1.LineSeg.StartX = oCompSeg2.LineSeg.EndX And oCompSeg1.LineSeg.StartY = oCompSeg2.LineSeg.EndY Then
                                ConstType = ConstructionType.Miter
                                RetVal(0) = CSettings.HeadO
                                RetVal(1) = (CSettings.RightSideO)
                            Else
                                ' RectHead table for a right step head meeting a right side.
                                ConstType = CSettings.RectHead
                                Select Case ConstType
                                    Case ConstructionType.LapHeadThrough, ConstructionType.LapThroughClockwise
                                        RetVal(0) = CSettings.HeadO
                                        RetVal(1) = (CSettings.RightSideO + CSettings.RightSideT)

                                    Case ConstructionType.LapSideThrough
                                        RetVal(0) = CSettings.HeadO
                                        RetVal(1) = (CSettings.RightSideO)

                                    Case ConstructionType.Miter
                                        RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                                        RetVal(1) = (CSettings.RightSideO + CSettings.RightSideT)

                                    Case ConstructionType.LapSillThrough
                                        'This case should not be allowed
                                End Select
                            End If
                        Case Orientation.LeftStepHead
                        Case Orientation.RightStepHead
                        Case Orientation.Head
                            ' Step head to head: a fixed mitre at the head offset on both sides.
                            ConstType = ConstructionType.Miter
                            RetVal(0) = CSettings.HeadO
                            RetVal(1) = CSettings.HeadO

                    End Select

                ' An octagon head is a full-depth mitre whatever its partner's orientation.
                Case Orientation.OctagonHead
                    ConstType = ConstructionType.Miter
                    RetVal(0) = (CSettings.HeadO + CSettings.HeadT)
                    RetVal(1) = (CSettings.HeadO + CSettings.HeadT)

            End Select
        End If

        ' Cut angles for two lines: a mitre splits the joint, π/2 - angle/2, and other
        ' constructions use |angle - π/2|. Example: at π/2 a mitre gives π/4 and a lap gives 0; at
        ' 3π/4 a mitre gives π/8 and a lap gives π/4.
        If oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Line And oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Line Then
            If ConstType = ConstructionType.Miter Then
                ' Within 0.03125 means oCompSeg2 ends where oCompSeg1 starts, so the angle goes on
                ' oCompSeg1's start and oCompSeg2's end; otherwise it goes on oCompSeg1's end and
                ' oCompSeg2's start. CalcCompLengths keeps only the first argument's copy.
                If (oCompSeg1.LineSeg.StartX + 0.03125F > oCompSeg2.LineSeg.EndX And (oCompSeg1.LineSeg.StartX - 0.03125F < oCompSeg2.LineSeg.EndX) And (oCompSeg1.LineSeg.StartY + 0.03125F > oCompSeg2.LineSeg.EndY And oCompSeg1.LineSeg.StartY - 0.03125F < oCompSeg2.LineSeg.EndY)) Then
                    oCompSeg1.StartCutAngle = Math.PI / 2 - (snglJoinSweepAng / 2)
                    oCompSeg2.EndCutAngle = Math.PI / 2 - (snglJoinSweepAng / 2)
                Else
                    oCompSeg2.StartCutAngle = Math.PI / 2 - (snglJoinSweepAng / 2)
                    oCompSeg1.EndCutAngle = Math.PI / 2 - (snglJoinSweepAng / 2)
                End If
            Else

                If (oCompSeg1.LineSeg.StartX + 0.03125F > oCompSeg2.LineSeg.EndX And (oCompSeg1.LineSeg.StartX - 0.03125F < oCompSeg2.LineSeg.EndX) And (oCompSeg1.LineSeg.StartY + 0.03125F > oCompSeg2.LineSeg.EndY And oCompSeg1.LineSeg.StartY - 0.03125F < oCompSeg2.LineSeg.EndY)) Then
                    oCompSeg1.StartCutAngle = Math.Abs(snglJoinSweepAng - Math.PI / 2)
                    oCompSeg2.EndCutAngle = Math.Abs(snglJoinSweepAng - Math.PI / 2)
                Else
                    oCompSeg2.StartCutAngle = Math.Abs(snglJoinSweepAng - Math.PI / 2)
                    oCompSeg1.EndCutAngle = Math.Abs(snglJoinSweepAng - Math.PI / 2)
                End If
            End If
        ElseIf oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Radius And oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Radius Then
            ' Arc/arc: whichever of oCompSeg1's cut angles is still unset (-1) becomes 0.
            If oCompSeg1.StartCutAngle >= 0 Then
                oCompSeg1.EndCutAngle = 0
            Else
                oCompSeg1.StartCutAngle = 0
            End If
        Else ' for the remaining cases, calculate the distance using the rule of sines
            ' Line/arc joint: finds two corner points whose spacing, compared with the line
            ' member's thickness, gives the cut angle through acos(T / spacing).
            Dim RuleOfSines As Double
            Dim LineOrient As Integer = 1
            Dim LoopSeg As LineSegment
            Dim ConnectingSeg As CompSegment
            Dim LineSeg As CompSegment
            Dim RadSeg As RadiusSegment
            Dim RuleOfSinesPoint1 As New Point
            Dim RuleOfSinesPoint2 As New Point
            ' The line goes into LineSeg and the arc into ConnectingSeg. When the line is on the
            ' far side of the joint in loop order, it is reversed so that its end meets the arc.
            ' LineOrient then becomes -1, because reversing a line flips the side OffsetLine moves
            ' it to.
            If oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Line Then
                LineSeg = oCompSeg1
                ConnectingSeg = oCompSeg2
                If Not oCompSeg1First Then
                    LineSeg.Seg = New LineSegment(LineSeg.LineSeg.EndX, LineSeg.LineSeg.EndY, LineSeg.LineSeg.StartX, LineSeg.LineSeg.StartY)
                    LineSeg.LineSeg = LineSeg.Seg
                    LineOrient = -1
                End If
            Else
                ConnectingSeg = oCompSeg1
                LineSeg = oCompSeg2
                If oCompSeg1First Then
                    LineSeg.Seg = New LineSegment(LineSeg.LineSeg.EndX, LineSeg.LineSeg.EndY, LineSeg.LineSeg.StartX, LineSeg.LineSeg.StartY)
                    LineSeg.LineSeg = LineSeg.Seg
                    LineOrient = -1
                End If
            End If

            LoopSeg = LineSeg.LineSeg
            RadSeg = ConnectingSeg.RadSeg

            ' The two points differ in whether the line member's offset includes its thickness,
            ' and for a mitre whether the arc side's does too. Which offsets are used depends on
            ' the line's orientation and on the construction.
            Select Case LineSeg.Orientation
                Case Orientation.LeftSide, Orientation.Head, Orientation.RightSide
                    Select Case ConstType
                        ' Lap constructions: the arc side stays at HeadO while the line side moves
                        ' from O to O+T.
                        Case ConstructionType.LapHeadThrough, ConstructionType.LapThroughClockwise
                            If LineSeg.Orientation = Orientation.LeftSide Then
                                RuleOfSinesPoint1 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * CSettings.LeftSideO, CSettings.HeadO)
                                RuleOfSinesPoint2 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.LeftSideO + CSettings.LeftSideT), CSettings.HeadO)
                            ElseIf LineSeg.Orientation = Orientation.RightSide Then
                                RuleOfSinesPoint1 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * CSettings.RightSideO, CSettings.HeadO)
                                RuleOfSinesPoint2 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.RightSideO + CSettings.RightSideT), CSettings.HeadO)
                            Else
                                RuleOfSinesPoint1 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * CSettings.SideO, CSettings.HeadO)
                                RuleOfSinesPoint2 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.SideO + CSettings.SideT), CSettings.HeadO)
                            End If
                        ' Side runs through: the arc side is at full head depth for both points.
                        Case ConstructionType.LapSideThrough
                            If LineSeg.Orientation = Orientation.LeftSide Then
                                RuleOfSinesPoint1 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * CSettings.LeftSideO, (CSettings.HeadO + CSettings.HeadT))
                                RuleOfSinesPoint2 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.LeftSideO + CSettings.LeftSideT), (CSettings.HeadO + CSettings.HeadT))
                            ElseIf LineSeg.Orientation = Orientation.RightSide Then
                                RuleOfSinesPoint1 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.RightSideO), (CSettings.HeadO + CSettings.HeadT))
                                RuleOfSinesPoint2 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.RightSideO + CSettings.RightSideT), (CSettings.HeadO + CSettings.HeadT))
                            Else
                                RuleOfSinesPoint1 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.SideO), (CSettings.HeadO + CSettings.HeadT))
                                RuleOfSinesPoint2 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.SideO + CSettings.SideT), (CSettings.HeadO + CSettings.HeadT))
                            End If
                        Case ConstructionType.LapSillThrough
                            'This case should not be allowed
                        Case ConstructionType.Miter
                            ' A straight joint (exactly π in Single) needs no intersection. The
                            ' points are set the member's thickness apart, so for a side member
                            ' the spacing equals its thickness, acos(1) = 0, and there is no cut.
                            If CSng(snglJoinSweepAng) = CSng(Math.PI) Then
                                RuleOfSinesPoint1.X = 0
                                RuleOfSinesPoint1.Y = 0
                                If LineSeg.Orientation = Orientation.LeftSide Then
                                    RuleOfSinesPoint2.X = (CSettings.LeftSideT)
                                ElseIf LineSeg.Orientation = Orientation.RightSide Then
                                    RuleOfSinesPoint2.X = (CSettings.RightSideT)
                                Else
                                    RuleOfSinesPoint2.X = (CSettings.SideT)
                                End If
                                RuleOfSinesPoint2.Y = 0
                            Else
                                If LineSeg.Orientation = Orientation.LeftSide Then
                                    RuleOfSinesPoint1 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.LeftSideO + CSettings.LeftSideT), (CSettings.HeadO + CSettings.HeadT))
                                    RuleOfSinesPoint2 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.LeftSideO), CSettings.HeadO)
                                ElseIf LineSeg.Orientation = Orientation.RightSide Then
                                    RuleOfSinesPoint1 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.RightSideO + CSettings.RightSideT), (CSettings.HeadO + CSettings.HeadT))
                                    RuleOfSinesPoint2 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.RightSideO), CSettings.HeadO)
                                Else
                                    RuleOfSinesPoint1 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.SideO + CSettings.SideT), (CSettings.HeadO + CSettings.HeadT))
                                    RuleOfSinesPoint2 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * CSettings.SideO, CSettings.HeadO)
                                End If
                            End If
                    End Select
                ' Step heads use the head offset on both sides, with and without thickness.
                Case Orientation.LeftStepHead, Orientation.RightStepHead
                    RuleOfSinesPoint1 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * CSettings.HeadO, CSettings.HeadO)
                    RuleOfSinesPoint2 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.HeadO + CSettings.HeadT), CSettings.HeadO + CSettings.HeadT)

                Case Orientation.Sill
                    Select Case ConstType
                        Case ConstructionType.LapHeadThrough, ConstructionType.LapThroughClockwise
                            RuleOfSinesPoint1 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * CSettings.SillO, CSettings.HeadO)
                            RuleOfSinesPoint2 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.SillO + CSettings.SillT), CSettings.HeadO)
                        ' LapSideThrough sets no points, so both stay as created, the spacing
                        ' below is 0, and the cut angle becomes 0.
                        Case ConstructionType.LapSideThrough
                        Case ConstructionType.LapSillThrough
                            RuleOfSinesPoint1 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * CSettings.SillO, (CSettings.HeadO + CSettings.HeadT))
                            RuleOfSinesPoint2 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.SillO + CSettings.SillT), (CSettings.HeadO + CSettings.HeadT))
                        Case ConstructionType.Miter
                            RuleOfSinesPoint1 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * (CSettings.SillO + CSettings.SillT), (CSettings.HeadO + CSettings.HeadT))
                            RuleOfSinesPoint2 = GetConnectionLoc(LineSeg, ConnectingSeg, LineOrient * CSettings.SillO, CSettings.HeadO)
                    End Select
            End Select

            Dim dLength As Double
            dLength = Math.Sqrt(Math.Pow(RuleOfSinesPoint1.X - RuleOfSinesPoint2.X, 2) + (Math.Pow(RuleOfSinesPoint1.Y - RuleOfSinesPoint2.Y, 2)))

            ' Zero spacing gives a cut angle of 0. Example for a left side with LeftSideT 2:
            ' spacing 2.3094 gives temp 0.866 and an angle of π/6, while spacing 2 gives 0.
            ' Orientations without a case keep the joinery angle found above.
            If dLength > 0 Then
                Select Case LineSeg.Orientation
                    Case Orientation.LeftStepHead, Orientation.Head, Orientation.RightStepHead
                        Dim temp As Double = CSettings.HeadT / dLength
                        ' Values above 1 by less than 0.0001 are clamped to ±1 so that rounding
                        ' does not make Math.Acos return NaN; anything further out is passed on
                        ' unchanged.
                        If Math.Abs(1 - Math.Abs(temp)) < 0.0001 AndAlso Math.Abs(temp) - 1 > 0 Then
                            If temp > 0 Then
                                temp = 1
                            Else
                                temp = -1
                            End If
                        End If
                        snglJoinSweepAng = Math.Acos(temp)
                    Case Orientation.LeftSide
                        Dim temp As Double = CSettings.LeftSideT / dLength
                        If Math.Abs(1 - Math.Abs(temp)) < 0.0001 AndAlso Math.Abs(temp) - 1 > 0 Then
                            If temp > 0 Then
                                temp = 1
                            Else
                                temp = -1
                            End If
                        End If
                        snglJoinSweepAng = Math.Acos(temp)
                    Case Orientation.RightSide
                        Dim temp As Double = CSettings.RightSideT / dLength
                        If Math.Abs(1 - Math.Abs(temp)) < 0.0001 AndAlso Math.Abs(temp) - 1 > 0 Then
                            If temp > 0 Then
                                temp = 1
                            Else
                                temp = -1
                            End If
                        End If
                        snglJoinSweepAng = Math.Acos(temp)
                    Case Orientation.Sill
                        Dim temp As Double = CSettings.SillT / dLength
                        If Math.Abs(1 - Math.Abs(temp)) < 0.0001 AndAlso Math.Abs(temp) - 1 > 0 Then
                            If temp > 0 Then
                                temp = 1
                            Else
                                temp = -1
                            End If
                        End If
                        snglJoinSweepAng = Math.Acos(temp)
                End Select
            Else
                snglJoinSweepAng = 0
            End If
            ' Fills the first still-unset cut angle of oCompSeg1.
            If oCompSeg1.StartCutAngle >= 0 Then
                oCompSeg1.EndCutAngle = snglJoinSweepAng
            Else
                oCompSeg1.StartCutAngle = snglJoinSweepAng
            End If
        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the corner where oCompSeg1, moved by CompOffset1, meets oCompSeg2, moved by
    ''' CompOffset2. Both members arrive as structure copies and the offset segments are new
    ''' objects, so the callers' segments do not move. Lines are shifted sideways and arcs change
    ''' radius; Fillet then joins the two, and the corner is read from the line end it moved, or
    ''' from a circle intersection when both members are arcs.
    ''' </summary>
    Public Shared Function GetConnectionLoc(ByVal oCompSeg1 As CompSegment, ByVal oCompSeg2 As CompSegment, ByVal CompOffset1 As Single, ByVal CompOffset2 As Single) As Point

        Dim oLineSeg As LineSegment

        Dim oLineSegOffset() As LineSegment
        Dim oRadOffset() As RadiusSegment

        Dim oISeg1() As ISegment
        Dim oGeom As New Point
        ReDim oLineSegOffset(1)
        ReDim oRadOffset(1)
        ReDim oISeg1(1)

        ' Makes sure the typed view matches Seg before it is used.
        If oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Line Then
            oCompSeg1.LineSeg = oCompSeg1.Seg
        ElseIf oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Radius Then
            oCompSeg1.RadSeg = oCompSeg1.Seg
        End If

        If oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Line Then
            oCompSeg2.LineSeg = oCompSeg2.Seg
        ElseIf oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Radius Then
            oCompSeg2.RadSeg = oCompSeg2.Seg
        End If

        'Offset the line by the CompOffset to make a new temp line
        If oCompSeg1.Seg.SegmentType = Segment.SegmentTypes.Line Then
            ' The offset is negated for OffsetLine. Taking GetAngle as 0 for a line running along
            ' +X, a positive CompOffset1 moves that line by +CompOffset1 in Y.
            oLineSegOffset(0) = OffsetLine(oCompSeg1.LineSeg, -CompOffset1)
            oISeg1(0) = New LineSegment(oLineSegOffset(0).StartX, oLineSegOffset(0).StartY, oLineSegOffset(0).EndX, oLineSegOffset(0).EndY)
        Else
            ' A positive sweep grows the radius by the offset and a negative sweep shrinks it, the
            ' same rule CalcCompLengths uses for OSRadius: radius 20 with offset 3 gives 23 or 17.
            If oCompSeg1.RadSeg.EndAngle > 0 Then
                oRadOffset(0) = OffsetRadius(oCompSeg1.RadSeg, -CompOffset1)
            Else
                oRadOffset(0) = OffsetRadius(oCompSeg1.RadSeg, CompOffset1)
            End If
            ' A fresh RadiusSegment, so Fillet cannot touch the OffsetRadius result used in the
            ' arc/arc tests below.
            oISeg1(0) = New RadiusSegment(oRadOffset(0).Radius, oRadOffset(0).CenterX, oRadOffset(0).CenterY, oRadOffset(0).StartAngle, oRadOffset(0).EndAngle)
        End If

        'Offset the line by the CompOffset to make a new temp line
        If oCompSeg2.Seg.SegmentType = Segment.SegmentTypes.Line Then
            ' Same negation as for the first member, so both members move towards the same side of
            ' the loop.
            oLineSegOffset(1) = OffsetLine(oCompSeg2.LineSeg, -(CompOffset2))
            oISeg1(1) = New LineSegment(oLineSegOffset(1).StartX, oLineSegOffset(1).StartY, oLineSegOffset(1).EndX, oLineSegOffset(1).EndY)
        Else
            If oCompSeg2.RadSeg.EndAngle > 0 Then
                oRadOffset(1) = OffsetRadius(oCompSeg2.RadSeg, -CompOffset2)
            Else
                oRadOffset(1) = OffsetRadius(oCompSeg2.RadSeg, CompOffset2)
            End If
            oISeg1(1) = New RadiusSegment(oRadOffset(1).Radius, oRadOffset(1).CenterX, oRadOffset(1).CenterY, oRadOffset(1).StartAngle, oRadOffset(1).EndAngle)
        End If

        ' Moves the shared end of whichever member is a line onto the other member; two arcs are
        ' left unchanged.
        Fillet(oISeg1(0), oISeg1(1))

        ' When the first member is a line, its end was moved to the corner; otherwise the second
        ' member's start was.
        If oISeg1(0).SegmentType = Segment.SegmentTypes.Line Then
            oLineSeg = oISeg1(0)
            oGeom.X = oLineSeg.EndX
            oGeom.Y = oLineSeg.EndY
        ElseIf oISeg1(1).SegmentType = Segment.SegmentTypes.Line Then
            oLineSeg = oISeg1(1)
            oGeom.X = oLineSeg.StartX
            oGeom.Y = oLineSeg.StartY
        Else
            ' oISeg1(0) and oISeg1(1) are both radii.
            If oRadOffset(0).CenterX = oRadOffset(1).CenterX And oRadOffset(0).CenterY = oRadOffset(1).CenterY Then
                ' Concentric arcs: the corner is the first arc's start.
                oGeom.X = oRadOffset(0).CenterX + (oRadOffset(0).Radius * Math.Cos(oRadOffset(0).StartAngle))
                oGeom.Y = oRadOffset(0).CenterY + (oRadOffset(0).Radius * Math.Sin(oRadOffset(0).StartAngle))
            Else

                ' Up to three tries: as given, with the first arc's start one turn later, and with
                ' the second arc's start one turn later, so that ends differing by 2π still match.
                ' The shifted angles are used only in the matching tests; the points come from the
                ' unshifted angles. The loop stops at the first corner with both coordinates above
                ' 0.
                For i As Integer = 0 To 2

                    Dim sngStartAngle As Double = oRadOffset(0).StartAngle
                    If i = 1 Then
                        sngStartAngle = sngStartAngle + 2 * Math.PI
                    End If

                    Dim sngEndAngle As Double = oRadOffset(1).StartAngle
                    If i = 2 Then
                        sngEndAngle = sngEndAngle + 2 * Math.PI
                    End If

                    ' The first arc ends where the second starts (within 1/32 rad), so its end is
                    ' the corner.
                    If (sngStartAngle + oRadOffset(0).EndAngle) + (1 / 32) > sngEndAngle And (sngStartAngle + oRadOffset(0).EndAngle) - (1 / 32) < sngEndAngle Then
                        oGeom.X = oRadOffset(0).CenterX + (oRadOffset(0).Radius) * (Math.Cos(oRadOffset(0).StartAngle + oRadOffset(0).EndAngle))
                        oGeom.Y = oRadOffset(0).CenterY + (oRadOffset(0).Radius) * (Math.Sin(oRadOffset(0).StartAngle + oRadOffset(0).EndAngle))
                    Else
                        ' The second arc ends where the first starts, so the first arc's start is
                        ' the corner.
                        If (sngEndAngle + oRadOffset(1).EndAngle) + (1 / 32) > sngStartAngle And (sngEndAngle + oRadOffset(1).EndAngle) - (1 / 32) < sngStartAngle Then
                            oGeom.X = oRadOffset(0).CenterX + (oRadOffset(0).Radius * (Math.Cos(oRadOffset(0).StartAngle)))
                            oGeom.Y = oRadOffset(0).CenterY + (oRadOffset(0).Radius * (Math.Sin(oRadOffset(0).StartAngle)))
                        Else
                            Dim CenterDist As Double

                            ' Distance between the offset centres, compared with the radii to tell
                            ' apart circles that miss, nest or cross.
                            CenterDist = Math.Sqrt(Math.Pow(oRadOffset(0).CenterX - oRadOffset(1).CenterX, 2) + Math.Pow(oRadOffset(0).CenterY - oRadOffset(1).CenterY, 2))

                            ' Circles that are apart by at most 0.03125 use the point on the first
                            ' circle facing the second centre; further apart, nothing is set on
                            ' this try.
                            If CenterDist > oRadOffset(0).Radius + oRadOffset(1).Radius Then
                                'The two radius ends are not touching each other. Extend the end of seg 1 to the point toward the other center.
                                If CenterDist <= oRadOffset(0).Radius + oRadOffset(1).Radius + 0.03125F Then
                                    Dim angle As Double = SharedLibrary.DrawingHelpers.GetAngle(oRadOffset(0).CenterX, oRadOffset(0).CenterY, oRadOffset(1).CenterX, oRadOffset(1).CenterY)
                                    oGeom.X = (oRadOffset(0).CenterX + (oRadOffset(0).Radius * Math.Cos(angle)))
                                    oGeom.Y = (oRadOffset(0).CenterY + (oRadOffset(0).Radius * Math.Sin(angle)))
                                End If
                            ElseIf CenterDist < Math.Abs(oRadOffset(0).Radius - oRadOffset(1).Radius) Then
                            Else
                                'The two circles intersect each other, find the points of intersection.
                                'DD is the distance from the first center to the point D on the line between the centers,
                                'where the chord through both intersection points crosses it at a right angle:
                                'DD = (R1^2 - R2^2 + CenterDist^2) / (2 * CenterDist)
                                'The half chord is d1 = Sqrt(R1^2 - DD^2); adding it perpendicular to the center line at D
                                'gives the two points of intersection.
                                'The fillet point is the one closest to the start of seg 1.
                                Dim DD As Double
                                Dim d1 As Double
                                Dim DPoint As New Point
                                Dim PointOfIntersection1 As Point
                                Dim PointOfIntersection2 As Point
                                ' Example: radii 5 and 5 with centres 6 apart give DD = (25 - 25 +
                                ' 36) / 12 = 3 and d1 = 4, so the points lie 4 either side of the
                                ' midpoint.
                                DD = ((Math.Pow(oRadOffset(0).Radius, 2)) - (Math.Pow(oRadOffset(1).Radius, 2)) + (Math.Pow(CenterDist, 2))) / (2 * CenterDist)
                                'Get the point D
                                DPoint.X = oRadOffset(0).CenterX + DD * (oRadOffset(1).CenterX - oRadOffset(0).CenterX) / CenterDist
                                DPoint.Y = oRadOffset(0).CenterY + DD * (oRadOffset(1).CenterY - oRadOffset(0).CenterY) / CenterDist
                                d1 = Math.Sqrt(Math.Pow(oRadOffset(0).Radius, 2) - Math.Pow(DD, 2))
                                'Get the Points of Intersection
                                PointOfIntersection1 = New Point
                                PointOfIntersection2 = New Point
                                ' The two crossings sit d1 away from D along the unit vector
                                ' perpendicular to the line joining the centres.
                                PointOfIntersection1.X = DPoint.X + (d1 * (oRadOffset(1).CenterY - oRadOffset(0).CenterY) / CenterDist)
                                PointOfIntersection1.Y = DPoint.Y - (d1 * (oRadOffset(1).CenterX - oRadOffset(0).CenterX) / CenterDist)
                                PointOfIntersection2.X = DPoint.X - (d1 * (oRadOffset(1).CenterY - oRadOffset(0).CenterY) / CenterDist)
                                PointOfIntersection2.Y = DPoint.Y + (d1 * (oRadOffset(1).CenterX - oRadOffset(0).CenterX) / CenterDist)

                                Dim Length1 As Double
                                Dim Length2 As Double

                                'Get the distance between these points and the start of seg 1
                                Dim SPoint As New Point
                                ' Start of the first arc; the crossing nearer to it is taken as
                                ' the corner.
                                SPoint.X = oRadOffset(0).CenterX + oRadOffset(0).Radius * Math.Cos(oRadOffset(0).StartAngle)
                                SPoint.Y = oRadOffset(0).CenterY + oRadOffset(0).Radius * Math.Sin(oRadOffset(0).StartAngle)
                                Length1 = Math.Sqrt((Math.Pow(PointOfIntersection1.X - SPoint.X, 2)) + (Math.Pow(PointOfIntersection1.Y - SPoint.Y, 2)))
                                Length2 = Math.Sqrt((Math.Pow(PointOfIntersection2.X - SPoint.X, 2)) + (Math.Pow(PointOfIntersection2.Y - SPoint.Y, 2)))
                                ' Ties go to the second point.
                                If Length1 < Length2 Then
                                    oGeom.X = (PointOfIntersection1.X)
                                    oGeom.Y = (PointOfIntersection1.Y)
                                Else
                                    oGeom.X = (PointOfIntersection2.X)
                                    oGeom.Y = (PointOfIntersection2.Y)
                                End If
                            End If
                        End If
                    End If


                    If oGeom.X > 0 And oGeom.Y > 0 Then Exit For
                Next i
            End If
        End If

        Return oGeom
    End Function

    ''' <summary>
    ''' Joins ISeg1's end to ISeg2's start. Two lines are both cut or extended to the crossing of
    ''' their infinite lines, and parallel lines stay as they are. For a line and an arc only the
    ''' line moves: its end, or its start when the arc comes first, is placed on the circle. Two
    ''' arcs are left unchanged. The changes are made on the segment objects themselves.
    ''' </summary>
    Public Shared Sub Fillet(ByRef ISeg1 As ISegment, ByRef ISeg2 As ISegment)

        Dim RetVal As Boolean
        Dim LSeg1 As LineSegment
        Dim LSeg2 As LineSegment
        Dim RSeg As RadiusSegment
        Dim RSeg1 As RadiusSegment
        Dim RSeg2(1) As RadiusSegment
        Dim XCoord As Double
        Dim YCoord As Double

        ' Either argument missing leaves both unchanged.
        If ISeg1 Is Nothing Or ISeg2 Is Nothing Then Exit Sub
        If ISeg1.SegmentType = Segment.SegmentTypes.Line And ISeg2.SegmentType = Segment.SegmentTypes.Line Then
            LSeg1 = ISeg1
            LSeg2 = ISeg2
            ' False for parallel or both-vertical lines, and then nothing moves.
            RetVal = GetConnectionPoint(LSeg1, LSeg2, XCoord, YCoord)
            If RetVal = True Then
                ' LSeg1 and LSeg2 refer to the same objects as the arguments, so the caller's
                ' segments change.
                LSeg1.EndX = XCoord
                LSeg1.EndY = YCoord
                LSeg2.StartX = XCoord
                LSeg2.StartY = YCoord
            End If
        ElseIf ISeg1.SegmentType = Segment.SegmentTypes.Line And ISeg2.SegmentType = Segment.SegmentTypes.Radius _
            Or ISeg1.SegmentType = Segment.SegmentTypes.Radius And ISeg2.SegmentType = Segment.SegmentTypes.Line Then

            'Fillet Radial Segment with Line Segment
            If ISeg1.SegmentType = Segment.SegmentTypes.Line Then
                ' Moves the line's end onto the circle, choosing the crossing nearer the end of
                ' the arc's sweep.
                GetLineRadiusConnection(ISeg1, ISeg2, False)
            Else
                'ISeg1 Is A radial Element.
                LSeg2 = ISeg2
                ' Arc first: the line is reversed and the arc is re-expressed from its end with
                ' the sweep negated. The same "move the line end to the arc" routine then moves
                ' the original line's start, choosing the crossing nearer the original arc's
                ' start.
                LSeg1 = New LineSegment(LSeg2.EndX, LSeg2.EndY, LSeg2.StartX, LSeg2.StartY)
                RSeg = ISeg1
                RSeg1 = New RadiusSegment(RSeg.Radius, RSeg.CenterX, RSeg.CenterY, RSeg.StartAngle + RSeg.EndAngle, -RSeg.EndAngle)
                GetLineRadiusConnection(LSeg1, RSeg1, False)
                ' Copies the result back in the original direction.
                LSeg2.StartX = LSeg1.EndX
                LSeg2.StartY = LSeg1.EndY
                LSeg2.EndX = LSeg1.StartX
                LSeg2.EndY = LSeg1.StartY
                ISeg2 = LSeg2
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns a new line moved sideways by oDist along (sin a, -cos a), where a is GetAngle of the
    ''' line: with a = 0 the move is (0, -oDist), and with a = π/2 it is (oDist, 0). The input line
    ''' is not changed.
    ''' </summary>
    Public Shared Function OffsetLine(ByVal oLine As LineSegment, ByVal oDist As Single) As LineSegment

        Dim NewLine As New LineSegment

        Dim dAngle As Double

        dAngle = SharedLibrary.DrawingHelpers.GetAngle(oLine)
        NewLine.StartX = oLine.StartX + (oDist * Math.Sin(dAngle))
        NewLine.StartY = oLine.StartY - (oDist * Math.Cos(dAngle))
        NewLine.EndX = oLine.EndX + (oDist * Math.Sin(dAngle))
        NewLine.EndY = oLine.EndY - (oDist * Math.Cos(dAngle))

        Return NewLine

    End Function

    ''' <summary>
    ''' Returns a concentric copy with Radius - Dist and the same angles, so a negative Dist grows
    ''' the radius: 20 with Dist -3 gives 23.
    ''' </summary>
    Public Shared Function OffsetRadius(ByVal oRadius As RadiusSegment, ByVal Dist As Single) As RadiusSegment
        'This does not take into account a radius offset that makes it smaller than 0.

        Dim NewRadius As New RadiusSegment

        NewRadius.CenterX = oRadius.CenterX
        NewRadius.CenterY = oRadius.CenterY
        NewRadius.EndAngle = oRadius.EndAngle
        NewRadius.Radius = oRadius.Radius - Dist
        NewRadius.StartAngle = oRadius.StartAngle

        Return NewRadius

    End Function

    ''' <summary>
    ''' Finds where the infinite lines through Line1 and Line2 cross and returns the point through
    ''' XCoord and YCoord. Returns False, leaving the coordinates alone, when both lines are
    ''' vertical or their slopes are equal. Example: (0,0)-(10,10) and (0,10)-(10,0) have slopes 1
    ''' and -1 and intercepts 0 and 10, so X = (10 - 0) / (1 + 1) = 5 and Y = 5.
    ''' </summary>
    Public Shared Function GetConnectionPoint(ByVal Line1 As LineSegment, ByVal Line2 As LineSegment, ByRef XCoord As Double, ByRef YCoord As Double) As Boolean
        Dim CY1 As Double
        Dim CY2 As Double
        Dim RetVal As Boolean
        Dim l1m As Double
        Dim l2m As Double


        'Here is the situation if the line is vertical
        If Line1.StartX = Line1.EndX Or Line2.StartX = Line2.EndX Then 'Vertical Alignment
            ' Two vertical lines give no single crossing, so nothing is returned.
            If Line1.StartX = Line1.EndX And Line2.StartX = Line2.EndX Then
                'Both Lines are Vertical. No connection point
            Else 'One Line is Vertical
                'Get the angle of the sloping Line.
                Dim LoopLine As LineSegment
                Dim VertLine As LineSegment
                Dim dAngle As Double

                If Line1.StartX = Line1.EndX Then
                    VertLine = Line1
                    LoopLine = Line2
                Else
                    LoopLine = Line1
                    VertLine = Line2
                End If

                dAngle = SharedLibrary.DrawingHelpers.GetAngle(LoopLine)
                RetVal = True
                ' The vertical line fixes X, and Y follows from the other line's start and the
                ' tangent of its angle.
                XCoord = VertLine.StartX
                YCoord = LoopLine.StartY + ((XCoord - LoopLine.StartX) * Math.Tan(dAngle))

            End If


        Else
            ' Slopes. The vertical cases were handled above, so neither divisor is 0 here.
            l1m = (Line1.EndY - Line1.StartY) / (Line1.EndX - Line1.StartX)
            l2m = (Line2.EndY - Line2.StartY) / (Line2.EndX - Line2.StartX)
            If l1m <> l2m Then

                ' Y intercepts: each line's Y at X = 0.
                CY1 = ((Line1.EndY - Line1.StartY) / (Line1.EndX - Line1.StartX) * (-(Line1.StartX))) + (Line1.StartY)
                CY2 = ((Line2.EndY - Line2.StartY) / (Line2.EndX - Line2.StartX) * (-(Line2.StartX))) + (Line2.StartY)

                'Line 1 is a vertical Line
                If Line1.EndX = Line1.StartX Then
                    XCoord = Line1.StartX
                ElseIf Line2.EndX = Line2.StartX Then
                    XCoord = Line2.StartX
                Else
                    XCoord = (CY2 - CY1) / (l1m - l2m)
                End If

                If Line1.EndX = Line1.StartX Then
                    YCoord = (l2m * XCoord) + CY2
                Else
                    YCoord = (l1m * XCoord) + CY1
                End If

                RetVal = True
            End If

        End If

        If RetVal = True Then Return True Else Return False

    End Function

    ''' <summary>
    ''' Moves LineSeg's end to where the infinite line through it crosses the circle of RadiusSeg.
    ''' The function returns Nothing; the result is only in the ByRef LineSeg. The line is first
    ''' shifted so that the centre is the origin. Alpha is the cross product of the two shifted
    ''' endpoints, and the discriminant r²·DR² - Alpha² tells a miss (&lt; 0), a touch (0) or two
    ''' crossings (&gt; 0). A miss leaves the line unchanged.
    ''' </summary>
    Public Shared Function GetLineRadiusConnection(ByRef LineSeg As LineSegment, ByRef RadiusSeg As RadiusSegment, Optional ByVal InDirectionOfLine As Boolean = False) As LineSegment
        Dim Alpha As Double
        Dim Discriminant As Double
        Dim DX As Double
        Dim DY As Double
        Dim DR As Double
        Dim SGN As Single
        Dim RadiusX1 As Single
        Dim RadiusY1 As Single
        Dim RadiusX2 As Single
        Dim RadiusY2 As Single
        Dim Point1 As Point
        Dim Point2 As Point

        ' Endpoints relative to the circle centre.
        RadiusX1 = LineSeg.StartX - RadiusSeg.CenterX
        RadiusY1 = LineSeg.StartY - RadiusSeg.CenterY
        RadiusX2 = LineSeg.EndX - RadiusSeg.CenterX
        RadiusY2 = LineSeg.EndY - RadiusSeg.CenterY

        DX = RadiusX2 - RadiusX1

        DY = RadiusY2 - RadiusY1

        DR = Math.Sqrt(Math.Pow(DX, 2) + Math.Pow(DY, 2))

        ' Example: centre (0,0), radius 5, line (-10,3)-(10,3) give DX 20, DY 0, DR 20, Alpha -60
        ' and a discriminant of 10000 - 3600 = 6400, so the crossings are (4,3) and (-4,3).
        Alpha = RadiusX1 * RadiusY2 - RadiusX2 * RadiusY1

        Dim Roffset As Single

        Roffset = RadiusSeg.Radius
        ' A DY of 0 counts as positive.
        If DY < 0 Then SGN = -1 Else SGN = 1

        'These X,Y points will be relative to the radius center, not the 0,0

        Point1 = New Point
        Point2 = New Point

        Discriminant = Math.Pow(Roffset, 2) * Math.Pow(DR, 2) - Math.Pow(Alpha, 2)
        If Discriminant < 0 And Discriminant > -0.75 Then Discriminant = 0 'This allows the drafter some change to fit on the arc
        ' Near-vertical lines (|DX| ≤ 0.001): a line within 0.001 of the circle's left or right
        ' edge counts as touching, and a line strictly inside sets Discriminant to 1. That only
        ' selects the two-crossing branch; the points there are computed from the full expression.
        If Math.Abs(DX) <= 0.001 Then
            If Math.Abs(LineSeg.StartX - (RadiusSeg.CenterX + RadiusSeg.Radius)) < 0.001 Or Math.Abs(LineSeg.StartX - (RadiusSeg.CenterX - RadiusSeg.Radius)) < 0.001 Then
                Discriminant = 0
            ElseIf LineSeg.StartX < (RadiusSeg.CenterX + RadiusSeg.Radius) And LineSeg.StartX > (RadiusSeg.CenterX - RadiusSeg.Radius) Then
                Discriminant = 1
            End If
        End If

        If Discriminant < 0 Then

        ElseIf Discriminant = 0 Then
            ' Touching: one point, converted back from centre-relative coordinates.
            Point1.X = (((Alpha * DY) + (SGN * DX * Math.Sqrt(Discriminant))) / (Math.Pow(DR, 2)))
            Point1.Y = (((-Alpha * DX) + (Math.Abs(DY) * Math.Sqrt(Discriminant))) / (Math.Pow(DR, 2)))
            LineSeg.EndX = Point1.X + RadiusSeg.CenterX
            LineSeg.EndY = Point1.Y + RadiusSeg.CenterY
        Else
            Point1.X = (((Alpha * DY) + (SGN * DX * Math.Sqrt((Math.Pow(Roffset, 2) * Math.Pow(DR, 2)) - (Math.Pow(Alpha, 2))))) / (Math.Pow(DR, 2)))
            Point2.X = (((Alpha * DY) - (SGN * DX * Math.Sqrt((Math.Pow(Roffset, 2) * Math.Pow(DR, 2)) - (Math.Pow(Alpha, 2))))) / (Math.Pow(DR, 2)))
            Point1.Y = (((-Alpha * DX) + (Math.Abs(DY) * Math.Sqrt((Math.Pow(Roffset, 2) * Math.Pow(DR, 2)) - (Math.Pow(Alpha, 2))))) / (Math.Pow(DR, 2)))
            Point2.Y = (((-Alpha * DX) - (Math.Abs(DY) * Math.Sqrt((Math.Pow(Roffset, 2) * Math.Pow(DR, 2)) - (Math.Pow(Alpha, 2))))) / (Math.Pow(DR, 2)))

            'Find the point of the two that is needed.
            Dim RayCY1 As Double
            Dim RayCX1 As Double
            Dim LineAngle As Double

            LineAngle = SharedLibrary.DrawingHelpers.GetAngle(LineSeg)

            ' Default: keep the crossing nearer the end of the arc's sweep (StartAngle +
            ' EndAngle), measured from the centre as the points are.
            If Not InDirectionOfLine Then

                'Compare the distance from the end of the present RadiusSeg to each point;
                'the closer point is used.

                RayCX1 = RadiusSeg.Radius * Math.Cos(RadiusSeg.StartAngle + RadiusSeg.EndAngle)
                RayCY1 = RadiusSeg.Radius * Math.Sin(RadiusSeg.StartAngle + RadiusSeg.EndAngle)

                Dim Ray1 As Double = (Math.Sqrt((Math.Pow(RayCX1 - Point1.X, 2)) + (Math.Pow(RayCY1 - Point1.Y, 2))))
                Dim Ray2 As Double = (Math.Sqrt((Math.Pow(RayCX1 - Point2.X, 2)) + (Math.Pow(RayCY1 - Point2.Y, 2))))
                If Ray1 > Ray2 Then
                    LineSeg.EndX = Point2.X + RadiusSeg.CenterX
                    LineSeg.EndY = Point2.Y + RadiusSeg.CenterY
                Else
                    LineSeg.EndX = Point1.X + RadiusSeg.CenterX
                    LineSeg.EndY = Point1.Y + RadiusSeg.CenterY
                End If

            Else
                'Determine which point is closer to the end of the line.

                Dim nYDistFromLine1 As Double = Math.Sqrt((Math.Pow((RadiusSeg.CenterX + Point1.X - (LineSeg.EndX)), 2)) + (Math.Pow((RadiusSeg.CenterY + Point1.Y - (LineSeg.EndY)), 2)))
                Dim nYDistFromLine2 As Double = Math.Sqrt((Math.Pow((RadiusSeg.CenterX + Point2.X - (LineSeg.EndX)), 2)) + (Math.Pow((RadiusSeg.CenterY + Point2.Y - (LineSeg.EndY)), 2)))

                ' Here the crossing nearer the line's current end is kept.
                If nYDistFromLine1 > nYDistFromLine2 Then
                    LineSeg.EndX = Point2.X + RadiusSeg.CenterX
                    LineSeg.EndY = Point2.Y + RadiusSeg.CenterY
                Else
                    LineSeg.EndX = Point1.X + RadiusSeg.CenterX
                    LineSeg.EndY = Point1.Y + RadiusSeg.CenterY
                End If
            End If

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the sweep from StartAngle to EndAngle, shifted by whole turns to take the sign of
    ''' OrigSweep. Positive: StartAngle drops by 2π until it is not above EndAngle, giving a result
    ''' in [0, 2π); for example, 5.5 to 0.5 becomes 0.5 - (5.5 - 2π) ≈ 1.283. Otherwise EndAngle
    ''' drops until it is not above StartAngle, so 0.5 to 5.5 gives about -1.283. A result of
    ''' exactly 0 becomes 2π, a full circle, for either sign.
    ''' </summary>
    Public Shared Function GetSweepAngle(ByVal OrigSweep As Double, ByVal StartAngle As Double, ByVal EndAngle As Double) As Double

        Dim RetVal As Double
        If OrigSweep > 0 Then
            'Spin the start angle backwards until it is not greater than the end angle.
            Do While StartAngle > EndAngle
                StartAngle = StartAngle - 2 * Math.PI
            Loop
            RetVal = EndAngle - StartAngle
        Else
            Do While StartAngle < EndAngle
                EndAngle = EndAngle - 2 * Math.PI
            Loop
            RetVal = EndAngle - StartAngle
        End If

        If RetVal = 0 Then
            RetVal = 2 * Math.PI
        End If


        Return RetVal


    End Function

    ''' <summary>
    ''' Draws the surround as one filled region per member into oLayer and, when oGlass is given,
    ''' sets its daylight-opening extents and segments. The first CalcCompLengths pass uses the
    ''' negated distances and the second uses width minus distance; only O values are set, so all
    ''' thicknesses are 0 and every construction is Miter. Members are paired by index, which is why
    ''' the second pass must start from the same reduced loop as the first.
    ''' </summary>
    Public Shared Sub DrawSurround(ByRef oSegs() As CompSegment, ByRef oLayer As Controls.RenderControl.Primes.LayerContainer, ByRef oFill As Controls.RenderControl.Primes.PrimeFill, _
                                   ByVal SurroundSillOffsetfromDLO As Single, ByVal SurroundSideOffsetfromDLO As Single, ByVal SurroundHeadOffsetfromDLO As Single, _
                                   ByVal SurroundSillWidth As Single, ByVal SurroundSideWidth As Single, ByVal SurroundHeadWidth As Single, Optional ByVal oGlass As Glass = Nothing)
        Dim CompSetting As CompSettings

        CompSetting.HeadO = -SurroundHeadOffsetfromDLO
        CompSetting.LeftSideO = -SurroundSideOffsetfromDLO
        CompSetting.RightSideO = -SurroundSideOffsetfromDLO
        CompSetting.SillO = -SurroundSillOffsetfromDLO

        Dim dStartAngle As Double
        Dim CutAngle1 As Double
        Dim loopIndex As Integer
        Dim SurroundSegmentsInside() As CompSegment
        Dim DrawRegion As Controls.RenderControl.Primes.DrawRegion
        Dim OutsideCompSeg() As CompSegment
        Dim SweepAngle As Double
        Dim SurroundSegmentsOutside() As CompSegment = Nothing

        SurroundSegmentsInside = Nothing
        OutsideCompSeg = Nothing

        ' First pass; its result is kept below as SurroundSegmentsInside.
        SurroundSegmentsOutside = CalcCompLengths(oSegs, CompSetting)

        ' Copies the first pass into a fresh array field by field. Seg, CompLength and RadiusBox
        ' are not copied, and LineSeg and RadSeg refer to the same objects as in the first pass's
        ' result.
        For loopIndex = 0 To UBound(SurroundSegmentsOutside)
            ReDim Preserve SurroundSegmentsInside(loopIndex)

            ' New Point objects, so the X and Y assignments below do not write into the first
            ' pass's points.
            SurroundSegmentsInside(loopIndex).EndPoint = New Point
            SurroundSegmentsInside(loopIndex).StartPoint = New Point
            SurroundSegmentsInside(loopIndex).JoineryEndAngle = SurroundSegmentsOutside(loopIndex).JoineryEndAngle
            SurroundSegmentsInside(loopIndex).EndPoint.X = SurroundSegmentsOutside(loopIndex).EndPoint.X
            SurroundSegmentsInside(loopIndex).EndPoint.Y = SurroundSegmentsOutside(loopIndex).EndPoint.Y
            SurroundSegmentsInside(loopIndex).ISRadius = SurroundSegmentsOutside(loopIndex).ISRadius
            SurroundSegmentsInside(loopIndex).Orientation = SurroundSegmentsOutside(loopIndex).Orientation
            SurroundSegmentsInside(loopIndex).OSRadius = SurroundSegmentsOutside(loopIndex).OSRadius
            SurroundSegmentsInside(loopIndex).JoineryStartAngle = SurroundSegmentsOutside(loopIndex).JoineryStartAngle
            SurroundSegmentsInside(loopIndex).StartPoint.X = SurroundSegmentsOutside(loopIndex).StartPoint.X
            SurroundSegmentsInside(loopIndex).StartPoint.Y = SurroundSegmentsOutside(loopIndex).StartPoint.Y
            SurroundSegmentsInside(loopIndex).RadiusEndAngle = SurroundSegmentsOutside(loopIndex).RadiusEndAngle
            SurroundSegmentsInside(loopIndex).RadiusStartAngle = SurroundSegmentsOutside(loopIndex).RadiusStartAngle
            SurroundSegmentsInside(loopIndex).RadiusSweepAngle = SurroundSegmentsOutside(loopIndex).RadiusSweepAngle
            SurroundSegmentsInside(loopIndex).LineSeg = SurroundSegmentsOutside(loopIndex).LineSeg
            SurroundSegmentsInside(loopIndex).RadSeg = SurroundSegmentsOutside(loopIndex).RadSeg
        Next
        'Assign overall data to the 0 index
        SurroundSegmentsInside(0).OAWidth = SurroundSegmentsOutside(0).OAWidth
        ' The overall extents live on index 0 only, so they are copied separately from the
        ' per-member loop.
        SurroundSegmentsInside(0).OAHeight = SurroundSegmentsOutside(0).OAHeight
        SurroundSegmentsInside(0).OAStartX = SurroundSegmentsOutside(0).OAStartX
        SurroundSegmentsInside(0).OAStartY = SurroundSegmentsOutside(0).OAStartY

        ' Both branches set the same offsets. When the first pass dropped members, oSegs is
        ' replaced by that reduced result, which the caller also sees through ByRef, so the second
        ' pass has the same members in the same order.
        If UBound(oSegs) = UBound(SurroundSegmentsOutside) Then
            CompSetting.HeadO = SurroundHeadWidth - SurroundHeadOffsetfromDLO
            CompSetting.LeftSideO = SurroundSideWidth - SurroundSideOffsetfromDLO
            CompSetting.RightSideO = SurroundSideWidth - SurroundSideOffsetfromDLO
            CompSetting.SillO = SurroundSillWidth - SurroundSillOffsetfromDLO
        Else
            CompSetting.HeadO = SurroundHeadWidth - SurroundHeadOffsetfromDLO
            CompSetting.LeftSideO = SurroundSideWidth - SurroundSideOffsetfromDLO
            CompSetting.RightSideO = SurroundSideWidth - SurroundSideOffsetfromDLO
            CompSetting.SillO = SurroundSillWidth - SurroundSillOffsetfromDLO
            oSegs = SurroundSegmentsOutside
        End If

        ' Second pass, using width minus distance as the offsets.
        OutsideCompSeg = CalcCompLengths(oSegs, CompSetting)

        If (Not oGlass Is Nothing) Then
            ' The daylight opening takes the first pass's overall box.
            oGlass.DOStartX = SurroundSegmentsInside(0).OAStartX
            oGlass.DOStartY = SurroundSegmentsInside(0).OAStartY
            oGlass.DOWidth = SurroundSegmentsInside(0).OAWidth
            oGlass.DOHeight = SurroundSegmentsInside(0).OAHeight
        End If

        For loopIndex = 0 To UBound(SurroundSegmentsInside)
            If (Not SurroundSegmentsInside Is Nothing) And (Not OutsideCompSeg Is Nothing) Then
                ' Draws only when the second pass has at least as many members as the first, so
                ' the indexes line up.
                If (OutsideCompSeg.Length > UBound(SurroundSegmentsInside)) And (SurroundSegmentsInside.Length > UBound(SurroundSegmentsInside)) Then

                    ' A new region for each member, filled with oFill.
                    DrawRegion = New Controls.RenderControl.Primes.DrawRegion(oFill)
                    If SurroundSegmentsInside(loopIndex).OSRadius > 0 Then

                        ' Overwrites Radius on the RadSeg objects themselves; the one held in
                        ' SurroundSegmentsInside is shared with the first pass's result.
                        OutsideCompSeg(loopIndex).RadSeg.Radius = OutsideCompSeg(loopIndex).OSRadius
                        SurroundSegmentsInside(loopIndex).RadSeg.Radius = SurroundSegmentsInside(loopIndex).OSRadius
                        CutAngle1 = OutsideCompSeg(loopIndex).RadiusEndAngle
                        dStartAngle = OutsideCompSeg(loopIndex).RadiusStartAngle
                        SweepAngle = OutsideCompSeg(loopIndex).RadiusSweepAngle

                        ' Closed outline: the second-pass arc from RadiusStartAngle through its
                        ' sweep, a line between the end corners, the first-pass arc from
                        ' RadiusEndAngle with the sweep negated, and a line between the start
                        ' corners. Both arcs are drawn at OSRadius.
                        DrawRegion.AddArc(OutsideCompSeg(loopIndex).RadSeg.CenterX, OutsideCompSeg(loopIndex).RadSeg.CenterY, OutsideCompSeg(loopIndex).OSRadius, CSng(dStartAngle), CSng(SweepAngle))
                        DrawRegion.AddLine(OutsideCompSeg(loopIndex).EndPoint.X, OutsideCompSeg(loopIndex).EndPoint.Y, SurroundSegmentsInside(loopIndex).EndPoint.X, SurroundSegmentsInside(loopIndex).EndPoint.Y)

                        CutAngle1 = SurroundSegmentsInside(loopIndex).RadiusEndAngle
                        dStartAngle = SurroundSegmentsInside(loopIndex).RadiusStartAngle
                        SweepAngle = (SurroundSegmentsInside(loopIndex).RadiusSweepAngle)

                        DrawRegion.AddArc(SurroundSegmentsInside(loopIndex).RadSeg.CenterX, SurroundSegmentsInside(loopIndex).RadSeg.CenterY, SurroundSegmentsInside(loopIndex).OSRadius, CSng(CutAngle1), CSng(-SweepAngle))
                        DrawRegion.AddLine(SurroundSegmentsInside(loopIndex).StartPoint.X, SurroundSegmentsInside(loopIndex).StartPoint.Y, OutsideCompSeg(loopIndex).StartPoint.X, OutsideCompSeg(loopIndex).StartPoint.Y)

                        If Not oGlass Is Nothing Then
                            ' The glass records the first-pass arc with its RadiusStartAngle and
                            ' positive sweep.
                            oGlass.DOSegments.AddRadiusSegment(SurroundSegmentsInside(loopIndex).RadSeg.Radius, _
                                SurroundSegmentsInside(loopIndex).RadSeg.CenterX, SurroundSegmentsInside(loopIndex).RadSeg.CenterY, _
                                CSng(dStartAngle), CSng(SweepAngle))
                        End If

                    Else
                        If Not OutsideCompSeg Is Nothing Then
                            ' Four edges: the second-pass corners, across at the end, the
                            ' first-pass corners reversed, and across at the start.
                            DrawRegion.AddLine(OutsideCompSeg(loopIndex).StartPoint.X, OutsideCompSeg(loopIndex).StartPoint.Y, OutsideCompSeg(loopIndex).EndPoint.X, OutsideCompSeg(loopIndex).EndPoint.Y)
                            DrawRegion.AddLine(OutsideCompSeg(loopIndex).EndPoint.X, OutsideCompSeg(loopIndex).EndPoint.Y, SurroundSegmentsInside(loopIndex).EndPoint.X, SurroundSegmentsInside(loopIndex).EndPoint.Y)
                            DrawRegion.AddLine(SurroundSegmentsInside(loopIndex).EndPoint.X, SurroundSegmentsInside(loopIndex).EndPoint.Y, SurroundSegmentsInside(loopIndex).StartPoint.X, SurroundSegmentsInside(loopIndex).StartPoint.Y)
                            DrawRegion.AddLine(SurroundSegmentsInside(loopIndex).StartPoint.X, SurroundSegmentsInside(loopIndex).StartPoint.Y, OutsideCompSeg(loopIndex).StartPoint.X, OutsideCompSeg(loopIndex).StartPoint.Y)
                        End If
                        If (Not oGlass Is Nothing) Then
                            ' The glass records the first-pass corner-to-corner line.
                            oGlass.DOSegments.AddLineSegment(SurroundSegmentsInside(loopIndex).StartPoint.X, SurroundSegmentsInside(loopIndex).StartPoint.Y, _
                                SurroundSegmentsInside(loopIndex).EndPoint.X, SurroundSegmentsInside(loopIndex).EndPoint.Y)
                        End If
                    End If

                    oLayer.AddPrime(DrawRegion)
                End If
            End If
        Next


    End Sub

    ''' <summary>
    ''' Chooses the daylight-opening segments or the glass outline as the base loop and builds the
    ''' surround bars from it.
    ''' </summary>
    Public Shared Function DrawSurround(ByVal oGlass As Glass, ByVal SurroundSillOffset As Single, ByVal SurroundSideOffset As Single, ByVal SurroundHeadOffset As Single, _
                                  ByVal SurroundSillWidth As Single, ByVal SurroundSideWidth As Single, ByVal SurroundHeadWidth As Single, _
                                  Optional ByRef ISSurround As SegmentList = Nothing, Optional ByVal StartPoint As BasePatternLibrary.DivisionStartPointEnum = BasePatternLibrary.DivisionStartPointEnum.Daylight_Opening) As GrilleBarList
        Dim retval As GrilleBarList

        If StartPoint = BasePatternLibrary.DivisionStartPointEnum.Daylight_Opening Then
            retval = DrawSurround(oGlass.DOSegments, oGlass.GlassShape, SurroundSillOffset, SurroundSideOffset, SurroundHeadOffset, _
                SurroundSillWidth, SurroundSideWidth, SurroundHeadWidth, ISSurround)
        Else
            retval = DrawSurround(oGlass.GlassSegments, oGlass.GlassShape, SurroundSillOffset, SurroundSideOffset, SurroundHeadOffset, _
                SurroundSillWidth, SurroundSideWidth, SurroundHeadWidth, ISSurround)
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Builds one Surround grille bar per member. Both passes start from the full labelled loop, so
    ''' their member counts can differ; each first-pass member is therefore matched to a second-pass
    ''' member by arc centre or line angle rather than by index. Only O values are set, so thickness
    ''' is 0 and every construction is Miter. When ISSurround is passed in, it is replaced with one
    ''' pass's outline.
    ''' </summary>
    Public Shared Function DrawSurround(ByVal oSegList As SegmentList, ByVal Shape As WindowTypes, ByVal SurroundSillOffset As Single, _
        ByVal SurroundSideOffset As Single, ByVal SurroundHeadOffset As Single, _
        ByVal SurroundSillWidth As Single, ByVal SurroundSideWidth As Single, ByVal SurroundHeadWidth As Single, _
                                  Optional ByRef ISSurround As SegmentList = Nothing) As GrilleBarList

        Dim retval As New GrilleBarList
        Dim LoopCount1 As Integer
        Dim CutAngle1 As Double
        Dim dStartAngle As Double
        Dim SweepAngle As Double
        Dim CutAngle2 As Double
        Dim TempSurroundLoopIndex As Integer
        Dim Segs() As CompSegment
        Dim CS As CompSettings
        Dim SurroundSegmentsOutside() As CompSegment
        Dim SurroundSegmentsInside() As CompSegment
        Dim DrawGrilleBar As GrilleBar

        ReDim Segs(oSegList.Count - 1)

        ' FacingTypes.Both is not Exterior, so shapes whose labels depend on facing get the
        ' LeftSide/Head labelling.
        Segs = GetCompSegments(oSegList, Shape, FacingTypes.Both)

        'An exception may be wanted here if the surround is a shape that has not been programmed yet.
        If Segs IsNot Nothing Then
            ' SideO is used rather than LeftSideO/RightSideO; CalcCompLengths copies it to both
            ' sides when it is non-zero.
            CS.HeadO = -SurroundHeadOffset
            CS.SideO = -SurroundSideOffset
            CS.SillO = -SurroundSillOffset

            SurroundSegmentsInside = Nothing
            SurroundSegmentsOutside = Nothing

            ' First pass; its result is copied below into SurroundSegmentsInside.
            SurroundSegmentsOutside = CalcCompLengths(Segs, CS)

            If Not IsNothing(SurroundSegmentsOutside) Then

                For LoopCount1 = 0 To UBound(SurroundSegmentsOutside)
                    ReDim Preserve SurroundSegmentsInside(LoopCount1)

                    SurroundSegmentsInside(LoopCount1).EndPoint = New Point
                    SurroundSegmentsInside(LoopCount1).StartPoint = New Point
                    SurroundSegmentsInside(LoopCount1).JoineryEndAngle = SurroundSegmentsOutside(LoopCount1).JoineryEndAngle
                    SurroundSegmentsInside(LoopCount1).EndPoint.X = SurroundSegmentsOutside(LoopCount1).EndPoint.X
                    SurroundSegmentsInside(LoopCount1).EndPoint.Y = SurroundSegmentsOutside(LoopCount1).EndPoint.Y
                    SurroundSegmentsInside(LoopCount1).ISRadius = SurroundSegmentsOutside(LoopCount1).ISRadius
                    SurroundSegmentsInside(LoopCount1).Orientation = SurroundSegmentsOutside(LoopCount1).Orientation
                    SurroundSegmentsInside(LoopCount1).OSRadius = SurroundSegmentsOutside(LoopCount1).OSRadius
                    SurroundSegmentsInside(LoopCount1).JoineryStartAngle = SurroundSegmentsOutside(LoopCount1).JoineryStartAngle
                    SurroundSegmentsInside(LoopCount1).StartPoint.X = SurroundSegmentsOutside(LoopCount1).StartPoint.X
                    SurroundSegmentsInside(LoopCount1).StartPoint.Y = SurroundSegmentsOutside(LoopCount1).StartPoint.Y
                    SurroundSegmentsInside(LoopCount1).RadiusEndAngle = SurroundSegmentsOutside(LoopCount1).RadiusEndAngle
                    SurroundSegmentsInside(LoopCount1).RadiusStartAngle = SurroundSegmentsOutside(LoopCount1).RadiusStartAngle
                    SurroundSegmentsInside(LoopCount1).RadiusSweepAngle = SurroundSegmentsOutside(LoopCount1).RadiusSweepAngle
                    SurroundSegmentsInside(LoopCount1).LineSeg = SurroundSegmentsOutside(LoopCount1).LineSeg
                    SurroundSegmentsInside(LoopCount1).RadSeg = SurroundSegmentsOutside(LoopCount1).RadSeg
                Next

            End If

            ' Clears every setting before the second pass.
            CS = Nothing

            CS.HeadO = SurroundHeadWidth - SurroundHeadOffset
            CS.SideO = SurroundSideWidth - SurroundSideOffset
            CS.SillO = SurroundSillWidth - SurroundSillOffset

            ' Second pass on the original labelled loop, not on the first pass's reduced result.
            SurroundSegmentsOutside = CalcCompLengths(Segs, CS)

            'Create a Grillebar for each inside segment and the matching outside segment
            If Not IsNothing(SurroundSegmentsInside) Then
                For LoopCount1 = 0 To UBound(SurroundSegmentsInside)
                    DrawGrilleBar = New GrilleBar
                    TempSurroundLoopIndex = -1
                    If SurroundSegmentsInside(LoopCount1).OSRadius > 0 Then
                        Dim LoopCount3 As Integer
                        For LoopCount3 = 0 To UBound(SurroundSegmentsOutside)
                            'Find the radius Segment that closely matches the inside radius segment's center
                            If (SurroundSegmentsOutside(LoopCount3).OSRadius > 0) Then

                                ' The first outer arc whose centre is within 1/64 of the inner one
                                ' in both X and Y is taken.
                                If Math.Abs(SurroundSegmentsInside(LoopCount1).RadSeg.CenterX - SurroundSegmentsOutside(LoopCount3).RadSeg.CenterX) <= (1 / 64) _
                                    AndAlso Math.Abs(SurroundSegmentsInside(LoopCount1).RadSeg.CenterY - SurroundSegmentsOutside(LoopCount3).RadSeg.CenterY) <= (1 / 64) Then
                                    TempSurroundLoopIndex = LoopCount3
                                    Exit For
                                End If
                            End If
                        Next

                    Else

                        Dim RefLineSegAngle As Double
                        Dim LineSegAngle As Double
                        Dim LoopCount3 As Integer

                        RefLineSegAngle = SharedLibrary.DrawingHelpers.GetAngle(SurroundSegmentsInside(LoopCount1).LineSeg)
                        For LoopCount3 = 0 To UBound(SurroundSegmentsOutside)
                            'Find the line that approximately matches the angle of the inside line
                            If SurroundSegmentsOutside(LoopCount3).OSRadius <= 0 Then
                                LineSegAngle = SharedLibrary.DrawingHelpers.GetAngle(SurroundSegmentsOutside(LoopCount3).LineSeg)
                                ' The first outer line whose angle is within 5/32 rad (about 9°)
                                ' of the inner line's angle is taken; the angles are compared
                                ' without wrapping round 2π.
                                If Math.Abs(RefLineSegAngle - LineSegAngle) <= (5 / 32) Then
                                    TempSurroundLoopIndex = LoopCount3
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    'If a matching segment was found, build the grille bar.
                    If TempSurroundLoopIndex >= 0 And TempSurroundLoopIndex <= UBound(SurroundSegmentsOutside) Then
                        If Not SurroundSegmentsInside(LoopCount1).RadSeg Is Nothing And Not SurroundSegmentsOutside(TempSurroundLoopIndex).RadSeg Is Nothing Then
                            ' Equal radii (a surround of zero width) produce no segments, so no
                            ' bar is added below.
                            If Math.Abs(SurroundSegmentsOutside(TempSurroundLoopIndex).OSRadius - SurroundSegmentsInside(LoopCount1).OSRadius) >= 0.0001 Then
                                SurroundSegmentsOutside(TempSurroundLoopIndex).RadSeg.Radius = SurroundSegmentsOutside(TempSurroundLoopIndex).OSRadius
                                SurroundSegmentsInside(LoopCount1).RadSeg.Radius = SurroundSegmentsInside(LoopCount1).OSRadius

                                CutAngle1 = SurroundSegmentsOutside(TempSurroundLoopIndex).RadiusEndAngle
                                dStartAngle = SurroundSegmentsOutside(TempSurroundLoopIndex).RadiusStartAngle
                                SweepAngle = SurroundSegmentsOutside(TempSurroundLoopIndex).RadiusSweepAngle

                                ' StartRad and EndRad take the second-pass corner angles, while
                                ' the draw points are the first-pass corners.
                                With DrawGrilleBar
                                    .CenterX = SurroundSegmentsOutside(TempSurroundLoopIndex).RadSeg.CenterX
                                    .CenterY = SurroundSegmentsOutside(TempSurroundLoopIndex).RadSeg.CenterY
                                    .EndRad = dStartAngle
                                    .Radius = CSng(SurroundSegmentsOutside(TempSurroundLoopIndex).RadSeg.Radius)
                                    .StartRad = CutAngle1
                                    .DrawEndX = SurroundSegmentsInside(LoopCount1).EndPoint.X
                                    .DrawEndY = SurroundSegmentsInside(LoopCount1).EndPoint.Y
                                    .DrawStartX = SurroundSegmentsInside(LoopCount1).StartPoint.X
                                    .DrawStartY = SurroundSegmentsInside(LoopCount1).StartPoint.Y

                                    ' A member whose outer start is within 1° of 0 and whose sweep
                                    ' is within 1° of 2π is a full ring: two whole circles, outer
                                    ' and inner, are added, and the partial outline below is
                                    ' skipped.
                                    If Math.Abs(dStartAngle) < Math.PI / 180 AndAlso Math.Abs(SweepAngle - (2 * Math.PI)) < Math.PI / 180 Then
                                        .GrilleBarSegments.Add(New RadiusSegment(SurroundSegmentsOutside(TempSurroundLoopIndex).OSRadius, SurroundSegmentsOutside(TempSurroundLoopIndex).RadSeg.CenterX, SurroundSegmentsOutside(TempSurroundLoopIndex).RadSeg.CenterY, 0, 6.28144F))
                                        .GrilleBarSegments.Add(New RadiusSegment(SurroundSegmentsInside(LoopCount1).ISRadius, SurroundSegmentsInside(LoopCount1).RadSeg.CenterX, SurroundSegmentsInside(LoopCount1).RadSeg.CenterY, 0, 6.28144F))
                                    End If

                                    ' Partial arc: the second-pass arc, a line across the end
                                    ' corners, the first-pass arc at ISRadius run backwards, and a
                                    ' line across the start corners.
                                    If .GrilleBarSegments.Count = 0 Then
                                        .GrilleBarSegments.Add(New RadiusSegment(SurroundSegmentsOutside(TempSurroundLoopIndex).OSRadius, _
                                            SurroundSegmentsOutside(TempSurroundLoopIndex).RadSeg.CenterX, SurroundSegmentsOutside(TempSurroundLoopIndex).RadSeg.CenterY, CSng(dStartAngle), CSng(SweepAngle)))

                                        .GrilleBarSegments.Add(New LineSegment(SurroundSegmentsOutside(TempSurroundLoopIndex).EndPoint.X, SurroundSegmentsOutside(TempSurroundLoopIndex).EndPoint.Y, _
                                                SurroundSegmentsInside(LoopCount1).EndPoint.X, SurroundSegmentsInside(LoopCount1).EndPoint.Y))

                                        CutAngle1 = SurroundSegmentsInside(LoopCount1).RadiusEndAngle
                                        dStartAngle = SurroundSegmentsInside(LoopCount1).RadiusStartAngle
                                        SweepAngle = SurroundSegmentsInside(LoopCount1).RadiusSweepAngle


                                        .GrilleBarSegments.Add(New RadiusSegment(SurroundSegmentsInside(LoopCount1).ISRadius, _
                                            SurroundSegmentsInside(LoopCount1).RadSeg.CenterX, SurroundSegmentsInside(LoopCount1).RadSeg.CenterY, _
                                            CSng(CutAngle1), CSng(-SweepAngle)))

                                        .GrilleBarSegments.Add(New LineSegment(SurroundSegmentsInside(LoopCount1).StartPoint.X, SurroundSegmentsInside(LoopCount1).StartPoint.Y, _
                                                SurroundSegmentsOutside(TempSurroundLoopIndex).StartPoint.X, SurroundSegmentsOutside(TempSurroundLoopIndex).StartPoint.Y))
                                    End If

                                End With
                            End If
                        ElseIf Not SurroundSegmentsInside(LoopCount1).LineSeg Is Nothing And Not SurroundSegmentsOutside(TempSurroundLoopIndex).LineSeg Is Nothing Then
                            With DrawGrilleBar
                                ' The draw line is the inner member's source line, not its offset
                                ' corners.
                                .DrawStartX = SurroundSegmentsInside(LoopCount1).LineSeg.StartX

                                .DrawStartY = SurroundSegmentsInside(LoopCount1).LineSeg.StartY
                                .DrawEndX = SurroundSegmentsInside(LoopCount1).LineSeg.EndX
                                .DrawEndY = SurroundSegmentsInside(LoopCount1).LineSeg.EndY
                                ' Closed outline of four lines: the outer corners, across at the
                                ' end, the inner corners reversed, and across at the start.
                                .GrilleBarSegments.Add(New LineSegment( _
                                    SurroundSegmentsOutside(TempSurroundLoopIndex).StartPoint.X, SurroundSegmentsOutside(TempSurroundLoopIndex).StartPoint.Y, _
                                    SurroundSegmentsOutside(TempSurroundLoopIndex).EndPoint.X, SurroundSegmentsOutside(TempSurroundLoopIndex).EndPoint.Y))

                                .GrilleBarSegments.Add(New LineSegment( _
                                    SurroundSegmentsOutside(TempSurroundLoopIndex).EndPoint.X, SurroundSegmentsOutside(TempSurroundLoopIndex).EndPoint.Y, _
                                    SurroundSegmentsInside(LoopCount1).EndPoint.X, SurroundSegmentsInside(LoopCount1).EndPoint.Y))

                                .GrilleBarSegments.Add(New LineSegment(SurroundSegmentsInside(LoopCount1).EndPoint.X, SurroundSegmentsInside(LoopCount1).EndPoint.Y, _
                                    SurroundSegmentsInside(LoopCount1).StartPoint.X, SurroundSegmentsInside(LoopCount1).StartPoint.Y))

                                .GrilleBarSegments.Add(New LineSegment(SurroundSegmentsInside(LoopCount1).StartPoint.X, SurroundSegmentsInside(LoopCount1).StartPoint.Y, _
                                    SurroundSegmentsOutside(TempSurroundLoopIndex).StartPoint.X, SurroundSegmentsOutside(TempSurroundLoopIndex).StartPoint.Y))
                            End With
                        End If
                        DrawGrilleBar.GrilleBarType = GrilleBarTypes.Surround
                        ' Bars with no segments, such as arcs of equal radius, are not returned.
                        If DrawGrilleBar.GrilleBarSegments.Count > 0 Then
                            retval.Add(DrawGrilleBar)
                        End If
                    End If
                Next
            End If

            'Write out the ISSurround
            If Not ISSurround Is Nothing Then
                Dim ISSegList As New SegmentList
                Dim SurTemp As CompSegment()

                ' With a negative side width the second pass's outline is returned; otherwise the
                ' first pass's.
                If SurroundSideWidth < 0 Then
                    SurTemp = SurroundSegmentsOutside
                Else
                    SurTemp = SurroundSegmentsInside
                End If

                If Not IsNothing(SurTemp) Then
                    For LoopCount1 = 0 To UBound(SurTemp)
                        If SurTemp(LoopCount1).OSRadius > 0 Then
                            CutAngle1 = SurTemp(LoopCount1).RadiusEndAngle
                            CutAngle2 = SurTemp(LoopCount1).RadiusStartAngle
                            SweepAngle = SurTemp(LoopCount1).RadiusSweepAngle
                            ' Arc at OSRadius starting from RadiusEndAngle minus the sweep and
                            ' running through the stored sweep.
                            Dim rs As New RadiusSegment(SurTemp(LoopCount1).OSRadius, _
                                SurTemp(LoopCount1).RadSeg.CenterX, SurTemp(LoopCount1).RadSeg.CenterY, CSng(CutAngle1 - SweepAngle), CSng(SweepAngle))

                            ' A full turn starting within 1° of -2π is rewritten to start at 0,
                            ' with the same sweep value that the full-ring bars use.
                            If Math.Abs(-rs.StartAngle - 2 * Math.PI) < Math.PI / 180 AndAlso Math.Abs(rs.EndAngle - 2 * Math.PI) < Math.PI / 180 Then
                                rs.StartAngle = 0
                                rs.EndAngle = 6.28144F
                            End If

                            ISSegList.Add(rs)
                        Else
                            ISSegList.Add(New LineSegment(SurTemp(LoopCount1).StartPoint.X, SurTemp(LoopCount1).StartPoint.Y, _
                                SurTemp(LoopCount1).EndPoint.X, SurTemp(LoopCount1).EndPoint.Y))
                        End If
                    Next
                End If
                ' Replaces the caller's list, even when no outline was produced.
                ISSurround = ISSegList
            End If
        End If
        Return retval

    End Function

    ''' <summary>
    ''' The same circle/line computation as GetLineRadiusConnection, but it returns both crossings
    ''' in absolute coordinates instead of moving the line, and has no near-vertical adjustment. A
    ''' miss sets neither point and a touch sets only Point1; any point not set keeps the caller's
    ''' value.
    ''' </summary>
    Public Shared Sub GetLineRadiusConnectionPoints(ByVal lineseg As LineSegment, ByVal RadiusSeg As RadiusSegment, ByRef Point1 As Point, ByRef Point2 As Point)
        Dim Alpha As Double
        Dim Discriminant As Double
        Dim DX As Double
        Dim DY As Double
        Dim DR As Double
        Dim SGN As Single
        Dim RadiusX1 As Single
        Dim RadiusY1 As Single
        Dim RadiusX2 As Single
        Dim RadiusY2 As Single

        RadiusX1 = lineseg.StartX - RadiusSeg.CenterX
        RadiusY1 = lineseg.StartY - RadiusSeg.CenterY
        RadiusX2 = lineseg.EndX - RadiusSeg.CenterX
        RadiusY2 = lineseg.EndY - RadiusSeg.CenterY

        DX = RadiusX2 - RadiusX1

        DY = RadiusY2 - RadiusY1

        DR = Math.Sqrt(Math.Pow(DX, 2) + Math.Pow(DY, 2))

        Alpha = RadiusX1 * RadiusY2 - RadiusX2 * RadiusY1

        Dim Roffset As Single

        Roffset = RadiusSeg.Radius
        If DY < 0 Then SGN = -1 Else SGN = 1

        Discriminant = Math.Pow(Roffset, 2) * Math.Pow(DR, 2) - Math.Pow(Alpha, 2)
        If Discriminant < 0 And Discriminant > -0.75 Then Discriminant = 0 'This allows the drafter some change to fit on the arc

        If Discriminant < 0 Then

        ElseIf Discriminant = 0 Then
            Point1 = New Point
            Point1.X = ((Alpha * DY + SGN * DX * Math.Sqrt(Discriminant)) / Math.Pow(DR, 2))
            Point1.Y = ((-Alpha * DX + Math.Abs(DY) * Math.Sqrt(Discriminant)) / Math.Pow(DR, 2))
            Point1.X += RadiusSeg.CenterX
            Point1.Y += RadiusSeg.CenterY

        Else
            Point1 = New Point
            Point2 = New Point
            Point1.X = ((Alpha * DY + SGN * DX * Math.Sqrt(Math.Pow(Roffset, 2) * Math.Pow(DR, 2) - Math.Pow(Alpha, 2))) / Math.Pow(DR, 2))
            Point2.X = ((Alpha * DY - SGN * DX * Math.Sqrt(Math.Pow(Roffset, 2) * Math.Pow(DR, 2) - Math.Pow(Alpha, 2))) / Math.Pow(DR, 2))
            Point1.Y = ((-Alpha * DX + Math.Abs(DY) * Math.Sqrt(Math.Pow(Roffset, 2) * Math.Pow(DR, 2) - Math.Pow(Alpha, 2))) / Math.Pow(DR, 2))
            Point2.Y = ((-Alpha * DX - Math.Abs(DY) * Math.Sqrt(Math.Pow(Roffset, 2) * Math.Pow(DR, 2) - Math.Pow(Alpha, 2))) / Math.Pow(DR, 2))

            Point1.X += RadiusSeg.CenterX
            Point1.Y += RadiusSeg.CenterY
            Point2.X += RadiusSeg.CenterX
            Point2.Y += RadiusSeg.CenterY

        End If

    End Sub

    ''' <summary>
    ''' Returns the point where a ray from (LineStartX, LineStartY) at angle LinePA meets the
    ''' circle, found by solving a triangle rather than with the discriminant. Example: start (0,0),
    ''' centre (10,0), radius 5, LinePA 0 give oC 10, a centre direction of 0, oA 0, oB π and oX =
    ''' √(100 + 25 + 100) = 15, so the result is (15,0), the far crossing.
    ''' </summary>
    Public Shared Function GetLineRadiusConnection(ByVal LineStartX As Double, ByVal LineStartY As Double, ByVal LinePA As Double, ByVal RadCenterX As Double, ByVal RadCenterY As Double, ByVal Radius As Double) As Double()

        Dim oX As Double
        Dim [oR] As Double
        Dim RetVal(1) As Double
        Dim oA As Double
        Dim oY1 As Double
        Dim oC As Double
        Dim oB As Double

        [oR] = Radius
        ' Distance from the line start to the centre, one side of the triangle.
        oC = Math.Sqrt(Math.Pow((LineStartX - RadCenterX), 2) + (Math.Pow((LineStartY - RadCenterY), 2)))

        'Create a line from the center of the radius.
        Dim sngRadAngle As Double

        ' Direction from the line start towards the centre, in [0, 2π), built quadrant by quadrant
        ' from Atan(|dy| / |dx|).
        If LineStartX = RadCenterX Then ' line is straight up or down.
            If LineStartY <= RadCenterY Then 'line is on top
                sngRadAngle = Math.PI / 2
            Else
                sngRadAngle = 3 * Math.PI / 2
            End If
        ElseIf LineStartX < RadCenterX Then ' line is on Left
            If LineStartY <= RadCenterY Then 'Line is left and top
                sngRadAngle = Math.Atan(Math.Abs(RadCenterY - LineStartY) / Math.Abs(RadCenterX - LineStartX))
            Else 'Line is left and bottom
                sngRadAngle = 2 * Math.PI - Math.Atan(Math.Abs(RadCenterY - LineStartY) / Math.Abs(RadCenterX - LineStartX))
            End If
        Else
            'RadCenterX < LineStartX
            If LineStartY <= RadCenterY Then 'Line is right and top
                sngRadAngle = Math.PI - Math.Atan(Math.Abs(RadCenterY - LineStartY) / Math.Abs(RadCenterX - LineStartX))
            Else 'Line is right and bottom
                sngRadAngle = Math.PI + Math.Atan(Math.Abs(RadCenterY - LineStartY) / Math.Abs(RadCenterX - LineStartX))
            End If
        End If

        Dim sngDAngle As Double
        ' Angle at the line start between the ray and the direction to the centre.
        sngDAngle = Math.Abs(sngRadAngle - LinePA)
        ' Law of sines for the angle at the crossing. When the ratio exceeds 1 the ray misses the
        ' circle and oA is set to 0, so a point is still returned even though it is not on the
        ' circle.
        If (oC * Math.Sin(sngDAngle) / [oR]) > 1 Then
            oA = 0
        Else
            oA = Math.Asin(oC * Math.Sin(sngDAngle) / [oR])
        End If
        ' The angle at the centre closes the triangle, and the law of cosines gives the distance
        ' along the ray; oY1 is never assigned and so adds 0.
        oB = Math.PI - oA - sngDAngle
        oX = Math.Sqrt(Math.Pow(oC, 2) + Math.Pow(oY1, 2) + Math.Pow([oR], 2) - (2 * oC * [oR] * Math.Cos(oB)))
        'Find the Points.
        RetVal(0) = LineStartX + oY1 + (oX * Math.Cos(LinePA))
        RetVal(1) = LineStartY + 0 + (oX * Math.Sin(LinePA))


        Return RetVal

    End Function

    ''' <summary>
    ''' Finds where two arc-shaped grille bars meet and returns the point only if it lies in
    ''' oGlass's daylight opening (with a margin of 0.00001), otherwise Nothing. Each bar's StartRad
    ''' and EndRad are first recomputed from its draw points; EndRad is the plain difference and may
    ''' be negative. The search follows GetConnectionLoc's arc/arc case, using a 1° (π/180)
    ''' tolerance for both the angles and the gap between the circles.
    ''' </summary>
    Public Shared Function GetRadiusRadiusConnection(ByVal oGB1 As GrilleBar, ByVal oGB2 As GrilleBar, ByVal oGlass As Glass) As Point
        Dim RetVal As New Point
        Dim StartAngle As Double
        Dim EndAngle As Double
        Dim intLoop2 As Integer
        Dim sngCheck As Single = CSng(Math.PI / 180)
        Dim dAngle1 As Double
        Dim dAngle2 As Double

        'Get the starting and ending angles for the first bar
        StartAngle = SharedLibrary.DrawingHelpers.GetAngle(oGB1.CenterX, oGB1.CenterY, oGB1.DrawStartX, oGB1.DrawStartY)
        EndAngle = SharedLibrary.DrawingHelpers.GetAngle(oGB1.CenterX, oGB1.CenterY, oGB1.DrawEndX, oGB1.DrawEndY)
        oGB1.StartRad = StartAngle
        oGB1.EndRad = EndAngle - StartAngle

        'Get the starting and ending angles for the second bar
        StartAngle = SharedLibrary.DrawingHelpers.GetAngle(oGB2.CenterX, oGB2.CenterY, oGB2.DrawStartX, oGB2.DrawStartY)
        EndAngle = SharedLibrary.DrawingHelpers.GetAngle(oGB2.CenterX, oGB2.CenterY, oGB2.DrawEndX, oGB2.DrawEndY)
        oGB2.StartRad = StartAngle
        oGB2.EndRad = EndAngle - StartAngle
        'Check to see if the angles intersect
        If oGB1.CenterX = oGB2.CenterX And oGB1.CenterY = oGB2.CenterY Then
            ' have the same center point.
            RetVal.X = oGB1.CenterX + (oGB1.Radius * Math.Cos(oGB1.StartRad))
            ' Concentric bars meet at the first bar's start.
            RetVal.Y = oGB1.CenterY + (oGB1.Radius * Math.Sin(oGB1.StartRad))
        Else

            ' Three tries, as in GetConnectionLoc; the loop stops at the first point with both
            ' coordinates above 0.
            For intLoop2 = 0 To 2
                'intLoop2 = 0 Original radius is compared
                'intLoop2 = 1 first radius is increased by TwoPi to see if the radii intersect.
                'intLoop2 = 2 second radius is increased by TwoPi to see if the radii intersect.

                dAngle1 = oGB1.StartRad
                If intLoop2 = 1 Then
                    dAngle1 = dAngle1 + 2 * Math.PI
                End If

                dAngle2 = oGB2.StartRad
                If intLoop2 = 2 Then
                    dAngle2 = dAngle2 + 2 * Math.PI
                End If

                'If the end point of the first radius is within tolerance of the second radius.
                If dAngle1 + oGB1.EndRad + sngCheck > dAngle2 And dAngle1 + oGB1.EndRad - sngCheck < dAngle2 Then
                    RetVal.X = oGB1.CenterX + (oGB1.Radius * (Math.Cos(oGB1.StartRad + oGB1.EndRad)))
                    RetVal.Y = oGB1.CenterY + (oGB1.Radius * (Math.Sin(oGB1.StartRad + oGB1.EndRad)))
                ElseIf dAngle2 + oGB2.EndRad + sngCheck > dAngle1 And _
                    dAngle2 + oGB2.EndRad - sngCheck < dAngle1 Then
                    'If the end point of the second radius is within tolerance of the first radius.
                    RetVal.X = oGB1.CenterX + (oGB1.Radius * Math.Cos(oGB1.StartRad))
                    RetVal.Y = oGB1.CenterY + (oGB1.Radius * Math.Sin(oGB1.StartRad))
                Else
                    ' If the start and end points do not intersect
                    Dim C As Double
                    C = Math.Sqrt(Math.Pow(oGB1.CenterX - oGB2.CenterX, 2) + _
                                  Math.Pow(oGB1.CenterY - oGB2.CenterY, 2))
                    If C > oGB1.Radius + oGB2.Radius Then
                        'The two radius ends are not touching each other.
                        'Extend the end of the first radius toward the other center.
                        If C <= oGB1.Radius + oGB2.Radius + sngCheck Then
                            ' Circles that just miss use the point on the first circle facing the
                            ' second centre.
                            dAngle1 = SharedLibrary.DrawingHelpers.GetAngle(oGB1.CenterX, oGB1.CenterY, oGB2.CenterX, oGB2.CenterY)
                            RetVal.X = (oGB1.CenterX + (oGB1.Radius * (Math.Cos(dAngle1))))
                            RetVal.Y = (oGB1.CenterY + (oGB1.Radius * (Math.Sin(dAngle1))))
                        End If
                    ElseIf C < Math.Abs(oGB1.Radius - oGB2.Radius) Then
                    Else
                        'The circles intersect each other, find the points of intersection.
                        'DD is the distance from the first center to the point D on the line between the centers,
                        'where the chord through both intersection points crosses it at a right angle.
                        'd1 is half the chord; adding it perpendicular to the center line at D gives both points.
                        Dim shortestTotalDist As Double
                        Dim shortestTotalDist2 As Double
                        Dim d1 As Double
                        Dim DPoint As Point
                        Dim PointOfIntersection1 As Point
                        Dim PointOfIntersection2 As Point
                        Dim sPoint As Point

                        Dim DD As Double

                        ' Example: radii 5 and 3 with centres 4 apart give DD = (25 - 9 + 16) / 8
                        ' = 4 and d1 = √(25 - 16) = 3.
                        DD = (Math.Pow(oGB1.Radius, 2) - Math.Pow(oGB2.Radius, 2) + Math.Pow(C, 2)) / (2 * C)
                        DPoint = New Point

                        'Get the point D
                        DPoint.X = oGB1.CenterX + (DD * (oGB2.CenterX - oGB1.CenterX) / C)
                        DPoint.Y = oGB1.CenterY + (DD * (oGB2.CenterY - oGB1.CenterY) / C)

                        d1 = Math.Sqrt(Math.Pow(oGB1.Radius, 2) - Math.Pow(DD, 2))

                        'Get the Points of Intersection
                        PointOfIntersection1 = New Point

                        PointOfIntersection1.X = DPoint.X + (d1 * (oGB2.CenterY - oGB1.CenterY) / C)
                        PointOfIntersection1.Y = DPoint.Y - (d1 * (oGB2.CenterX - oGB1.CenterX) / C)

                        'The second point is the mirror of the first through the line between the centers.
                        PointOfIntersection2 = New Point

                        PointOfIntersection2.X = DPoint.X - (d1 * (oGB2.CenterY - oGB1.CenterY) / C)
                        PointOfIntersection2.Y = DPoint.Y + (d1 * (oGB2.CenterX - oGB1.CenterX) / C)

                        'Get the start point of the first radius
                        sPoint = New Point

                        sPoint.X = oGB1.CenterX + (oGB1.Radius * Math.Cos(oGB1.StartRad))
                        sPoint.Y = oGB1.CenterY + (oGB1.Radius * Math.Sin(oGB1.StartRad))

                        'Get the distance from each point of intersection to the start point.
                        shortestTotalDist = Math.Sqrt((Math.Pow(PointOfIntersection1.X - sPoint.X, 2)) + (Math.Pow(PointOfIntersection1.Y - sPoint.Y, 2)))
                        ' Distances from each crossing to the first bar's start, compared after
                        ' rounding to 3 places; a tie picks the crossing with the larger Y.
                        shortestTotalDist2 = Math.Sqrt((Math.Pow(PointOfIntersection2.X - sPoint.X, 2)) + (Math.Pow(PointOfIntersection2.Y - sPoint.Y, 2)))

                        'Use the closer point.
                        If Math.Round(shortestTotalDist, 3) < Math.Round(shortestTotalDist2, 3) Then
                            RetVal.X = PointOfIntersection1.X
                            RetVal.Y = PointOfIntersection1.Y
                        ElseIf Math.Round(shortestTotalDist, 3) = Math.Round(shortestTotalDist2, 3) Then
                            'Both are the same length, use the higher point.
                            If PointOfIntersection1.Y >= PointOfIntersection2.Y Then
                                RetVal.X = PointOfIntersection1.X
                                RetVal.Y = PointOfIntersection1.Y
                            Else
                                RetVal.X = PointOfIntersection2.X
                                RetVal.Y = PointOfIntersection2.Y
                            End If
                        Else
                            RetVal.X = PointOfIntersection2.X
                            RetVal.Y = PointOfIntersection2.Y
                        End If
                    End If
                End If

                If RetVal.X > 0 And RetVal.Y > 0 Then Exit For
            Next intLoop2
        End If
        'If RetVal is in the daylight opening, return the intersection point, otherwise return nothing.
        If RetVal.X <> 0 And RetVal.Y <> 0 _
                AndAlso RetVal.X >= oGlass.DOStartX - 0.00001 And RetVal.X <= oGlass.DOStartX + oGlass.DOWidth + 0.00001 _
                AndAlso RetVal.Y >= oGlass.DOStartY - 0.00001 And RetVal.Y <= oGlass.DOStartY + oGlass.DOHeight + 0.00001 Then
            Return RetVal
        Else
            ' Reached when no point was set (X or Y is 0) or when the point lies outside the
            ' daylight opening.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' True when oPoint lies on the segment within 0.0001: close enough to the infinite line, in
    ''' the line's direction from its start, and no farther from the start than the end is. A point
    ''' on the start itself passes whichever way the direction test goes.
    ''' </summary>
    Public Shared Function IsPointOnLine(ByVal LineSeg As LineSegment, ByVal oPoint As Point) As Boolean
        Dim RetVal As Boolean = False

        Dim dTolerance As Double = 0.0001
        Dim nPerpDist As Double
        'Find the distance from this point to the line, this has to be less than .0001; otherwise it is not on the line
        If Math.Abs(LineSeg.EndX - LineSeg.StartX) < dTolerance Then
            ' Near-vertical lines use the horizontal distance.
            nPerpDist = Math.Abs(LineSeg.EndX - oPoint.X)
        Else
            Dim B As Double
            Dim M As Double
            M = (LineSeg.EndY - LineSeg.StartY) / (LineSeg.EndX - LineSeg.StartX)
            ' Y intercept from both endpoints: B = (x2·y1 - x1·y2) / (x2 - x1).
            B = (LineSeg.EndX * LineSeg.StartY - LineSeg.StartX * LineSeg.EndY) / (LineSeg.EndX - LineSeg.StartX)
            nPerpDist = Math.Abs(oPoint.Y - (M * oPoint.X) - B) / Math.Sqrt(M ^ 2 + 1)
        End If

        If nPerpDist < dTolerance Then
            'Check the angle of the new line to the original Line
            'Angle can be negative
            Dim LineAngle As Double = SharedLibrary.DrawingHelpers.GetAngle(LineSeg)
            Dim PointAngle As Double = SharedLibrary.DrawingHelpers.GetAngle(LineSeg.StartX, LineSeg.StartY, oPoint.X, oPoint.Y)

            ' Same direction from the start, allowing for angles that differ by a full turn.
            If Math.Abs(LineAngle - PointAngle) < dTolerance OrElse (2 * Math.PI) - Math.Abs(LineAngle - PointAngle) < dTolerance Then
                Dim dPointDistance As Double = Math.Sqrt(((LineSeg.StartX - (Math.Round((Math.Round(LineSeg.EndX, 6)), 5))) ^ 2) + ((LineSeg.StartY - (Math.Round((Math.Round(LineSeg.EndY, 6)), 5))) ^ 2))
                Dim nNewDistance As Double = Math.Sqrt((LineSeg.StartX - oPoint.X) ^ 2 + (LineSeg.StartY - oPoint.Y) ^ 2)

                If nNewDistance > -dTolerance Then
                    ' Both distances are rounded to 6 and then 5 places, so a point computed with
                    ' slight error at the end still counts.
                    If Math.Round(Math.Round(nNewDistance, 6), 5) <= Math.Round(Math.Round(dPointDistance, 6), 5) + dTolerance Then
                        RetVal = True
                    End If
                End If

            Else
                'The point is in the opposite direction; it is only on the line if it is the start point.
                Dim nDistance As Double = Math.Sqrt((LineSeg.StartX - oPoint.X) ^ 2 + (LineSeg.StartY - oPoint.Y) ^ 2)
                If nDistance <= dTolerance Then
                    RetVal = True
                End If
            End If

        End If

        Return RetVal

    End Function

    ''' <summary>
    ''' True when oPoint is on the circle within 0.0001 (distances rounded to 6 and then 5 places)
    ''' and its angle from the centre lies within the arc's span. A negative sweep is first turned
    ''' into a positive one from the arc's other end, and a point angle below the start is tried
    ''' again one turn later. Example: start 3π/2 with sweep π spans about 4.712 to 7.854; a point
    ''' at π/4 (0.785) is retried as 7.069 and passes.
    ''' </summary>
    Public Shared Function IsPointOnArc(ByVal RadSeg As RadiusSegment, ByVal oPoint As Point) As Boolean
        Dim RetVal As Boolean = False
        Dim dTolerance As Double = 0.0001

        Dim Distance As Double = Math.Sqrt((RadSeg.CenterX - oPoint.X) ^ 2 + (RadSeg.CenterY - oPoint.Y) ^ 2)

        If Math.Abs((Math.Round(Math.Round(Distance, 6), 5)) - Math.Round(Math.Round(RadSeg.Radius, 6), 5)) <= dTolerance Then
            'Get the angle of the intersection point
            Dim dPointAngle As Double = SharedLibrary.DrawingHelpers.GetAngle(RadSeg.CenterX, RadSeg.CenterY, oPoint.X, oPoint.Y)
            Dim StartAngle As Double = RadSeg.StartAngle
            Dim SweepAngle As Double = RadSeg.EndAngle
            If SweepAngle < 0 Then
                'Change the StartAngle and SweepAngle so that the SweepAngle is positive
                StartAngle += SweepAngle
                SweepAngle = Math.Abs(SweepAngle)
            End If
            'Check to see if the point is within the StartAngle and StartAngle + SweepAngle
            If Math.Round(Math.Round(dPointAngle, 6), 5) >= Math.Round(Math.Round(StartAngle, 6), 5) - dTolerance Then
                If Math.Round(Math.Round(dPointAngle, 6), 5) <= Math.Round(Math.Round(StartAngle + SweepAngle, 6), 5) + dTolerance Then
                    RetVal = True
                End If
            Else
                ' Add 2 Pi to the angle and see if it fits in the segment or not
                dPointAngle += 2 * Math.PI
                If (Math.Round(Math.Round(dPointAngle, 6), 5) >= Math.Round(Math.Round(StartAngle, 6), 5) - dTolerance) AndAlso _
                    (Math.Round(Math.Round(dPointAngle, 6), 5) <= Math.Round(Math.Round(StartAngle + SweepAngle, 6), 5) + dTolerance) Then
                    RetVal = True
                End If
            End If
        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' For each neighbouring line/arc pair, including the last member with the first, finds where
    ''' the line meets the arc and trims both to that point. Lines are written back only when
    ''' their angle stays within 1° of the angle taken before the trim. Works on the caller's array
    ''' in place.
    ''' </summary>
    Public Shared Sub TrimSegments(ByRef oSegs() As CompSegment)
        Dim PointArray(1) As Point
        Dim IsLineStartSeg As Boolean
        Dim LoopLineSeg As LineSegment
        Dim RadSeg As RadiusSegment
        Dim dRadiusAngle As Double
        Dim dAngle As Double
        Dim LoopCompSeg As CompSegment
        'Trims the offset segments where a line meets a radius
        Dim LoopIndex1 As Integer
        For LoopIndex1 = 0 To UBound(oSegs)
            ' Each member is paired with the next one, and the last with the first.
            If LoopIndex1 = UBound(oSegs) Then
                LoopCompSeg = oSegs(0)
            Else
                LoopCompSeg = oSegs(LoopIndex1 + 1)
            End If
            ' Only line/arc pairs are trimmed; other pairs are stored back unchanged.
            If oSegs(LoopIndex1).Seg.SegmentType = Segment.SegmentTypes.Line And LoopCompSeg.Seg.SegmentType = Segment.SegmentTypes.Radius _
                Or oSegs(LoopIndex1).Seg.SegmentType = Segment.SegmentTypes.Radius And LoopCompSeg.Seg.SegmentType = Segment.SegmentTypes.Line Then
                ' IsLineStartSeg records whether the line comes first, which decides which ends
                ' get trimmed.
                If oSegs(LoopIndex1).Seg.SegmentType = Segment.SegmentTypes.Line Then
                    IsLineStartSeg = True
                    LoopLineSeg = oSegs(LoopIndex1).LineSeg
                    RadSeg = LoopCompSeg.RadSeg
                Else
                    IsLineStartSeg = False
                    LoopLineSeg = LoopCompSeg.LineSeg
                    RadSeg = oSegs(LoopIndex1).RadSeg
                End If
                'Get the angle of the original line.  Compare it to the new line later
                'to see if it has swung 180 degrees
                dRadiusAngle = SharedLibrary.DrawingHelpers.GetAngle(LoopLineSeg)
                'Get the Points of intersection for the two segments, returns two possible points
                GetLineRadiusConnectionPoints(LoopLineSeg, RadSeg, PointArray(0), PointArray(1))
                Dim bLine(1) As Boolean
                Dim bRadius(1) As Boolean
                Dim ConnectionPoint As Point = Nothing
                If Not PointArray(0) Is Nothing And Not PointArray(1) Is Nothing Then
                    ' Rounds both crossings to 5 places (by way of 6) before testing them.
                    PointArray(0).X = Math.Round(Math.Round(PointArray(0).X, 6), 5)
                    PointArray(0).Y = Math.Round(Math.Round(PointArray(0).Y, 6), 5)
                    PointArray(1).X = Math.Round(Math.Round(PointArray(1).X, 6), 5)
                    PointArray(1).Y = Math.Round(Math.Round(PointArray(1).Y, 6), 5)
                    'Check to see if either point is on the line

                    bLine(0) = IsPointOnLine(LoopLineSeg, PointArray(0))
                    bLine(1) = IsPointOnLine(LoopLineSeg, PointArray(1))
                    'Check to see if either point is on the radius
                    bRadius(0) = IsPointOnArc(RadSeg, PointArray(0))
                    bRadius(1) = IsPointOnArc(RadSeg, PointArray(1))

                    'Find the point that is on both (If it exists)
                    If bLine(0) = True And bLine(1) = True Then
                        ' Both crossings are on the line: take the one that is on the arc, and
                        ' none if both or neither are.
                        If bRadius(0) = True And bRadius(1) = False Then
                            ConnectionPoint = PointArray(0)
                        ElseIf bRadius(0) = False And bRadius(1) = True Then
                            ConnectionPoint = PointArray(1)
                        End If
                    ElseIf bLine(0) = True And bRadius(0) = True Then
                        ConnectionPoint = PointArray(0)
                    ElseIf bLine(1) = True And bRadius(1) = True Then
                        ConnectionPoint = PointArray(1)
                    End If
                ElseIf Not PointArray(0) Is Nothing Then
                    ' Only one crossing was produced (a touch), and it is used without the on-line
                    ' and on-arc tests.
                    ConnectionPoint = PointArray(0)
                ElseIf Not PointArray(1) Is Nothing Then
                    ConnectionPoint = PointArray(1)
                End If

                If Not ConnectionPoint Is Nothing Then
                    'Trim the radius
                    TrimRadiusSegment(RadSeg, ConnectionPoint, Not IsLineStartSeg)
                    ' Line first (flag False): the arc's start and the line's end move to the
                    ' crossing. Arc first (flag True): the arc's end and the line's start move.
                    TrimLineSegment(LoopLineSeg, ConnectionPoint, Not IsLineStartSeg)

                    ' Angle after trimming, compared with the original to reject a line that has
                    ' flipped direction.
                    dAngle = SharedLibrary.DrawingHelpers.GetAngle(LoopLineSeg)
                    If oSegs(LoopIndex1).Seg.SegmentType = Segment.SegmentTypes.Line Then
                        'Check if the line is in a different direction now, and if so, don't use it.
                        If Math.Abs(dAngle - dRadiusAngle) < Math.PI / 180 Then
                            oSegs(LoopIndex1).LineSeg = LoopLineSeg
                            oSegs(LoopIndex1).Seg = LoopLineSeg
                        End If
                    Else
                        ' The trimmed arc is always written back.
                        oSegs(LoopIndex1).RadSeg = RadSeg
                        oSegs(LoopIndex1).Seg = RadSeg
                    End If

                    If LoopCompSeg.Seg.SegmentType = Segment.SegmentTypes.Line Then
                        'Check if the Line moved the angle 180 degrees
                        If Math.Abs(dAngle - dRadiusAngle) < Math.PI / 180 Then
                            LoopCompSeg.LineSeg = LoopLineSeg
                            LoopCompSeg.Seg = LoopLineSeg
                        End If
                    Else
                        LoopCompSeg.RadSeg = RadSeg
                        LoopCompSeg.Seg = RadSeg

                    End If

                End If

            End If
            oSegs(LoopIndex1) = oSegs(LoopIndex1)
            ' The neighbour is a structure copy, so it is written back; the next iteration then
            ' sees its trimmed segment, and the last iteration updates index 0.
            If LoopIndex1 = UBound(oSegs) Then
                oSegs(0) = LoopCompSeg
            Else
                oSegs(LoopIndex1 + 1) = LoopCompSeg
            End If

        Next LoopIndex1

    End Sub

    ''' <summary>
    ''' Replaces oLine with a new line whose start (StartPoint True) or end (False) is oPoint.
    ''' </summary>
    Public Shared Sub TrimLineSegment(ByRef oLine As LineSegment, ByVal oPoint As Point, ByVal StartPoint As Boolean)
        Dim NewLine As LineSegment
        If StartPoint = True Then
            NewLine = New LineSegment(oPoint.X, oPoint.Y, oLine.EndX, oLine.EndY)
        Else
            NewLine = New LineSegment(oLine.StartX, oLine.StartY, oPoint.X, oPoint.Y)
        End If
        oLine = NewLine

    End Sub

    ''' <summary>
    ''' Replaces oRad with an arc cut at oPoint. StartPoint False moves the start to oPoint and
    ''' keeps the old end; True keeps the start and moves the end. The start angle is made
    ''' non-negative by adding one turn, and the wrap corrections apply only to positive sweeps.
    ''' Example: start 1.0, sweep 2.0, point at 1.5: False gives start 1.5 with sweep 1.5, and True
    ''' gives start 1.0 with sweep 0.5.
    ''' </summary>
    Public Shared Sub TrimRadiusSegment(ByRef oRad As RadiusSegment, ByVal oPoint As Point, ByVal StartPoint As Boolean)
        'Get the Start and End angles
        Dim StartAngle As Double
        Dim EndAngle As Double
        Dim EndAngle2 As Double
        Dim dNewAngle As Double
        Dim NewRadiusSeg As RadiusSegment

        StartAngle = oRad.StartAngle
        If StartAngle < 0 Then StartAngle += 2 * Math.PI
        EndAngle = oRad.EndAngle
        EndAngle2 = StartAngle + EndAngle
        dNewAngle = SharedLibrary.DrawingHelpers.GetAngle(oRad.CenterX, oRad.CenterY, oPoint.X, oPoint.Y)

        If StartPoint = False Then
            ' A point past the old end by more than 0.0001 is taken one turn earlier.
            If EndAngle > 0 And EndAngle2 - dNewAngle <= -0.0001 Then
                dNewAngle -= 2 * Math.PI
            End If


            'Sweep from the new starting angle to the old end angle
            EndAngle = EndAngle2 - dNewAngle

            NewRadiusSeg = New RadiusSegment(oRad.Radius, oRad.CenterX, oRad.CenterY, dNewAngle, EndAngle)


        Else
            ' A point before the start is taken one turn later.
            If EndAngle > 0 And dNewAngle - StartAngle <= -0.0001 Then
                dNewAngle += 2 * Math.PI
            End If

            EndAngle = dNewAngle - StartAngle
            NewRadiusSeg = New RadiusSegment(oRad.Radius, oRad.CenterX, oRad.CenterY, StartAngle, EndAngle)
        End If

        oRad = NewRadiusSeg

    End Sub

    ''' <summary>
    ''' Wraps each segment of the list in a CompSegment, in list order, and labels orientations by
    ''' position according to the window shape and the segment count. Shapes or counts that are not
    ''' listed keep None, which GetSettings handles with the sill offset on both sides.
    ''' </summary>
    Public Shared Function GetCompSegments(ByVal oSegList As SegmentList, ByVal SegShape As WindowTypes, ByVal ShapeFacing As FacingTypes) As CompSegment()
        Dim Index As Integer
        Dim oComp() As CompSegment
        Dim oISeg As ISegment

        ' An empty list gives an empty array.
        ReDim oComp(oSegList.Count - 1)

        Index = 0
        For Each oISeg In oSegList
            oComp(Index).Seg = oISeg
            Index = Index + 1
        Next
        Select Case SegShape

            ' Four members: left side, head, right side, sill. Three: facing decides whether the
            ' head comes before or after the remaining side. Two: head and sill.
            Case WindowTypes.arch, WindowTypes.Circle, WindowTypes.EndArch, WindowTypes.EndNoAnnulusMuntin, WindowTypes.Triple, WindowTypes.rectangle, WindowTypes.Null, WindowTypes.Trapazoid
                Select Case UBound(oComp)
                    Case 3
                        oComp(0).Orientation = Orientation.LeftSide
                        oComp(1).Orientation = Orientation.Head
                        oComp(2).Orientation = Orientation.RightSide
                        oComp(3).Orientation = Orientation.Sill
                    Case 2
                        If ShapeFacing = FacingTypes.Exterior Then
                            oComp(0).Orientation = Orientation.Head
                            oComp(1).Orientation = Orientation.RightSide
                            oComp(2).Orientation = Orientation.Sill
                        Else
                            oComp(0).Orientation = Orientation.LeftSide
                            oComp(1).Orientation = Orientation.Head
                            oComp(2).Orientation = Orientation.Sill

                        End If
                    Case 1
                        oComp(0).Orientation = Orientation.Head
                        oComp(1).Orientation = Orientation.Sill
                End Select

            Case WindowTypes.Pentagon
                If UBound(oComp) = 4 Then
                    oComp(0).Orientation = Orientation.LeftSide
                    oComp(1).Orientation = Orientation.Head
                    oComp(2).Orientation = Orientation.Head
                    oComp(3).Orientation = Orientation.RightSide
                    oComp(4).Orientation = Orientation.Sill
                End If
            Case WindowTypes.Hexagon
                If UBound(oComp) = 5 Then
                    oComp(0).Orientation = Orientation.LeftSide
                    oComp(1).Orientation = Orientation.Head
                    oComp(2).Orientation = Orientation.Head
                    oComp(3).Orientation = Orientation.Head
                    oComp(4).Orientation = Orientation.RightSide
                    oComp(5).Orientation = Orientation.Sill
                End If
            Case WindowTypes.Clipped2
                If UBound(oComp) = 3 Then

                    oComp(0).Orientation = Orientation.Head
                    oComp(1).Orientation = Orientation.Head
                    oComp(2).Orientation = Orientation.Head
                    oComp(3).Orientation = Orientation.Sill
                End If

            Case WindowTypes.Octagon
                If UBound(oComp) = 5 Then

                    oComp(0).Orientation = Orientation.LeftSide
                    oComp(1).Orientation = Orientation.Head
                    oComp(2).Orientation = Orientation.Head
                    oComp(3).Orientation = Orientation.Head
                    oComp(4).Orientation = Orientation.RightSide
                    oComp(5).Orientation = Orientation.Sill
                End If

            Case WindowTypes.pia_arch
                If UBound(oComp) = 1 Then
                    oComp(0).Orientation = Orientation.Head
                    oComp(1).Orientation = Orientation.Sill
                End If
            ' Curved outlines have every member labelled Head, whatever the count.
            Case WindowTypes.Ellipse, WindowTypes.Oval, WindowTypes.Teardrop, WindowTypes.Quatrefoil
                For Index = 0 To UBound(oComp)
                    oComp(Index).Orientation = Orientation.Head
                Next
            Case WindowTypes.Gothic
                If UBound(oComp) = 2 Then
                    oComp(0).Orientation = Orientation.Head
                    oComp(1).Orientation = Orientation.Head
                    oComp(2).Orientation = Orientation.Sill
                End If

            Case WindowTypes.clipped1
                If UBound(oComp) = 4 Then
                    oComp(0).Orientation = Orientation.LeftSide
                    oComp(1).Orientation = Orientation.Head
                    oComp(2).Orientation = Orientation.Head
                    oComp(3).Orientation = Orientation.RightSide
                    oComp(4).Orientation = Orientation.Sill
                End If
            Case WindowTypes.Half_Circle
                Select Case UBound(oComp)
                    Case 1
                        oComp(0).Orientation = Orientation.Head
                        oComp(1).Orientation = Orientation.Sill
                    Case 3
                        oComp(0).Orientation = Orientation.LeftSide
                        oComp(1).Orientation = Orientation.Head
                        oComp(2).Orientation = Orientation.RightSide
                        oComp(3).Orientation = Orientation.Sill
                    ' Half circles with three members keep None.
                    Case 2
                End Select
            Case WindowTypes.Tudor
                If UBound(oComp) = 2 Then
                    oComp(0).Orientation = Orientation.Head
                    oComp(1).Orientation = Orientation.Head
                    oComp(2).Orientation = Orientation.Sill
                End If

            Case WindowTypes.Bullnose
                If UBound(oComp) = 4 Then
                    oComp(0).Orientation = Orientation.LeftSide
                    oComp(1).Orientation = Orientation.Head
                    oComp(2).Orientation = Orientation.Head
                    oComp(3).Orientation = Orientation.RightSide
                    oComp(4).Orientation = Orientation.Sill
                End If
            Case WindowTypes.Clipped3
                If UBound(oComp) = 3 Then
                    If ShapeFacing = FacingTypes.Exterior Then
                        oComp(0).Orientation = Orientation.Head
                        oComp(1).Orientation = Orientation.Head
                        oComp(2).Orientation = Orientation.RightSide
                    Else
                        oComp(0).Orientation = Orientation.LeftSide
                        oComp(1).Orientation = Orientation.Head
                        oComp(2).Orientation = Orientation.Head

                    End If
                    oComp(3).Orientation = Orientation.Sill
                End If

            Case WindowTypes.clipped4
                If UBound(oComp) = 4 Then
                    oComp(0).Orientation = Orientation.LeftSide
                    oComp(1).Orientation = Orientation.Head
                    oComp(2).Orientation = Orientation.Head
                    oComp(3).Orientation = Orientation.RightSide
                    oComp(4).Orientation = Orientation.Sill
                End If
            Case WindowTypes.Parallelogram, WindowTypes.TrapezoidDown
                If UBound(oComp) = 2 Then
                    If ShapeFacing = FacingTypes.Exterior Then
                        oComp(0).Orientation = Orientation.Head
                        oComp(1).Orientation = Orientation.RightSide
                    Else
                        oComp(0).Orientation = Orientation.LeftSide
                        oComp(1).Orientation = Orientation.Head
                    End If
                    oComp(2).Orientation = Orientation.Sill
                End If
            Case WindowTypes.Triangle
                If UBound(oComp) = 3 Then
                    oComp(0).Orientation = Orientation.LeftSide
                    oComp(1).Orientation = Orientation.Head
                    oComp(2).Orientation = Orientation.RightSide
                    oComp(3).Orientation = Orientation.Sill
                End If
            Case WindowTypes.Quarter_Circle
                If UBound(oComp) = 2 Then
                    If ShapeFacing = FacingTypes.Exterior Then
                        oComp(0).Orientation = Orientation.Head
                        oComp(1).Orientation = Orientation.RightSide
                    Else
                        oComp(0).Orientation = Orientation.LeftSide
                        oComp(1).Orientation = Orientation.Head
                    End If
                    oComp(2).Orientation = Orientation.Sill
                End If
            Case WindowTypes.Almond
                If UBound(oComp) = 3 Then
                    oComp(0).Orientation = Orientation.Head
                    oComp(1).Orientation = Orientation.Head
                    oComp(2).Orientation = Orientation.Head
                    oComp(3).Orientation = Orientation.Head
                End If
        End Select

        Return oComp

    End Function

    ''' <summary>
    ''' Returns the overall box of a segment list through the ByRef values: lines by their endpoints
    ''' and arcs by GetArcWidthHeight. The trackers start at 0 and are seeded from a segment while
    ''' all four are still 0, so an empty list gives all zeros.
    ''' </summary>
    Public Shared Sub GetOAValues(ByVal SegList As SegmentList, _
                                  ByRef sngStartX As Single, ByRef sngStartY As Single, ByRef sngWidth As Single, ByRef sngHeight As Single)
        Dim oSeg As ISegment
        Dim oSeg1 As LineSegment
        Dim oSeg2 As RadiusSegment
        Dim sngStartX1 As Single
        Dim sngStartY1 As Single
        Dim sngEndX As Single
        Dim sngEndY As Single
        Dim sngMaxX As Single = 0
        Dim sngMaxY As Single = 0

        sngStartX = 0
        sngStartY = 0
        Dim oRSegRect As RadiusBox

        For Each oSeg In SegList
            If oSeg.SegmentType = Segment.SegmentTypes.Line Then
                oSeg1 = oSeg
                sngStartX1 = oSeg1.StartX
                sngStartY1 = oSeg1.StartY
                sngEndX = oSeg1.EndX
                sngEndY = oSeg1.EndY
            Else
                oSeg2 = oSeg
                oRSegRect = GetArcWidthHeight(oSeg2.CenterX, oSeg2.CenterY, oSeg2.Radius, oSeg2.StartAngle, oSeg2.EndAngle)
                sngStartX1 = oRSegRect.StartPoint.X
                sngStartY1 = oRSegRect.StartPoint.Y
                sngEndX = oRSegRect.EndPoint.X
                sngEndY = oRSegRect.EndPoint.Y
            End If
            ' The seeding test is on values: after a first segment whose box lies entirely at
            ' zero, the next segment seeds the trackers again.
            If sngStartX = 0 And sngStartY = 0 And sngMaxX = 0 And sngMaxY = 0 Then
                sngStartX = sngStartX1
                sngStartY = sngStartY1
                sngMaxX = sngEndX
                sngMaxY = sngEndY
            End If
            If sngStartX > sngStartX1 Then sngStartX = sngStartX1
            If sngStartX > sngEndX Then sngStartX = sngEndX
            If sngMaxY < sngStartY1 Then sngMaxY = sngStartY1
            If sngMaxY < sngEndY Then sngMaxY = sngEndY
            If sngMaxX < sngStartX1 Then sngMaxX = sngStartX1
            If sngMaxX < sngEndX Then sngMaxX = sngEndX
            If sngStartY > sngStartY1 Then sngStartY = sngStartY1
            If sngStartY > sngEndY Then sngStartY = sngEndY
        Next

        sngWidth = sngMaxX - sngStartX
        sngHeight = sngMaxY - sngStartY
    End Sub

    ''' <summary>
    ''' Same as the two-argument Fillet, but passes InDirectionOfLine on, so a line/arc fit can keep
    ''' the crossing nearer the line's end instead of the one nearer the arc's end.
    ''' </summary>
    Public Shared Sub Fillet(ByRef ISeg1 As ISegment, ByRef ISeg2 As ISegment, ByVal InDirectionOfLine As Boolean)
        Dim RetVal As Boolean
        Dim LSeg1 As LineSegment
        Dim LSeg2 As LineSegment
        Dim RSeg As RadiusSegment
        Dim RSeg1 As RadiusSegment
        Dim RSeg2(1) As RadiusSegment
        Dim XCoord As Double
        Dim YCoord As Double

        If ISeg1 Is Nothing Or ISeg2 Is Nothing Then Exit Sub
        If ISeg1.SegmentType = Segment.SegmentTypes.Line And ISeg2.SegmentType = Segment.SegmentTypes.Line Then
            LSeg1 = ISeg1
            LSeg2 = ISeg2
            RetVal = GetConnectionPoint(LSeg1, LSeg2, XCoord, YCoord)
            If RetVal = True Then
                LSeg1.EndX = XCoord
                LSeg1.EndY = YCoord
                LSeg2.StartX = XCoord
                LSeg2.StartY = YCoord
            End If
        ElseIf ISeg1.SegmentType = Segment.SegmentTypes.Line And ISeg2.SegmentType = Segment.SegmentTypes.Radius _
            Or ISeg1.SegmentType = Segment.SegmentTypes.Radius And ISeg2.SegmentType = Segment.SegmentTypes.Line Then

            'Fillet Radial Segment with Line Segment
            If ISeg1.SegmentType = Segment.SegmentTypes.Line Then
                GetLineRadiusConnection(ISeg1, ISeg2, InDirectionOfLine)
            Else
                'ISeg1 Is A radial Element.
                LSeg2 = ISeg2
                LSeg1 = New LineSegment(LSeg2.EndX, LSeg2.EndY, LSeg2.StartX, LSeg2.StartY)
                RSeg = ISeg1
                RSeg1 = New RadiusSegment(RSeg.Radius, RSeg.CenterX, RSeg.CenterY, RSeg.StartAngle + RSeg.EndAngle, -RSeg.EndAngle)
                GetLineRadiusConnection(LSeg1, RSeg1, InDirectionOfLine)
                LSeg2.StartX = LSeg1.EndX
                LSeg2.StartY = LSeg1.EndY
                LSeg2.EndX = LSeg1.StartX
                LSeg2.EndY = LSeg1.StartY
                ISeg2 = LSeg2
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns the start and sweep of the bar's largest arc centred exactly on the bar's centre,
    ''' falling back to StartRad and EndRad when there is no such arc. A negative sweep is turned
    ''' round to start at the arc's end with a positive sweep: start 1.0 with sweep -0.5 becomes
    ''' start 0.5 with sweep 0.5.
    ''' </summary>
    Public Shared Sub GetStartSweepAngle(ByVal ogb As GrilleBar, ByRef StartA As Double, ByRef SweepA As Double)

        Dim oRadSeg1 As RadiusSegment = Nothing
        Dim oMGlass As ISegment
        Dim sngArc As Single
        Dim oRadSeg As RadiusSegment
        Dim dblStartAngle As Double = 0
        Dim dblStartA As Double
        Dim dblSweepA As Double

        sngArc = ((Math.PI / 180) / 2)

        'Get the Start and Sweep angles
        dblStartA = ogb.StartRad
        dblSweepA = ogb.EndRad

        For Each oMGlass In ogb.GrilleBarSegments
            If oMGlass.SegmentType = Segment.SegmentTypes.Radius Then
                oRadSeg = oMGlass

                ' The first arc on the bar's centre is taken, then replaced by any later arc on
                ' the same centre with a larger radius.
                If IsNothing(oRadSeg1) Then
                    If oRadSeg.CenterX = ogb.CenterX And oRadSeg.CenterY = ogb.CenterY Then
                        oRadSeg1 = oRadSeg
                    End If
                ElseIf Not IsNothing(oRadSeg1) Then
                    If oRadSeg1.Radius < oRadSeg.Radius Then
                        If oRadSeg.CenterX = ogb.CenterX And oRadSeg.CenterY = ogb.CenterY Then
                            oRadSeg1 = oRadSeg
                        End If
                    End If
                End If

            End If
        Next

        If Not IsNothing(oRadSeg1) Then
            'get startAngle and sweepAngle
            dblStartA = oRadSeg1.StartAngle
            dblSweepA = oRadSeg1.EndAngle


            'Condition for when the end of the arc is at or below zero, or the sweep is negative.
            If (oRadSeg1.StartAngle + oRadSeg1.EndAngle) <= ((Math.PI / 180) / 2) Or oRadSeg1.EndAngle < 0 Then
                dblStartA = (oRadSeg1.StartAngle + oRadSeg1.EndAngle)
                dblSweepA = Math.Abs(dblSweepA)
            End If

        End If

        StartA = dblStartA
        SweepA = dblSweepA

    End Sub

    ''' <summary>
    ''' Treats the bar as the straight line between its draw points, so an arc-shaped bar is tested
    ''' against its chord.
    ''' </summary>
    Public Shared Function IsPointOnGrilleBar(ByVal oGB As GrilleBar, ByVal oPoint As Point) As Boolean
        Return IsPointOnLine(New LineSegment(oGB.DrawStartX, oGB.DrawStartY, oGB.DrawEndX, oGB.DrawEndY), oPoint)

    End Function

    ''' <summary>
    ''' Straight-line distance, returned as a Single.
    ''' </summary>
    Public Shared Function CalcLength(ByVal sx1 As Single, ByVal sy1 As Single, ByVal sx2 As Single, ByVal sy2 As Single) As Single
        Return CSng(Math.Sqrt(Math.Pow(sx1 - sx2, 2) + Math.Pow(sy1 - sy2, 2)))
    End Function

    ''' <summary>
    ''' Slope and intercept of the line through both points. Double division does not throw, so a
    ''' vertical line gives an infinite or NaN slope rather than reaching the Catch;
    ''' Calculate_Perpendicular_Distance avoids calling this for near-vertical lines.
    ''' </summary>
    Public Shared Sub Calculate_m_b(ByVal sStartx As Double, ByVal sStarty As Double, ByVal sEndX As Double, ByVal sEndY As Double, ByRef dM As Double, ByRef dB As Double)
        Try
            dM = (sStarty - sEndY) / (sStartx - sEndX)
            dB = sStarty - (dM * sStartx)
        Catch Ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Distance from (sX, sY) to the infinite line through the two points. Lines whose X values
    ''' differ by less than 0.001 use the horizontal gap instead. Example: line (0,0)-(10,10) and
    ''' point (0,10) give slope 1, intercept 0 and a distance of 10 / √2 ≈ 7.07.
    ''' </summary>
    Public Shared Function Calculate_Perpendicular_Distance(ByVal dLineStartX As Double, ByVal dLineStartY As Double, ByVal dLineEndX As Double, ByVal dLineEndY As Double, ByVal sX As Double, ByVal sY As Double) As Double
        Dim dM As Double
        Dim dB As Double
        Dim dPerpDist As Double
        'Find the distance from this point to the line
        If Math.Abs(dLineStartX - dLineEndX) < 0.001 Then
            dPerpDist = Math.Abs(sX - dLineStartX)
        Else
            Calculate_m_b(dLineStartX, dLineStartY, dLineEndX, dLineEndY, dM, dB)
            dPerpDist = Math.Abs(sY - (dM * sX) - dB) / Math.Sqrt(dM ^ 2 + 1)
        End If

        Return dPerpDist
    End Function

#End Region

End Class
