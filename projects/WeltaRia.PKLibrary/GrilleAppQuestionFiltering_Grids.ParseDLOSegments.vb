#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
Imports System.Math
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits WeltaRia.VSAPKLibrary
#Region "GlassGrille other stuff"
    'This part is for all the other stuff for glassGrille cncs.
    Partial Class GlassGrilleCNC


#Region "GlassGrille - CNC"

        ''' <summary>
        ''' Reads AllDLOSegments and CNCSegments and may move ends of line CNC segments in place. It
        ''' replaces SplitDLOSegments with every edge cut at each CNC endpoint lying on it.
        ''' </summary>
        Private Sub ParseDLOSegments()
            'This routine is different from Grilles because grille segments are contiguous(cannot have gap between 2 adjacent segments)
            '                                                                   glass grille cnc dlo borders are not(can have gaps between 2 adjacent segments) 
            '                                                                   this routine will split the dlo into segments at each CNC intersection
            '                                                                   to view DLO in Paradigm DM LT(free, development resource) 
            '                                                                   recommended export settings dwg blocks and smallest line weight - minimize 3D DLL

            '2 layers of dlo segments dlolayerseg
            'secondlayer holds the cnc segments that intersect with the dlo segments of the firstlayer
            '   dlolayerseg(#)   x------------x-----------------------------------------------x------------------------------x
            '                            x---x                                               x------x                       x---x
            '   secondlayer             (cnc1)                                            (cnc2)                           (cnc3)    
            Dim dlolayerseg As WeltaRia.ISegment
            Dim cncseg As WeltaRia.ISegment
            Dim enumargs As SegmentCompare.SortDirection
            Dim AllSplitDLOSegments As New WeltaRia.SegmentList
            Dim SplitDLOSegmentslist As WeltaRia.SegmentList
            Dim segPoints As New List(Of System.Drawing.PointF)
            Dim Endpt As System.Drawing.PointF
            Dim Startpt As System.Drawing.PointF
            Dim aLine As WeltaRia.LineSegment
            Dim RadSeg As WeltaRia.RadiusSegment
            Dim aRadSeg As WeltaRia.RadiusSegment
            Dim inssegpt As System.Drawing.PointF
            Dim degAtoLine1Start As Single
            Dim degAtoLine1End As Double
            Dim pntA As System.Drawing.PointF
            Dim seg1 As WeltaRia.ISegment
            Dim segA As WeltaRia.ISegment
            Dim FilletLS1 As WeltaRia.LineSegment
            Dim seg2 As WeltaRia.ISegment
            Dim segB As WeltaRia.ISegment
            Dim FilletLS2 As WeltaRia.LineSegment
            Dim seg3 As WeltaRia.ISegment
            Dim segC As WeltaRia.ISegment
            Dim FilletLS3 As WeltaRia.LineSegment
            Dim seg4 As WeltaRia.ISegment
            Dim segD As WeltaRia.ISegment
            Dim FilletLS4 As WeltaRia.LineSegment

            'even though an ORX environment would have intersections already cut during the points to ORX program,
            '   we should handle CNC Glass Grilles in the same generic manner, as when every other glass bar is
            '   slightly too short, so that it does not quite intersect the dlo segment.  There might be physical
            '   reasons for doing this, especially if we are doing some out of square Perimeter thing...anyway

            For Each dlolayerseg In AllDLOSegments
                ' Fresh lists for each DLO segment, so points and pieces from one edge never carry
                ' into the next.
                SplitDLOSegmentslist = New WeltaRia.SegmentList
                segPoints = New List(Of System.Drawing.PointF)

                ' DLO segments of any other type add nothing here, so they are absent from
                ' SplitDLOSegments.
                Select Case dlolayerseg.SegmentType
                    Case WeltaRia.SegmentTypes.Line
                        'find the intersections
                        'loop thru cnc segments to find those that intersect dlolayerseg
                        Dim CNCEndPoint As System.Drawing.PointF
                        Dim CNCStartPoint As System.Drawing.PointF
                        Dim seg1selPt As System.Drawing.PointF
                        Dim seg1otherPt As System.Drawing.PointF
                        For Each cncseg In CNCSegments
                            'every once in a while, there is a dlo line segment and a cnc pattern line segment that do not quite intersect
                            'but are very close(closer than tol=1/32)
                            'this attempts to prevent those type of lines, 1 type being dlo horiz line and cnc vertical line from not intersecting,
                            '   as they did not like to go thru the same flow in this routine that other intersections easily were thru
                            'this type modifies the cncseg to intersect the dlo, then continues along with the processing
                            Dim tol As Single
                            tol = 1 / 32
                            Select Case cncseg.SegmentType
                                Case WeltaRia.SegmentTypes.Line
                                    'see if dlosegment line intersects cnc line
                                    CNCStartPoint = cncseg.GetStartPoint
                                    CNCEndPoint = cncseg.GetEndPoint
                                    seg1selPt = dlolayerseg.GetStartPoint
                                    seg1otherPt = dlolayerseg.GetEndPoint
                                    'condition1 line ends on the right side
                                    'condition2 line ends on left side         condition1 or condition 2 must be true
                                    'condition3 line has one end with y less than other line end and other line end is less than y of line end
                                    '   condition3a seg1 start above seg1 end and seg1start above seg2 end and seg2 start is between the heights
                                    '       of seg1start and seg1end
                                    '   condition3b seg1 start above seg1 end and seg1start above seg2 end and seg2 start is between the heights
                                    '       of seg1start and seg1end
                                    '               conditions 3a or 3b is true
                                    ' Condition2 or Condition1 and Condition3a or condition3b

                                    If (seg1selPt.X <= CNCStartPoint.X And seg1otherPt.X >= CNCStartPoint.X) Or _
                                        (seg1otherPt.X <= CNCStartPoint.X And seg1selPt.X >= CNCStartPoint.X) Or _
                                        (seg1selPt.X <= CNCEndPoint.X And seg1otherPt.X >= CNCEndPoint.X) Or _
                                        (seg1otherPt.X <= CNCEndPoint.X And seg1selPt.X >= CNCEndPoint.X) Then
                                        'Condition1
                                        If Abs(CNCEndPoint.Y - seg1selPt.Y) > 0 AndAlso Abs(CNCStartPoint.Y - seg1selPt.Y) > 0 AndAlso Abs(CNCStartPoint.Y - seg1selPt.Y) < tol Then
                                            'Condition3b
                                            seg1 = cncseg.CloneMe
                                            ' Clones go into Fillet so the trial cannot move the
                                            ' real DLO or CNC segment. Only an endpoint that moved
                                            ' less than tol is copied back.
                                            segA = dlolayerseg.CloneMe
                                            CalcComLengthHelpers.Fillet(segA, seg1)
                                            If Abs(seg1.GetStartPoint.X - CNCStartPoint.X) < tol Then
                                                If Abs(seg1.GetStartPoint.Y - CNCStartPoint.Y) < tol Then
                                                    ' This casts the live CNC segment, not the clone, so
                                                    ' the snapped start point stays in CNCSegments.
                                                    ' Every later DLO segment and the endpoint test
                                                    ' below then see the moved point.
                                                    FilletLS1 = CType(cncseg, WeltaRia.LineSegment)
                                                    FilletLS1.StartX = seg1.GetStartPoint.X
                                                    FilletLS1.StartY = seg1.GetStartPoint.Y
                                                End If
                                            End If
                                        ElseIf Abs(CNCStartPoint.Y - seg1selPt.Y) > 0 AndAlso Abs(CNCEndPoint.Y - seg1selPt.Y) > 0 AndAlso Abs(CNCEndPoint.Y - seg1selPt.Y) < tol Then
                                            'Condition3a
                                            seg2 = cncseg.CloneMe
                                            segB = dlolayerseg.CloneMe
                                            CalcComLengthHelpers.Fillet(seg2, segB)
                                            If Abs(seg2.GetEndPoint.X - CNCEndPoint.X) < tol Then
                                                If Abs(seg2.GetEndPoint.Y - CNCEndPoint.Y) < tol Then
                                                    FilletLS2 = CType(cncseg, WeltaRia.LineSegment)
                                                    FilletLS2.EndX = seg2.GetEndPoint.X
                                                    FilletLS2.EndY = seg2.GetEndPoint.Y
                                                End If
                                            End If
                                        End If
                                    End If
                                    'if neither of 2 endpoints of either line segments are between the ends of other line seg
                                    '   then lines do not intersect
                                    'uses conditions1-3 above
                                    If (seg1selPt.Y <= CNCStartPoint.Y And seg1otherPt.Y >= CNCStartPoint.Y) Or _
                                        (seg1otherPt.Y <= CNCStartPoint.Y And seg1selPt.Y >= CNCStartPoint.Y) Or _
                                        (seg1selPt.Y <= CNCEndPoint.Y And seg1otherPt.Y >= CNCEndPoint.Y) Or _
                                        (seg1otherPt.Y <= CNCEndPoint.Y And seg1selPt.Y >= CNCEndPoint.Y) Then
                                        'Condition1
                                        If Abs(CNCEndPoint.X - seg1selPt.X) > 0 AndAlso Abs(CNCStartPoint.X - seg1selPt.X) > 0 AndAlso Abs(CNCStartPoint.X - seg1selPt.X) < tol Then
                                            'Condition3b
                                            seg3 = cncseg.CloneMe
                                            segC = dlolayerseg.CloneMe
                                            CalcComLengthHelpers.Fillet(segC, seg3)
                                            If Abs(seg3.GetStartPoint.X - CNCStartPoint.X) < tol Then
                                                If Abs(seg3.GetStartPoint.Y - CNCStartPoint.Y) < tol Then
                                                    FilletLS3 = CType(cncseg, WeltaRia.LineSegment)
                                                    FilletLS3.StartX = seg3.GetStartPoint.X
                                                    FilletLS3.StartY = seg3.GetStartPoint.Y
                                                End If
                                            End If
                                        ElseIf Abs(CNCStartPoint.X - seg1selPt.X) > 0 AndAlso Abs(CNCEndPoint.X - seg1selPt.X) > 0 AndAlso Abs(CNCEndPoint.X - seg1selPt.X) < tol Then
                                            'Condition3a
                                            seg4 = cncseg.CloneMe
                                            segD = dlolayerseg.CloneMe
                                            CalcComLengthHelpers.Fillet(seg4, segD)
                                            If Abs(seg4.GetEndPoint.X - CNCEndPoint.X) < tol Then
                                                If Abs(seg4.GetEndPoint.Y - CNCEndPoint.Y) < tol Then
                                                    FilletLS4 = CType(cncseg, WeltaRia.LineSegment)
                                                    FilletLS4.EndX = seg4.GetEndPoint.X
                                                    FilletLS4.EndY = seg4.GetEndPoint.Y
                                                End If
                                            End If
                                        End If
                                    End If
                                Case Else
                                    'no chance for intersection
                            End Select
                            'seg1 x line; seg2 y line; seg1pt1=(x1,y1);seg1pt2=(x2,y1);seg2pt1=(x1,y2);seg2pt2=(x1,y3)
                            '   where is y2 in relation to y1 and y3?
                            'conditions:
                            '   y2 greater than y1 and y3  no condition is true
                            '   y2 greater than y1 but less than y3   seg1pt2 greater than seg2pt1 but less than seg2pt2;
                            '           Condition1(x2<=x1<=x3) or Condition2(x3<=x1<=x2)  condition1 and 2 false; 2 condition3(y1>y3 and y3>y2);
                            '                           condition4(y3>y1 and y1>y2);condition3 or condition4 true 
                            '           seg1 condition1 and condition2 is false
                            '           seg2 condition3 of true if seg1start>(.)y=seg2endpy
                            '           seg2 condition4 is true if seg1end<=(.)y<seg2endpy
                            '   y2 less than y1 but greater than y3   seg1pt2 less than seg2pt1 but gr8t8er than seg2pt2
                            '           seg1 condition1 and condition2 is false
                            '           seg2 condition3 of true if seg1start>(.)y=seg2startpy
                            '           seg2 condition4 is true if seg1end<=(.)y<segstarttpy
                            '   y2 < y1 and y3  no condition true
                            If IsPointOnLine(CType(dlolayerseg, WeltaRia.LineSegment), cncseg.GetStartPoint) Then
                                segPoints.Add(cncseg.GetStartPoint)
                            End If
                            If IsPointOnLine(CType(dlolayerseg, WeltaRia.LineSegment), cncseg.GetEndPoint) Then
                                segPoints.Add(cncseg.GetEndPoint)
                            End If
                        Next

                        Dim sListA As New List(Of System.Drawing.PointF)
                        enumargs = SegmentCompare.SortDirection.LeftToRightBottomToTop
                        If dlolayerseg.GetStartPoint.X > dlolayerseg.GetEndPoint.X Then
                            enumargs = SegmentCompare.SortDirection.RightToLeftBottomToTop
                        End If

                        If dlolayerseg.GetStartPoint.Y > dlolayerseg.GetEndPoint.Y Then
                            ' Adding 1 selects the next SortDirection member when the edge runs
                            ' downward, so this depends on the enum's member order.
                            enumargs = CType(enumargs + 1, SegmentCompare.SortDirection)
                        End If
                        For Each inssegpt In segPoints
                            ' Moves each point onto the DLO line so the pieces join exactly. These
                            ' points already passed IsPointOnLine, so the shift is small.
                            sListA.Add(GetClosestPointOnLine(CType(dlolayerseg, WeltaRia.LineSegment), inssegpt))
                        Next
                        segPoints = sListA
                        segPoints.Sort(New SegmentCompare(enumargs))
                        WriteServerLog("BordersegsCount = " & segPoints.Count, False)

                        Startpt = dlolayerseg.GetStartPoint
                        ' Cuts the edge into consecutive pieces between the sorted points. With no
                        ' points the result is one piece equal to the whole edge. A point found
                        ' twice, or one at an edge end, gives a zero-length piece, since nothing
                        ' here drops repeats.
                        For Each inssegpt In segPoints
                            Endpt = inssegpt
                            aLine = New WeltaRia.LineSegment(Startpt.X, Startpt.Y, Endpt.X, Endpt.Y)
                            SplitDLOSegmentslist.Add(aLine)
                            Startpt = inssegpt
                        Next
                        Endpt = dlolayerseg.GetEndPoint
                        aLine = New WeltaRia.LineSegment(Startpt.X, Startpt.Y, Endpt.X, Endpt.Y)
                        SplitDLOSegmentslist.Add(aLine)

                    Case WeltaRia.SegmentTypes.Radius
                        RadSeg = CType(dlolayerseg, WeltaRia.RadiusSegment)
                        For Each cncseg In CNCSegments
                            Select Case cncseg.SegmentType
                                Case WeltaRia.SegmentTypes.Line
                                    If IsPointOnRadius(cncseg.GetStartPoint, CType(dlolayerseg, WeltaRia.RadiusSegment)) Then
                                        segPoints.Add(cncseg.GetStartPoint)
                                    End If
                                    If IsPointOnRadius(cncseg.GetEndPoint, CType(dlolayerseg, WeltaRia.RadiusSegment)) Then
                                        segPoints.Add(cncseg.GetEndPoint)
                                    End If
                                Case WeltaRia.SegmentTypes.Radius
                                    If IsPointOnRadius(cncseg.GetStartPoint, CType(dlolayerseg, WeltaRia.RadiusSegment)) Then
                                        segPoints.Add(cncseg.GetStartPoint)
                                    End If
                                    If IsPointOnRadius(cncseg.GetEndPoint, CType(dlolayerseg, WeltaRia.RadiusSegment)) Then
                                        segPoints.Add(cncseg.GetEndPoint)
                                    End If
                            End Select
                        Next

                        enumargs = SegmentCompare.SortDirection.RadiusClockwise
                        ' Points are ordered clockwise about the arc center between the arc's
                        ' ends, so each piece starts where the previous one ended.
                        segPoints.Sort(New SegmentCompare(enumargs, New System.Drawing.PointF(RadSeg.CenterX, RadSeg.CenterY), RadSeg.GetStartPoint, RadSeg.GetEndPoint))
                        Dim degAVertex As Single
                        Startpt = dlolayerseg.GetStartPoint
                        For Each inssegpt In segPoints
                            pntA = inssegpt
                            degAtoLine1Start = GetAngle(RadSeg.CenterX, RadSeg.CenterY, Startpt.X, Startpt.Y)
                            degAVertex = GetAngle(RadSeg.CenterX, RadSeg.CenterY, pntA.X, pntA.Y) - degAtoLine1Start
                            ' The sweep takes the sign of the DLO arc's own sweep, wrapping by a full
                            ' turn when needed. Example: on a clockwise arc, start 1.0 and point at 5.5
                            ' give 4.5, which becomes 4.5 - 2*PI = -1.78. A point that IsPointOnRadius
                            ' took within its 0.00001 tolerance past an end keeps its tiny sweep.
                            If RadSeg.EndAngle > 0 And degAVertex < -0.00001 Then
                                degAVertex = degAVertex + 2 * PI
                            ElseIf RadSeg.EndAngle <= 0 And degAVertex > 0.00001 Then
                                degAVertex = degAVertex - 2 * PI
                            End If
                            ' The fifth argument is the sweep from the start angle, not an end
                            ' angle, matching how IsPointOnArc adds EndAngle to StartAngle.
                            aRadSeg = New WeltaRia.RadiusSegment(RadSeg.Radius, RadSeg.CenterX, RadSeg.CenterY, degAtoLine1Start, degAVertex)
                            SplitDLOSegmentslist.Add(aRadSeg)
                            Startpt = inssegpt
                        Next
                        'need the last piece of the DLO segment that was split
                        pntA = dlolayerseg.GetEndPoint
                        degAtoLine1Start = GetAngle(RadSeg.CenterX, RadSeg.CenterY, Startpt.X, Startpt.Y)
                        degAtoLine1End = GetAngle(RadSeg.CenterX, RadSeg.CenterY, pntA.X, pntA.Y)
                        'within half a degree of 360
                        If degAtoLine1End > 6.274458660919615 Then
                            degAtoLine1End = 0
                        End If
                        ' The final piece gets the same wrap rule as the pieces in the loop above.
                        degAVertex = degAtoLine1End - degAtoLine1Start
                        If RadSeg.EndAngle > 0 And degAVertex < -0.00001 Then
                            degAVertex = degAVertex + 2 * PI
                        ElseIf RadSeg.EndAngle <= 0 And degAVertex > 0.00001 Then
                            degAVertex = degAVertex - 2 * PI
                        End If
                        aRadSeg = New WeltaRia.RadiusSegment(RadSeg.Radius, RadSeg.CenterX, RadSeg.CenterY, degAtoLine1Start, degAVertex)
                        SplitDLOSegmentslist.Add(aRadSeg)
                        'some arcs perform as circles, and these 'arcs' wind up with a value of 0, not 360.
                        '   this causes the list of points to not be sortable, maybe cause of other errors
                End Select

                WriteServerLog("SegSplitDLOSegsCount=" & SplitDLOSegmentslist.Count, False)
                AllSplitDLOSegments.AddRange(SplitDLOSegmentslist)
            Next
            ' Replaces SplitDLOSegments wholesale. Pieces keep the order of AllDLOSegments, then
            ' the order along each edge.
            SplitDLOSegments = AllSplitDLOSegments
            WriteServerLog("AllSplitDLOSegsCount=" & SplitDLOSegments.Count, False)
        End Sub

        ''' <summary>
        ''' Keeps the point's distance from the start and lays it along the line's direction, rather
        ''' than projecting it. Example: on line (0,0)-(10,0), point (3,0.01) becomes about
        ''' (3.0000167,0). A point behind the start would land in front of it at the same distance.
        ''' </summary>
        Private Function GetClosestPointOnLine(ByVal oLine As WeltaRia.LineSegment, ByVal oP As System.Drawing.PointF) As System.Drawing.PointF
            'find the distance from the segment startpoint to the point and
            'create a new point at that distance along the line
            Dim distfromStartPtToP As Double
            Dim RadangleOfLine As Double
            distfromStartPtToP = Math.Sqrt((Math.Pow(oLine.StartX - oP.X, 2) + Math.Pow(oLine.StartY - oP.Y, 2)))
            RadangleOfLine = GetAngle(oLine)
            oP.X = CSng(oLine.StartX + distfromStartPtToP * Cos(RadangleOfLine))
            oP.Y = CSng(oLine.StartY + distfromStartPtToP * Sin(RadangleOfLine))
            Return oP
        End Function


        ''' <summary>
        ''' Two groups sharing any CNC or DLO segment are merged unless TrimTDL reports that a part
        ''' was trimmed. A group emptied this way is moved from TDLLites to DuplicateTDLLites.
        ''' </summary>
        Private Sub RemoveDuplicates()
            'inefficient but thorough method is to take all cnc and dlo segments for each tdl and compare to each other tdl CNC and DLO segments
            'if there is a match, incorporate all of the other tdl's CNC and DLO segments into the original
            'until all tdl's are checked
            'then check to see which tdl's have no segments, collect these as duplicates
            'if it is a true duplicate won't the original tdl test positive for itself vs its duplicate?  Yes, need the dupe test to verify
            '   all segments are in the original

            'forget the new tdllite, just trim the smaller tdllite against the larger tdllite and if it (tdllite) gets trimmed to having no segments
            '   then it is to be sent to DuplicateTDLLite list

            Dim foundmatch As Boolean
            Dim currentTDLCNCDLOSegs As WeltaRia.SegmentList
            Dim comparetoTDLCNCDLOSegs As WeltaRia.SegmentList
            Dim TDLLtoCompareWith As TDLLite
            Dim TDLL As TDLLite
            For Each TDLL In TDLLites
                ' Snapshot taken once per outer group, so segments absorbed while comparing are
                ' not used to find matches with later groups in the inner loop.
                currentTDLCNCDLOSegs = New WeltaRia.SegmentList
                currentTDLCNCDLOSegs.AddRange(TDLL.CNCSegments)
                currentTDLCNCDLOSegs.AddRange(TDLL.DLOSegments)
                ' The group met first as TDLL absorbs the other, so list order decides which one
                ' survives.
                For Each TDLLtoCompareWith In TDLLites
                    If TDLLtoCompareWith IsNot TDLL Then
                        foundmatch = False
                        'this tdllite is to be added to the current tdllite TDLL
                        comparetoTDLCNCDLOSegs = New WeltaRia.SegmentList
                        comparetoTDLCNCDLOSegs.AddRange(TDLLtoCompareWith.CNCSegments)
                        comparetoTDLCNCDLOSegs.AddRange(TDLLtoCompareWith.DLOSegments)
                        For Each iseg As WeltaRia.ISegment In currentTDLCNCDLOSegs
                            ' The match uses SegmentList.Contains, so what counts as the same
                            ' segment is that list's equality.
                            If comparetoTDLCNCDLOSegs.Contains(iseg) Then
                                foundmatch = True
                                Exit For
                            End If
                        Next
                        If foundmatch Then
                            TDLL.addSegments(TDLLtoCompareWith.CNCSegments, TDLL.TestCNCSegments)
                            TDLL.addSegments(TDLLtoCompareWith.DLOSegments, TDLL.TestDLOSegments)
                            'so let's trim off the larger one
                            'if TRUE is returned, this means that a part of the testCNCSegments tdllitetotrim was outside the larger tdl and has been trimmed
                            If Not TrimTDL(TDLL, True) Then
                                'false is returned if the tdllitetotrim is not outside the larger tdllite in which case the tdllitetotrim will be deleted
                                TDLL.AddCNCSegments(TDLLtoCompareWith.CNCSegments)
                                TDLL.AddDLOSegments(TDLLtoCompareWith.DLOSegments)
                                ' Clearing empties the other group in place; it stays in TDLLites
                                ' until the sweep below. When it later comes up as the outer
                                ' group, it has no segments to match.
                                TDLLtoCompareWith.CNCSegments.Clear()
                                TDLLtoCompareWith.DLOSegments.Clear()
                            End If
                        End If
                    End If
                Next
            Next
            Dim tdllstoRemove As New List(Of TDLLite)
            'now remember that if trimtdl returned TRUE then the tdllitetotrim as just trimmed above, may now have no segments
            For Each aTDLL As TDLLite In TDLLites
                ' Only groups with both lists empty count as duplicates; a group with only CNC or
                ' only DLO segments stays.
                If aTDLL.DLOSegments.Count = 0 AndAlso aTDLL.CNCSegments.Count = 0 Then
                    tdllstoRemove.Add(aTDLL)
                End If
            Next
            'we can't remove tdllites from tdllites in the enumeration (check tdllstoremove above) so remove them here
            DuplicateTDLLites = New List(Of TDLLite)
            For Each aTDLL As TDLLite In tdllstoRemove
                DuplicateTDLLites.Add(aTDLL)
                Me.TDLLites.Remove(aTDLL)
            Next

        End Sub

        ''' <summary>
        ''' Forwards to the PointF overload further down, which uses the angle and bounding-box
        ''' test, not to the Point overload that follows.
        ''' </summary>
        Private Function IsPointOnLine(ByVal LineSeg As WeltaRia.LineSegment, ByVal oPoint As System.Drawing.PointF) As Boolean


            Return IsPointOnLine(oPoint, LineSeg)

        End Function
        ''' <summary>
        ''' Tests perpendicular distance, direction from the start, and distance from the start.
        ''' Example: on line (0,0)-(10,0), (4,0.00005) is on it. (-4,0) has distance 0 but points
        ''' the other way and is 4 from the start, so it is not.
        ''' </summary>
        Private Function IsPointOnLine(ByVal LineSeg As WeltaRia.LineSegment, ByVal oPoint As WeltaRia.Point) As Boolean
            Dim bRetVal As Boolean, dDistFromP As Double
            bRetVal = False
            Dim tolerance As Double = 0.0001  'will always intersect if tolerance is 0.01 or greater, intersection is only at points
            ' Near-vertical lines use X distance instead of the slope form, which would divide by
            ' almost zero.
            If Math.Abs(LineSeg.EndX - LineSeg.StartX) < tolerance Then
                dDistFromP = Math.Abs(LineSeg.EndX - oPoint.X)
            Else
                Dim slope As Double, yInter As Double
                slope = (LineSeg.EndY - LineSeg.StartY) / (LineSeg.EndX - LineSeg.StartX)
                yInter = (LineSeg.EndX * LineSeg.StartY - LineSeg.StartX * LineSeg.EndY) / (LineSeg.EndX - LineSeg.StartX)
                dDistFromP = Math.Abs(oPoint.Y - (slope * oPoint.X) - yInter) / Math.Sqrt(slope ^ 2 + 1)
            End If
            If dDistFromP < tolerance Then
                If Math.Abs(GetAngle(LineSeg) - GetAngle(LineSeg.StartX, LineSeg.StartY, oPoint.X, oPoint.Y)) < tolerance Then
                    Dim dDist As Double
                    dDist = Math.Sqrt(Math.Pow((LineSeg.StartX) - Math.Round(Math.Round(LineSeg.EndX, 6), 5), 2) + Math.Pow((LineSeg.StartY) - Math.Round(Math.Round(LineSeg.EndY, 6), 5), 2))

                    Dim dDistfromStart As Double = Math.Sqrt(Math.Pow(LineSeg.StartX - oPoint.X, 2) + Math.Pow(LineSeg.StartY - oPoint.Y, 2))
                    If dDistfromStart > -tolerance Then
                        ' Distances are rounded to 5 decimals before comparing, so float noise
                        ' does not reject a point at the far end.
                        If Math.Round(Math.Round(dDistfromStart, 6), 5) <= Math.Round(Math.Round(dDist, 6), 5) + tolerance Then
                            bRetVal = True
                        End If
                    End If
                Else
                    ' At the start point the direction is undefined, so only closeness to the
                    ' start is accepted.
                    Dim dDist As Double = Math.Sqrt(Math.Pow(LineSeg.StartX - oPoint.X, 2) + Math.Pow(LineSeg.StartY - oPoint.Y, 2))
                    If dDist <= tolerance Then
                        bRetVal = True
                    End If
                End If
            End If
            Return bRetVal

        End Function
        Private Function IsPointOnLine(ByVal pnt As System.Drawing.PointF, ByVal oLS As WeltaRia.LineSegment) As Boolean
            'ex. use in IsPointOnLine for bars to try to verify
            'a line segments connectivity before exporting dwg for viewing in dwgbldr

            'seg1 equation of a line between 2 end points x1,y1 and x2,y2
            'y= y2-y1/x2-x1 * (x - x1) + y1
            'y = m(x - x1) + y1
            'y-y1=mx-mx1
            'mx+b = mx - mx1 + y1
            'mx+b = mx - C where C could be > 0 or < 0 depending on the origin of the coordinates
            'so what is -C where C = - mx1 + y1     b = -C
            'b = mx1 - y1
            'second way, just point slope?
            'y-y0 = m(x-x0); C = x0,y0 is the point; y-y1=m(x-x1)

            'if the point is near enough, return true(the point isn't exact; might be off by .0001 inches)
            'slope of line connecting point and start or end of line should equal the slope of the line
            '   as measured from the end of the line
            'ex. pt = (5,5);line sp = (0,0);line ep = (3,2)
            'slope of pt to sp = (5-0)/(5-0) = 1
            'slope of sp to ep = (2-0)/(3-0) = .67...not the same = 1, so point(5,5) can not be one this line segment found from (0,0) to (3,2)

            Dim dLineEnd_X As Single
            Dim dLineEnd_Y As Single
            Dim slopefromEndtoPtY As Single
            Dim slopefromEndtoPtX As Single
            Dim dist_ptX_to_LineX As Single
            Dim dist_ptY_to_LineY As Single
            Dim min_X_of_Line As Single
            Dim max_X_of_Line As Single
            Dim min_Y_of_Line As Single
            Dim max_Y_of_Line As Single
            Dim tol_slope As Single = 0.0001
            Dim tol_dist As Single = 0.002
            Dim bIsOnLine As Boolean = False
            Dim LStpttoEndpt As WeltaRia.LineSegment
            Dim lineSeg_Slope As Single
            Dim pnt_to_LineEndSlope As Single

            LStpttoEndpt = New WeltaRia.LineSegment(oLS.StartX, oLS.StartY, pnt.X, pnt.Y)
            lineSeg_Slope = oLS.CalculateSlope
            pnt_to_LineEndSlope = LStpttoEndpt.CalculateSlope
            Dim StAngofoLS As Single = GetAnAngle(New System.Drawing.PointF(oLS.StartX, oLS.StartY), New System.Drawing.PointF(oLS.EndX, oLS.EndY))
            Dim StAngofLStoPtline As Single = GetAnAngle(New System.Drawing.PointF(LStpttoEndpt.StartX, LStpttoEndpt.StartY), New System.Drawing.PointF(LStpttoEndpt.EndX, LStpttoEndpt.EndY))
            dist_ptX_to_LineX = oLS.StartX - oLS.EndX
            dist_ptY_to_LineY = oLS.StartY - oLS.EndY
            dLineEnd_X = oLS.StartX - pnt.X
            dLineEnd_Y = oLS.StartY - pnt.Y
            slopefromEndtoPtX = oLS.EndX - pnt.X
            slopefromEndtoPtY = oLS.EndY - pnt.Y

            ' Compares the edge direction with the start-to-point direction as a fraction of a
            ' full turn; 0.0001 of a turn is about 0.00063 rad. The near-1 test covers one angle
            ' near 0 and the other near a full turn.
            If Abs(1 - Abs((StAngofoLS - StAngofLStoPtline) / (2 * PI))) < tol_slope Or _
                Abs((StAngofoLS - StAngofLStoPtline) / (2 * PI)) < tol_slope Then
                min_X_of_Line = oLS.StartX
                max_X_of_Line = oLS.EndX
                If oLS.StartX > oLS.EndX Then
                    min_X_of_Line = oLS.EndX
                    max_X_of_Line = oLS.StartX
                End If
                min_Y_of_Line = oLS.StartY
                max_Y_of_Line = oLS.EndY
                If oLS.StartY > oLS.EndY Then
                    min_Y_of_Line = oLS.EndY
                    max_Y_of_Line = oLS.StartY
                End If

                ' Being collinear is not enough: the point must also sit inside the segment's
                ' bounding box grown by 0.002.
                If min_X_of_Line - tol_dist < pnt.X And max_X_of_Line + tol_dist > pnt.X Then
                    If min_Y_of_Line - tol_dist < pnt.Y And max_Y_of_Line + tol_dist > pnt.Y Then
                        bIsOnLine = True
                    End If
                End If

            Else
                ' A point at the start makes a zero-length helper line with a meaningless angle,
                ' so the ends are matched here within 1/64 instead.
                If ComparePointF(pnt, New System.Drawing.PointF(oLS.StartX, oLS.StartY)) = 0 Or _
                    ComparePointF(pnt, New System.Drawing.PointF(oLS.EndX, oLS.EndY)) = 0 Then
                    bIsOnLine = True
                End If
            End If
            Return bIsOnLine

        End Function
        ''' <summary>
        ''' 0 means X and Y each differ by no more than 1/64, the value tol1_32 holds. Otherwise 1
        ''' means X differs beyond that and -1 means only Y does. The sign tells which axis differs,
        ''' not which point is larger, and only the 0 result is tested here. Example: (0,0) vs
        ''' (0.01,0.01) gives 0; (0,0) vs (0,0.1) gives -1.
        ''' </summary>
        Private Function ComparePointF(ByVal point1 As System.Drawing.PointF, ByVal point2 As System.Drawing.PointF) As Integer
            'this is to compare 2 points and if you consider 1/64 of an inch length of a single line segment a
            '   significant resolution, then 0 should be returned
            '                                -1 should be returned
            '                                 1 should be returned
            Dim retVal As Integer = 0
            Dim tol1_32 As Single
            tol1_32 = 1 / 64
            Dim deltax As Single = Abs(point1.X - point2.X)
            Dim deltay As Single = Abs(point1.Y - point2.Y)
            If deltax <= tol1_32 And deltay <= tol1_32 Then
                retVal = 0
            ElseIf deltax > tol1_32 Then 'x is more significant, compare it 1st
                retVal = 1
            Else
                retVal = -1
            End If
            Return retVal
        End Function
        ''' <summary>
        ''' The point must be within 0.001 of the radius. Its angle from the center must also fall
        ''' inside the arc, widened by RadTol on each side.
        ''' </summary>
        Private Function IsPointOnRadius(ByVal pnt As System.Drawing.PointF, ByVal oRS1 As WeltaRia.RadiusSegment) As Boolean
            'given a radius segment RS, see if the point is on it

            'radius segment has these definative points...start,end point, center point, angle start, angle end, radius
            'if you know the center point of the radius, get the angle of the start,the angle of the end
            '       then get the angle of a line from the radius center point to the start angle or end angle point, if
            '       that angle falls between the angle start and angle end for the radius, then the end angles are real.
            'You cannot use the above to find the angle intersections because tangential points are common, lines tangential to arcs

            'therefore, get the center of the radius and get an angle from that to the point in question,
            'if the radius to the point is = to the radius then the point is on the radius, if the angle is too, and
            '   the angle is between the start and end angle then the point is on the arc.  
            'remember the arc can go clockwise or counterclockwise, so while that is happening
            '   if wise = counter, check to see if the angle is between the start and end 
            '   if wise is negative or clockwise, check if the angle is between end and start

            Dim angRS As Single = GetAnAngle(New System.Drawing.PointF(oRS1.CenterX, oRS1.CenterY), pnt)
            Dim EndplusStart As Single = oRS1.EndAngle + oRS1.StartAngle
            Dim RadTol As Single = m_ArcTol
            Dim bPOnRad_as_Dic As New Dictionary(Of Boolean, Boolean)
            Dim bIsOnRadius As Boolean
            ' Both passes always run, so the value returned comes from the wider second-pass
            ' tolerance. The first pass, at m_ArcTol, only feeds the consistency check after the
            ' loop.
            For y As Integer = 0 To 1 'try forever for points within .001 regardless and if not found try again with increased tolerance
                bIsOnRadius = True
                If y = 1 Then
                    'this fudge should resolve the issue for drawing 98
                    'we were missing intersecting the arc by  .0022 and should have been less than .0021816615
                    RadTol = 0.0021816615 'increase the tolerance for previosly failed rad intersecting test
                End If
                Dim testangRS As Single = 0
                Dim disttocenter As Single = Sqrt((pnt.X - oRS1.CenterX) ^ 2 + (pnt.Y - oRS1.CenterY) ^ 2)
                ' The radial tolerance stays 0.001 in both passes; only the angular one widens.
                If Abs(disttocenter - oRS1.Radius) <= 0.001 Then
                    ' The angle is also tried a full turn lower and higher, so arcs crossing 0
                    ' still match. The first version found inside the arc wins.
                    For x As Integer = 0 To 2
                        If x = 0 Then
                            testangRS = angRS
                        End If
                        If x = 1 Then
                            testangRS = angRS - 2 * PI 'twopi
                        End If
                        If x = 2 Then
                            testangRS = angRS + 2 * PI 'twopi
                        End If

                        bIsOnRadius = True
                        ' EndAngle is read as a signed sweep: positive is counterclockwise, and
                        ' zero or negative is treated as clockwise.
                        If oRS1.EndAngle > 0 Then 'counterclockwise
                            If EndplusStart < oRS1.StartAngle Then 'this means that the angle of the arc could be from 5.XX rads to 1.XX rads clockwise
                                If (testangRS - RadTol) > EndplusStart And (testangRS + RadTol) < oRS1.StartAngle Then
                                    bIsOnRadius = False
                                End If
                            Else
                                If (testangRS + RadTol) < oRS1.StartAngle Or (testangRS - RadTol) > EndplusStart Then
                                    bIsOnRadius = False
                                End If
                            End If
                        Else 'clockwise
                            If EndplusStart < oRS1.StartAngle Then 'this means that the angle of the arc could be from 2.XX rads to 1.XX rads counter clockwise
                                If (testangRS + RadTol) < EndplusStart Or (testangRS) - RadTol > oRS1.StartAngle Then
                                    bIsOnRadius = False
                                End If
                            End If

                        End If
                        If bIsOnRadius Then
                            Exit For
                        End If
                    Next
                Else
                    bIsOnRadius = False
                End If
                ' Keyed by outcome, so two keys means the two passes disagreed.
                bPOnRad_as_Dic(bIsOnRadius) = True
            Next
            If bPOnRad_as_Dic.Count > 1 Then
                WriteServerLog("Ooops, tolerance was changed and produced differing results", True)
            End If
            Return bIsOnRadius
        End Function
        ''' <summary>
        ''' Direction from startpt to endpt in radians. It is 0 along +X, grows counterclockwise
        ''' with Y up, and stays below a full turn.
        ''' </summary>
        Private Function GetAnAngle(ByVal startpt As System.Drawing.PointF, ByVal endpt As System.Drawing.PointF) As Single
            ' twopi holds PI's value, so 2 * twopi below is a full turn.
            Dim twopi As Single = 3.1415927
            Dim retAngle As Single = 0
            ' X values equal to 5 decimals count as vertical, so atan never divides by zero. Equal
            ' points fall to the Else branch and read as 3 * twopi / 2.
            If Math.Round(startpt.X, 5) = Math.Round(endpt.X, 5) Then
                If startpt.Y < endpt.Y Then
                    retAngle = twopi / 2
                Else
                    retAngle = 3 * twopi / 2
                End If
            Else
                retAngle = CSng(Math.Atan(Math.Abs((startpt.Y - endpt.Y) / (startpt.X - endpt.X))))
                If startpt.X < endpt.X Then
                    If startpt.Y >= endpt.Y Then
                        retAngle = 2 * twopi - retAngle
                    End If
                Else
                    If startpt.Y < endpt.Y Then
                        retAngle = twopi - retAngle
                    Else
                        retAngle = twopi + retAngle
                    End If
                End If
            End If

            ' Only a zero atan with start.Y >= end.Y reaches a full turn here. Example: (0,0) to
            ' (1,0) gives 2 * twopi, which is reduced to 0.
            Do While retAngle >= 2 * twopi
                retAngle = retAngle - 2 * twopi
            Loop
            ' An angle just short of a full turn is also reported as 0.
            If retAngle < 2 * PI And retAngle > 6.282748974866587 Then
                retAngle = 0
            End If
            Return retAngle
        End Function
        ''' <summary>
        ''' Forwards to IsPointOnRadius, not to the Point overload below.
        ''' </summary>
        Private Function IsPointOnArc(ByVal RadSeg As WeltaRia.RadiusSegment, ByVal oPoint As System.Drawing.PointF) As Boolean


            Return IsPointOnRadius(oPoint, RadSeg)

        End Function
        Private Function IsPointOnArc(ByVal RadSeg As WeltaRia.RadiusSegment, ByVal oPoint As WeltaRia.Point) As Boolean
            Dim bRetVal As Boolean, dDistFromC As Double
            bRetVal = False
            Dim tolerance As Double = 0.0001 'changed from .01 to .0001(.0001 is .000000347" - means we'll find a point on the arc
            dDistFromC = Math.Sqrt((RadSeg.CenterX - oPoint.X) ^ 2 + (RadSeg.CenterY - oPoint.Y) ^ 2)
            ' The radius match uses the same rounding to 5 decimals as the angle checks.
            If Math.Abs(Math.Round(Math.Round(dDistFromC, 6), 5) - Math.Round(Math.Round(RadSeg.Radius, 6), 5)) <= tolerance Then
                Dim angToPt As Double, startAng As Double, endAng As Double
                angToPt = GetAngle(RadSeg.CenterX, RadSeg.CenterY, oPoint.X, oPoint.Y)
                startAng = RadSeg.StartAngle
                endAng = RadSeg.EndAngle
                ' A negative sweep is turned into the same range run counterclockwise. Example:
                ' start 2.0 with sweep -0.5 becomes start 1.5 with sweep 0.5, covering 1.5 to 2.0.
                If endAng < 0 Then
                    startAng += endAng
                    endAng = Math.Abs(endAng)
                End If
                If Math.Round(Math.Round(angToPt, 6), 5) >= Math.Round(Math.Round(startAng, 6), 5) - tolerance Then
                    If Math.Round(Math.Round(angToPt, 6), 5) <= Math.Round(Math.Round(startAng + endAng, 6), 5) + tolerance Then
                        bRetVal = True
                    End If
                Else
                    angToPt += 2 * PI
                    If Math.Round(Math.Round(angToPt, 6), 5) >= Math.Round(Math.Round(startAng, 6), 5) - tolerance Then
                        If Math.Round(Math.Round(angToPt, 6), 5) <= Math.Round(Math.Round(startAng + endAng, 6), 5) + tolerance Then
                            bRetVal = True
                        End If
                    End If
                End If

            End If
            Return bRetVal

        End Function
        Private Function GetAngle(ByVal oLine As WeltaRia.LineSegment) As Double
            Dim retAngle As Double
            retAngle = GetAngle(oLine.StartX, oLine.StartY, oLine.EndX, oLine.EndY)
            Return retAngle
        End Function
        Private Function GetAngle(ByVal oGB As WeltaRia.GrilleBar) As Double
            Dim retAngle As Double
            retAngle = GetAngle(oGB.DrawStartX, oGB.DrawStartY, oGB.DrawEndX, oGB.DrawEndY)
            Return retAngle
        End Function
#End Region

    End Class
#End Region
End Class
