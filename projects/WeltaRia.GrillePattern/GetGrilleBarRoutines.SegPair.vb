' Rebuilds pieces of line and arc segments between two points, and orders a pair of intersection
' results. AddSegment trims a source segment to a start/end pair, fills in a missing endpoint from
' the source segment's own ends, and appends the new piece to a SegmentList under the source
' Index. FindMinimumIndex reorders an above/below pair in place so the below side holds the
' smaller intersection index. SegPair groups one segment with three point pairs.
Imports System.Drawing
Imports TormeVex
Imports WeltaRia.Common

Partial Public Class GetGrilleBarRoutines
#Region " Private Methods "

    Private Class SegPair
        Public segment As ISegment
        Public p1a As PointF
        Public p2a As PointF
        Public p1b As PointF
        Public p2b As PointF
        Public p1c As PointF
        Public p2c As PointF
    End Class

    ''' <summary>
    ''' An empty PointF (X and Y both zero) marks a missing endpoint, so a real point at the origin
    ''' is also treated as missing. Pieces shorter than 0.001 are dropped, including the case where
    ''' both points are empty.
    ''' </summary>
    Private Shared Sub AddSegment(ByVal alSegments As SegmentList, ByVal segment As ISegment, ByVal start As PointF, ByVal [end] As PointF)
        If TormeVex.Geometry.Distance(start, [end]) <= 0.001F Then
            Return
        End If
        Select Case segment.SegmentType
            Case SegmentTypes.LineSegment
                ' A missing end becomes the source line's endpoint nearer to start. For example,
                ' start (3,0) on a line from (2,0) to (10,0) gives d1=1 and d2=7, so end becomes
                ' (2,0).
                If [end].IsEmpty Then
                    Dim seg As LineSegment = DirectCast(segment, LineSegment)
                    Dim d1 As Double = Math.Sqrt((seg.StartX - start.X) ^ 2 + (seg.StartY - start.Y) ^ 2)
                    Dim d2 As Double = Math.Sqrt((seg.EndX - start.X) ^ 2 + (seg.EndY - start.Y) ^ 2)
                    If d1 < d2 Then
                        [end].X = seg.StartX
                        [end].Y = seg.StartY
                    Else
                        [end].X = seg.EndX
                        [end].Y = seg.EndY
                    End If
                End If
                ' A missing start is chosen the same way, measured from end; on a tie the line's
                ' end point wins.
                If start.IsEmpty Then
                    Dim seg As LineSegment = DirectCast(segment, LineSegment)
                    Dim d1 As Double = Math.Sqrt((seg.StartX - [end].X) ^ 2 + (seg.StartY - [end].Y) ^ 2)
                    Dim d2 As Double = Math.Sqrt((seg.EndX - [end].X) ^ 2 + (seg.EndY - [end].Y) ^ 2)
                    If d1 < d2 Then
                        start.X = seg.StartX
                        start.Y = seg.StartY
                    Else
                        start.X = seg.EndX
                        start.Y = seg.EndY
                    End If
                End If
                Dim newSegment As New LineSegment(start.X, start.Y, [end].X, [end].Y)
                newSegment.Index = segment.Index
                alSegments.AddLineSegment(newSegment)
            Case SegmentTypes.RadiusSegment
                Dim seg As RadiusSegment = DirectCast(segment, RadiusSegment)
                Dim startAngle As Single = 0
                Dim sweepAngle1 As Single = 0
                Dim sweepAngle2 As Single = 0
                ' For arcs, nearness is the absolute sweep. The sweep from the arc start to the
                ' known point is compared with the sweep from that point to the arc end, and the
                ' missing end takes the arc endpoint on the shorter side.
                If [end].IsEmpty Then
                    Dim arcCenter As New PointF(seg.CenterX, seg.CenterY)
                    Geometry.GetStartAndSweepAngle(startAngle, sweepAngle1, arcCenter, seg.GetStartPoint(), start)
                    arcCenter = New PointF(seg.CenterX, seg.CenterY)
                    Geometry.GetStartAndSweepAngle(startAngle, sweepAngle2, arcCenter, start, seg.GetEndPoint())
                    If Math.Abs(sweepAngle1) < Math.Abs(sweepAngle2) Then
                        [end] = seg.GetStartPoint()
                    Else
                        [end] = seg.GetEndPoint()
                    End If
                End If
                If start.IsEmpty Then
                    Dim arcCenter As New PointF(seg.CenterX, seg.CenterY)
                    Geometry.GetStartAndSweepAngle(startAngle, sweepAngle1, arcCenter, seg.GetStartPoint(), [end])
                    arcCenter = New PointF(seg.CenterX, seg.CenterY)
                    Geometry.GetStartAndSweepAngle(startAngle, sweepAngle2, arcCenter, [end], seg.GetEndPoint())
                    If Math.Abs(sweepAngle1) < Math.Abs(sweepAngle2) Then
                        start = seg.GetStartPoint()
                    Else
                        start = seg.GetEndPoint()
                    End If
                End If
                Dim arcCenter2 As New PointF(seg.CenterX, seg.CenterY)
                ' The start angle and sweep between the two filled-in points define the new arc on
                ' the same centre and radius; sweepAngle1 is reused to hold that sweep.
                Geometry.GetStartAndSweepAngle(startAngle, sweepAngle1, arcCenter2, start, [end])
                seg = New RadiusSegment(seg.Radius, seg.CenterX, seg.CenterY, startAngle, sweepAngle1)
                ' Copying Index ties the new piece back to its source segment.
                seg.Index = segment.Index
                alSegments.AddRadiusSegment(seg)
        End Select
    End Sub

    ''' <summary>
    ''' Swaps the above and below triples (segment, point, index) together so that afterwards
    ''' intersectionBelow is not greater than intersectionAbove. For example, above 2 and below 7
    ''' become above 7 and below 2. Equal indices or a Nothing segment leave everything unchanged.
    ''' </summary>
    Private Shared Sub FindMinimumIndex(ByRef above As ISegment, ByRef aboveIntersect As PointF, _
            ByRef intersectionAbove As Integer, ByRef below As ISegment, ByRef belowIntersect As PointF, ByRef intersectionBelow As Integer)
        If above Is Nothing OrElse below Is Nothing Then
            Return
        End If
        If intersectionBelow > intersectionAbove Then
            Dim tempIntersection As Integer = intersectionBelow
            intersectionBelow = intersectionAbove
            intersectionAbove = tempIntersection
            ' The point and segment are swapped along with the index so each triple stays matched.
            Dim tempPoint As PointF = belowIntersect
            belowIntersect = aboveIntersect
            aboveIntersect = tempPoint
            Dim tempSegment As ISegment = below
            below = above
            above = tempSegment
        End If
    End Sub

#End Region
End Class
