' Trims and re-shapes the segments of an offset contour. RemoveMullSegment drops or splits the
' first line segment that runs along a mull edge, at a distance of the mull's width or height.
' ApplyOffset merges collinear diagonal lines and offsets every line and arc by its OffSet. It
' then removes short horizontal and vertical pieces, lines up or bridges neighbouring parallel
' edges, and folds consecutive vertical or consecutive horizontal lines into one. FindNextSegment
' chains segments by nearest start point, CombineSegments builds a GeneralShapeParametric from the
' segments and combines its components, and SortSegmentClockWise picks one of two clockwise
' sorters. The methods share no fields: all state travels in the lists passed in, and several of
' them change those lists and their items in place.
Imports WeltaRia
Imports ZALDETIA.SharedLibrary
Imports System.Drawing
Imports ZALDETIA.Interface.Interface
Imports ZALDETIA.ServiceInterface.ServiceInterface
Imports TormeVex.CommonLibrary
Imports ZALDETIA.DataAccessInterface.DataAccessInterface

Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

#Region "Remove Mull Inside Segment"
    ''' <summary>
    ''' Works on the caller's list in place. Every branch that changes the list leaves the loop at
    ''' once, so each call removes or splits at most one segment. A split appends its surviving
    ''' pieces to the end of the list rather than at the removed segment's position.
    ''' </summary>
    Private Sub RemoveMullSegment(ByRef sortedSegments As List(Of CompSegmentWithOffset), ByVal mull As Mull, ByVal location As MullLocation)
        ' Absolute slack for the distance test against the mull's width or height, so float
        ' rounding in the offset coordinates still counts as coincident.
        Dim tolerance As Single = 0.00005
        Dim i As Integer
        Dim sx, sy, ex, ey As Single
        Dim s As CompSegmentWithOffset

        ' A mull of NoneType has no edges to cut, and the list is left as it is.
        If mull.MullType = MullTypes.NoneType Then Return
        ' The upper bound is read once; removing inside the loop is only safe because each removal
        ' is followed by Exit For.
        For i = 0 To sortedSegments.Count - 1
            sx = sortedSegments(i).OffsetSegment.StartPoint.X
            sy = sortedSegments(i).OffsetSegment.StartPoint.Y
            ex = sortedSegments(i).OffsetSegment.EndPoint.X
            ey = sortedSegments(i).OffsetSegment.EndPoint.Y


            ' Only straight lines are tested; arcs and any other segment types fall through
            ' untouched.
            Select Case sortedSegments(i).OffsetSegment.Seg.SegmentType
                Case SegmentTypes.LineSegmentType
                    If location = MullLocation.Left Then
                        ' Both ends must lie exactly Width from StartX on either side, so the line
                        ' is vertical at that spacing. Example: StartX 10 and Width 2 match x 12
                        ' or x 8; with StartY 20 and EndY 40, a line from y 5 to y 50 overlaps but
                        ' is not contained, so it is split into 5..20 and 40..50.
                        If (Math.Abs(Math.Abs(sx - mull.StartX) - mull.Width) < tolerance AndAlso _
                                Math.Abs(Math.Abs(ex - mull.StartX) - mull.Width) < tolerance) Then
                            'They are coincidence vertical line 
                            If sy >= mull.StartY AndAlso ey <= mull.EndY Then
                                ' Reached when the upward segment lies entirely within
                                ' StartY..EndY, so none of it survives.
                                sortedSegments.RemoveAt(i)
                                Exit For
                            ElseIf ey > mull.StartY AndAlso sy < mull.EndY Then
                                'Remove old segment
                                s = sortedSegments(i)
                                sortedSegments.Remove(s)
                                ' Keeps the part below the mull only when it is longer than
                                ' CASING_MAX_DISTANCE; shorter stubs are dropped with the
                                ' original.
                                If sy < mull.StartY AndAlso Math.Abs(sy - mull.StartY) > CommonConstants.CASING_MAX_DISTANCE Then
                                    Dim s0 As CompSegmentWithOffset = s.Copy()
                                    s0.OffsetSegment.Seg = New LineSegment(sx, sy, sx, mull.StartY)
                                    s0.OffsetSegment.EndPoint.Y = mull.StartY
                                    s0.OffsetSegment.CompLength = Math.Abs(s0.OffsetSegment.EndPoint.Y - s0.OffsetSegment.StartPoint.Y)
                                    s0.OriginalSegments.Clear()
                                    ' The piece's OriginalSegments is reset to a single copy of
                                    ' the piece, so the removed segment is no longer recorded as
                                    ' its source.
                                    s0.OriginalSegments.Add(s0.Copy())
                                    UpdateCompSegmentProperties(s0, s0.OffsetSegment.Seg)
                                    ' Appended at the end, so the list is no longer in its sorted
                                    ' order after a split.
                                    sortedSegments.Add(s0)
                                End If
                                ' Keeps the part above the mull from EndY up to ey, again only
                                ' when longer than CASING_MAX_DISTANCE.
                                If mull.EndY < ey AndAlso Math.Abs(mull.EndY - ey) > CommonConstants.CASING_MAX_DISTANCE Then
                                    Dim s1 As CompSegmentWithOffset = s.Copy()
                                    s1.OffsetSegment.Seg = New LineSegment(ex, mull.EndY, ex, ey)
                                    s1.OffsetSegment.StartPoint.Y = mull.EndY
                                    s1.OffsetSegment.CompLength = Math.Abs(s1.OffsetSegment.EndPoint.Y - s1.OffsetSegment.StartPoint.Y)
                                    s1.OriginalSegments.Clear()
                                    s1.OriginalSegments.Add(s1.Copy())
                                    UpdateCompSegmentProperties(s1, s1.OffsetSegment.Seg)
                                    sortedSegments.Add(s1)
                                End If
                                Exit For
                            End If
                        End If
                    ElseIf location = MullLocation.Right Then
                        ' Mirror of the Left case, measured from EndX. Here the segment is treated
                        ' as running downward (sy above ey), so the Y tests are reversed.
                        If (Math.Abs(Math.Abs(sx - mull.EndX) - mull.Width) < tolerance AndAlso _
                           Math.Abs(Math.Abs(ex - mull.EndX) - mull.Width) < tolerance) Then
                            'They are coincidence vertical line 
                            If sy <= mull.EndY AndAlso ey >= mull.StartY Then
                                ' For a downward segment, sy <= EndY with ey >= StartY means it
                                ' lies inside StartY..EndY, and it is removed whole.
                                sortedSegments.RemoveAt(i)
                                Exit For
                            ElseIf sy > mull.StartY AndAlso ey < mull.EndY Then
                                'Remove old segment
                                s = sortedSegments(i)
                                ' Reached when the downward segment starts above EndY or ends
                                ' below StartY while still reaching into the mull span.
                                sortedSegments.Remove(s)
                                ' Upper piece from sy down to EndY, kept only when longer than
                                ' CASING_MAX_DISTANCE.
                                If sy > mull.EndY AndAlso Math.Abs(sy - mull.EndY) > CommonConstants.CASING_MAX_DISTANCE Then
                                    Dim s0 As CompSegmentWithOffset = s.Copy()
                                    s0.OffsetSegment.Seg = New LineSegment(sx, sy, sx, mull.EndY)
                                    s0.OffsetSegment.EndPoint.Y = mull.EndY
                                    s0.OffsetSegment.CompLength = Math.Abs(s0.OffsetSegment.EndPoint.Y - s0.OffsetSegment.StartPoint.Y)
                                    s0.OriginalSegments.Clear()
                                    s0.OriginalSegments.Add(s0.Copy())
                                    UpdateCompSegmentProperties(s0, s0.OffsetSegment.Seg)
                                    sortedSegments.Add(s0)
                                End If
                                ' Lower piece from StartY down to ey, kept only when longer than
                                ' CASING_MAX_DISTANCE.
                                If mull.StartY > ey AndAlso Math.Abs(mull.StartY - ey) > CommonConstants.CASING_MAX_DISTANCE Then
                                    Dim s1 As CompSegmentWithOffset = s.Copy()
                                    s1.OffsetSegment.Seg = New LineSegment(ex, mull.StartY, ex, ey)
                                    s1.OffsetSegment.StartPoint.Y = mull.StartY
                                    s1.OffsetSegment.CompLength = Math.Abs(s1.OffsetSegment.EndPoint.Y - s1.OffsetSegment.StartPoint.Y)
                                    s1.OriginalSegments.Clear()
                                    s1.OriginalSegments.Add(s1.Copy())
                                    UpdateCompSegmentProperties(s1, s1.OffsetSegment.Seg)
                                    sortedSegments.Add(s1)
                                End If
                                Exit For
                            End If
                        End If
                    ElseIf location = MullLocation.Top Then
                        ' Horizontal line whose ends lie Height from EndY, above or below it. The
                        ' segment is treated as running rightward, from sx to ex.
                        If (Math.Abs(Math.Abs(sy - mull.EndY) - mull.Height) < tolerance AndAlso _
                           Math.Abs(Math.Abs(ey - mull.EndY) - mull.Height) < tolerance) Then
                            'They are coincidence horizontal line 
                            If sx >= mull.StartX AndAlso ex <= mull.EndX Then
                                ' Whole segment lies within StartX..EndX and is removed.
                                sortedSegments.RemoveAt(i)
                                Exit For
                            ElseIf ex > mull.StartX AndAlso sx < mull.EndX Then
                                s = sortedSegments(i)
                                sortedSegments.Remove(s)
                                ' Left piece from sx to StartX, kept only when longer than
                                ' CASING_MAX_DISTANCE.
                                If sx < mull.StartX AndAlso Math.Abs(sx - mull.StartX) > CommonConstants.CASING_MAX_DISTANCE Then
                                    Dim s0 As CompSegmentWithOffset = s.Copy()
                                    s0.OffsetSegment.Seg = New LineSegment(sx, sy, mull.StartX, ey)
                                    s0.OffsetSegment.EndPoint.X = mull.StartX
                                    s0.OffsetSegment.CompLength = Math.Abs(s0.OffsetSegment.EndPoint.X - s0.OffsetSegment.StartPoint.X)
                                    s0.OriginalSegments.Clear()
                                    s0.OriginalSegments.Add(s0.Copy())
                                    UpdateCompSegmentProperties(s0, s0.OffsetSegment.Seg)
                                    sortedSegments.Add(s0)
                                End If
                                ' Right piece from EndX to ex, kept only when longer than
                                ' CASING_MAX_DISTANCE.
                                If mull.EndX < ex AndAlso Math.Abs(mull.EndX - ex) > CommonConstants.CASING_MAX_DISTANCE Then
                                    Dim s1 As CompSegmentWithOffset = s.Copy()
                                    s1.OffsetSegment.Seg = New LineSegment(mull.EndX, ey, ex, ey)
                                    s1.OffsetSegment.StartPoint.X = mull.EndX
                                    s1.OffsetSegment.CompLength = Math.Abs(s1.OffsetSegment.EndPoint.X - s1.OffsetSegment.StartPoint.X)
                                    s1.OriginalSegments.Clear()
                                    s1.OriginalSegments.Add(s1.Copy())
                                    UpdateCompSegmentProperties(s1, s1.OffsetSegment.Seg)
                                    sortedSegments.Add(s1)
                                End If
                                Exit For
                            End If
                        End If
                    ElseIf location = MullLocation.Bottom Then
                        ' Horizontal line Height from StartY, treated as running leftward (sx to
                        ' the right of ex), so containment reads sx <= EndX with ex >= StartX.
                        If (Math.Abs(Math.Abs(sy - mull.StartY) - mull.Height) < tolerance AndAlso _
                           Math.Abs(Math.Abs(ey - mull.StartY) - mull.Height) < tolerance) Then
                            'They are coincidence horizontal line 
                            If sx <= mull.EndX AndAlso ex >= mull.StartX Then
                                sortedSegments.RemoveAt(i)
                                Exit For
                            ElseIf sx > mull.StartX AndAlso ex < mull.EndX Then
                                s = sortedSegments(i)
                                sortedSegments.Remove(s)
                                ' Trailing piece running from StartX leftward to ex, kept only
                                ' when longer than CASING_MAX_DISTANCE.
                                If ex < mull.StartX AndAlso Math.Abs(ex - mull.StartX) > CommonConstants.CASING_MAX_DISTANCE Then
                                    Dim s0 As CompSegmentWithOffset = s.Copy()
                                    s0.OffsetSegment.Seg = New LineSegment(mull.StartX, ey, ex, ey)
                                    s0.OffsetSegment.StartPoint.X = mull.StartX
                                    s0.OffsetSegment.CompLength = Math.Abs(s0.OffsetSegment.EndPoint.X - s0.OffsetSegment.StartPoint.X)
                                    s0.OriginalSegments.Clear()
                                    s0.OriginalSegments.Add(s0.Copy())
                                    UpdateCompSegmentProperties(s0, s0.OffsetSegment.Seg)
                                    sortedSegments.Add(s0)
                                End If
                                ' Leading piece from sx leftward to EndX, kept only when longer
                                ' than CASING_MAX_DISTANCE.
                                If mull.EndX < sx AndAlso Math.Abs(mull.EndX - sx) > CommonConstants.CASING_MAX_DISTANCE Then
                                    Dim s1 As CompSegmentWithOffset = s.Copy()
                                    s1.OffsetSegment.Seg = New LineSegment(sx, sy, mull.EndX, sy)
                                    s1.OffsetSegment.EndPoint.X = mull.EndX
                                    s1.OffsetSegment.CompLength = Math.Abs(s1.OffsetSegment.EndPoint.X - s1.OffsetSegment.StartPoint.X)
                                    s1.OriginalSegments.Clear()
                                    s1.OriginalSegments.Add(s1.Copy())
                                    UpdateCompSegmentProperties(s1, s1.OffsetSegment.Seg)
                                    sortedSegments.Add(s1)
                                End If
                                Exit For
                            End If
                        End If
                    End If
            End Select
        Next i
    End Sub
#End Region

#Region "Apply Offset"


    ''' <summary>
    ''' Runs in five passes. It merges collinear diagonals in the input list and offsets copies of
    ''' the result. It drops short axis-aligned pieces, snaps or bridges neighbouring parallel
    ''' edges, and folds runs of vertical or horizontal lines together. The input list and its items
    ''' are changed in place: offsets are rewritten and merged segments are removed from it.
    ''' </summary>
    Private Function ApplyOffset(ByVal SegmentWithOffsetList As List(Of CompSegmentWithOffset), Optional ByVal bCalcComplengths As Boolean = True) As List(Of CompSegmentWithOffset)
        Dim offsetSegmentList As New List(Of CompSegmentWithOffset)
        Dim currentSegment As CompSegmentWithOffset
        Dim preSegment As CompSegmentWithOffset
        Dim i As Integer

        ' The For bound is fixed at entry while RemoveAt below shrinks the list, so the guard on
        ' the next line stops the loop once i reaches the new count.
        For i = 0 To SegmentWithOffsetList.Count - 1
            If i = SegmentWithOffsetList.Count Then Exit For
            Dim currentOffsetSegment As CompSegmentWithOffset = SegmentWithOffsetList(i)
            Dim preOffsetSegment As CompSegmentWithOffset
            If i = 0 Then
                ' The contour is closed, so the first segment's predecessor is the last one.
                preOffsetSegment = SegmentWithOffsetList(SegmentWithOffsetList.Count - 1)
            Else
                preOffsetSegment = SegmentWithOffsetList(i - 1)
            End If

            ' Vertical lines next to an arc take the arc's offset unless they are excluded from
            ' matching. Only direct neighbours count, with no wrap-around at either end.
            If SegmentWithOffsetList(i).OffsetSegment.Seg.SegmentType = SegmentTypes.RadiusSegmentType Then
                If i > 0 AndAlso SegmentWithOffsetList(i - 1).ExcludeFromMatchingOffset = False AndAlso _
                    IsVerticalLine(SegmentWithOffsetList(i - 1).OffsetSegment) Then
                    SegmentWithOffsetList(i - 1).OffSet = SegmentWithOffsetList(i).OffSet
                End If
                If i < SegmentWithOffsetList.Count - 1 AndAlso SegmentWithOffsetList(i + 1).ExcludeFromMatchingOffset = False AndAlso _
                   IsVerticalLine(SegmentWithOffsetList(i + 1).OffsetSegment) Then
                    SegmentWithOffsetList(i + 1).OffSet = SegmentWithOffsetList(i).OffSet
                End If
            End If


            ' Matches two adjacent straight lines that are neither horizontal nor vertical and
            ' whose GetAngle values differ by less than 0.0000125, so they lie on one direction.
            If currentOffsetSegment.OffsetSegment.Seg.SegmentType = SegmentTypes.LineSegmentType AndAlso _
              preOffsetSegment.OffsetSegment.Seg.SegmentType = SegmentTypes.LineSegmentType AndAlso _
              IsHorizontalLine(currentOffsetSegment.OffsetSegment) = False AndAlso _
              IsVerticalLine(currentOffsetSegment.OffsetSegment) = False AndAlso _
              IsHorizontalLine(preOffsetSegment.OffsetSegment) = False AndAlso _
              IsVerticalLine(preOffsetSegment.OffsetSegment) = False AndAlso _
              Math.Abs(SharedLibrary.DrawingHelpers.GetAngle(currentOffsetSegment.OffsetSegment.LineSeg) - SharedLibrary.DrawingHelpers.GetAngle(preOffsetSegment.OffsetSegment.LineSeg)) < 0.0000125 Then
                ' Both parts receive the larger offset, unless the part that would change is
                ' excluded. Example: current 5 and previous 3 give the previous part 5; if the
                ' previous part is excluded, nothing changes.
                If SegmentWithOffsetList(i).OffSet > preOffsetSegment.OffSet AndAlso preOffsetSegment.ExcludeFromMatchingOffset = False Then
                    preOffsetSegment.OffSet = SegmentWithOffsetList(i).OffSet
                ElseIf SegmentWithOffsetList(i).OffSet < preOffsetSegment.OffSet AndAlso SegmentWithOffsetList(i).ExcludeFromMatchingOffset = False Then
                    SegmentWithOffsetList(i).OffSet = preOffsetSegment.OffSet
                End If
                ' The previous segment is stretched to the current one's end point, and the
                ' current one is kept in its OriginalSegments.
                preOffsetSegment.OffsetSegment.EndPoint = currentOffsetSegment.OffsetSegment.EndPoint
                preOffsetSegment.OffsetSegment.LineSeg.EndX = currentOffsetSegment.OffsetSegment.EndPoint.X
                preOffsetSegment.OffsetSegment.LineSeg.EndY = currentOffsetSegment.OffsetSegment.EndPoint.Y
                preOffsetSegment.OriginalSegments.Add(currentOffsetSegment)
                ' After the removal, stepping i back makes the next iteration land on the segment
                ' that followed the removed one. That segment is then compared with the stretched
                ' segment, so a run of collinear pieces collapses into one.
                SegmentWithOffsetList.RemoveAt(i)
                If i > 0 Then
                    i = i - 1
                End If
            End If
        Next
        Dim offsetSegment As CompSegmentWithOffset
        ' Works on copies from here on, so the offset geometry does not touch the items of the
        ' input list.
        For Each currentOffsetSegment As CompSegmentWithOffset In SegmentWithOffsetList
            offsetSegment = currentOffsetSegment.Copy()
            If offsetSegment.OffsetSegment.Seg.SegmentType = SegmentTypes.LineSegmentType Then
                offsetSegment.OffsetSegment.Seg = OffsetLineForCasing(offsetSegment.OffsetSegment.Seg, offsetSegment.OffSet) ' offset for casing window 
            ElseIf currentOffsetSegment.OffsetSegment.Seg.SegmentType = SegmentTypes.RadiusSegmentType Then
                ' Arcs are offset by the negated OffSet, while lines go through
                ' OffsetLineForCasing with OffSet as it is.
                offsetSegment.OffsetSegment.Seg = SharedLibrary.CalcComLengthHelpers.OffsetRadius(offsetSegment.OffsetSegment.Seg, -offsetSegment.OffSet)
            End If
            UpdateCompSegmentProperties(offsetSegment, offsetSegment.OffsetSegment.Seg)
            offsetSegmentList.Add(offsetSegment)
        Next
        Dim removedSegmentWithOffsets As List(Of CompSegmentWithOffset) = New List(Of CompSegmentWithOffset)
        ' Horizontal and vertical pieces shorter than CASING_MAX_DISTANCE after offsetting are
        ' collected; diagonals and arcs are kept whatever their length.
        For i = 0 To offsetSegmentList.Count - 1
            Dim currentOffsetSegment As CompSegmentWithOffset = offsetSegmentList(i)
            If IsVerticalLine(currentOffsetSegment.OffsetSegment) OrElse IsHorizontalLine(currentOffsetSegment.OffsetSegment) Then
                If currentOffsetSegment.OffsetSegment.CompLength < CommonConstants.CASING_MAX_DISTANCE Then
                    removedSegmentWithOffsets.Add(currentOffsetSegment)
                End If
            End If
        Next

        ' Removal happens in a second loop so the list is not changed while it is being indexed.
        If removedSegmentWithOffsets.Count > 0 Then
            For i = 0 To removedSegmentWithOffsets.Count - 1
                Dim currentOffsetSegment As CompSegmentWithOffset = removedSegmentWithOffsets(i)
                offsetSegmentList.Remove(currentOffsetSegment)
            Next
        End If

        ' A While loop is used because connectors may be inserted, which grows the list as it is
        ' walked; i = 0 again pairs the first segment with the last.
        i = 0
        While i < offsetSegmentList.Count
            If i = offsetSegmentList.Count Then Exit While
            Dim currentOffsetSegment As CompSegmentWithOffset = offsetSegmentList(i)

            Dim preOffsetSegment As CompSegmentWithOffset
            If i = 0 Then
                preOffsetSegment = offsetSegmentList(offsetSegmentList.Count - 1)
            Else
                preOffsetSegment = offsetSegmentList(i - 1)
            End If

            If IsVerticalLine(currentOffsetSegment.OffsetSegment) AndAlso IsVerticalLine(preOffsetSegment.OffsetSegment) Then
                ' For two vertical R segments whose X positions are within CASING_MAX_DISTANCE,
                ' both end up at the smaller X. Example: previous at x 10.0 and current at x 9.9
                ' moves the previous segment to 9.9.
                If currentOffsetSegment.OffsetSegment.Orientation = Orientation.R AndAlso preOffsetSegment.OffsetSegment.Orientation = Orientation.R Then
                    If Math.Abs(currentOffsetSegment.OffsetSegment.EndPoint.X - preOffsetSegment.OffsetSegment.EndPoint.X) < CommonConstants.CASING_MAX_DISTANCE Then
                        If currentOffsetSegment.OffsetSegment.EndPoint.X < preOffsetSegment.OffsetSegment.EndPoint.X Then
                            'Update Offset of previous segment
                            preOffsetSegment.OffsetSegment.StartPoint.X = currentOffsetSegment.OffsetSegment.EndPoint.X
                            preOffsetSegment.OffsetSegment.EndPoint.X = currentOffsetSegment.OffsetSegment.EndPoint.X
                            preOffsetSegment.OffsetSegment.LineSeg.StartX = currentOffsetSegment.OffsetSegment.EndPoint.X
                            preOffsetSegment.OffsetSegment.LineSeg.EndX = currentOffsetSegment.OffsetSegment.EndPoint.X
                        ElseIf currentOffsetSegment.OffsetSegment.EndPoint.X > preOffsetSegment.OffsetSegment.EndPoint.X Then
                            'Update Offset of current segment
                            currentOffsetSegment.OffsetSegment.StartPoint.X = preOffsetSegment.OffsetSegment.EndPoint.X
                            currentOffsetSegment.OffsetSegment.EndPoint.X = preOffsetSegment.OffsetSegment.EndPoint.X
                            currentOffsetSegment.OffsetSegment.LineSeg.StartX = preOffsetSegment.OffsetSegment.EndPoint.X
                            currentOffsetSegment.OffsetSegment.LineSeg.EndX = preOffsetSegment.OffsetSegment.EndPoint.X
                        End If
                    Else
                        ' When the X gap is too large to snap, a new line from the previous
                        ' segment's end to the current one's start bridges the two edges. Its
                        ' CompLength is set to the X difference only.
                        Dim otherOffsetSegment As CompSegmentWithOffset = currentOffsetSegment.Copy()
                        otherOffsetSegment.OffsetSegment.Seg = New LineSegment(preOffsetSegment.OffsetSegment.EndPoint.X, preOffsetSegment.OffsetSegment.EndPoint.Y, currentOffsetSegment.OffsetSegment.StartPoint.X, currentOffsetSegment.OffsetSegment.StartPoint.Y)
                        otherOffsetSegment.OffsetSegment.StartPoint = preOffsetSegment.OffsetSegment.EndPoint
                        otherOffsetSegment.OffsetSegment.EndPoint = currentOffsetSegment.OffsetSegment.StartPoint
                        otherOffsetSegment.OffsetSegment.CompLength = Math.Abs(otherOffsetSegment.OffsetSegment.EndPoint.X - otherOffsetSegment.OffsetSegment.StartPoint.X)
                        UpdateCompSegmentProperties(otherOffsetSegment, otherOffsetSegment.OffsetSegment.Seg)
                        otherOffsetSegment.OriginalSegments.Clear()
                        otherOffsetSegment.OriginalSegments.Add(otherOffsetSegment)
                        ' The connector takes index i. After i += 1 the old current segment is
                        ' examined next, with the connector as its predecessor.
                        offsetSegmentList.Insert(i, otherOffsetSegment)
                    End If
                ElseIf currentOffsetSegment.OffsetSegment.Orientation = Orientation.L AndAlso preOffsetSegment.OffsetSegment.Orientation = Orientation.L Then
                    If Math.Abs(currentOffsetSegment.OffsetSegment.EndPoint.X - preOffsetSegment.OffsetSegment.EndPoint.X) < CommonConstants.CASING_MAX_DISTANCE Then
                        If currentOffsetSegment.OffsetSegment.EndPoint.X < preOffsetSegment.OffsetSegment.EndPoint.X Then
                            'Update Offset of current segment
                            currentOffsetSegment.OffsetSegment.StartPoint.X = preOffsetSegment.OffsetSegment.EndPoint.X
                            currentOffsetSegment.OffsetSegment.EndPoint.X = preOffsetSegment.OffsetSegment.EndPoint.X
                            currentOffsetSegment.OffsetSegment.LineSeg.StartX = preOffsetSegment.OffsetSegment.EndPoint.X
                            currentOffsetSegment.OffsetSegment.LineSeg.EndX = preOffsetSegment.OffsetSegment.EndPoint.X
                        ElseIf currentOffsetSegment.OffsetSegment.EndPoint.X > preOffsetSegment.OffsetSegment.EndPoint.X Then
                            'Update Offset of previous segment
                            preOffsetSegment.OffsetSegment.StartPoint.X = currentOffsetSegment.OffsetSegment.EndPoint.X
                            preOffsetSegment.OffsetSegment.EndPoint.X = currentOffsetSegment.OffsetSegment.EndPoint.X
                            preOffsetSegment.OffsetSegment.LineSeg.StartX = currentOffsetSegment.OffsetSegment.EndPoint.X
                            preOffsetSegment.OffsetSegment.LineSeg.EndX = currentOffsetSegment.OffsetSegment.EndPoint.X
                        End If
                    Else
                        Dim otherOffsetSegment As CompSegmentWithOffset = currentOffsetSegment.Copy()
                        otherOffsetSegment.OffsetSegment.Seg = New LineSegment(preOffsetSegment.OffsetSegment.EndPoint.X, preOffsetSegment.OffsetSegment.EndPoint.Y, currentOffsetSegment.OffsetSegment.StartPoint.X, currentOffsetSegment.OffsetSegment.StartPoint.Y)
                        otherOffsetSegment.OffsetSegment.StartPoint = preOffsetSegment.OffsetSegment.EndPoint
                        otherOffsetSegment.OffsetSegment.EndPoint = currentOffsetSegment.OffsetSegment.StartPoint
                        otherOffsetSegment.OffsetSegment.CompLength = Math.Abs(otherOffsetSegment.OffsetSegment.EndPoint.X - otherOffsetSegment.OffsetSegment.StartPoint.X)
                        UpdateCompSegmentProperties(otherOffsetSegment, otherOffsetSegment.OffsetSegment.Seg)
                        otherOffsetSegment.OriginalSegments.Clear()
                        otherOffsetSegment.OriginalSegments.Add(otherOffsetSegment)
                        offsetSegmentList.Insert(i, otherOffsetSegment)

                    End If
                End If
            ElseIf IsHorizontalLine(currentOffsetSegment.OffsetSegment) AndAlso IsHorizontalLine(preOffsetSegment.OffsetSegment) Then
                ' For two horizontal D segments within CASING_MAX_DISTANCE, the one with the
                ' smaller Y is moved to the other's Y; on equal values the current one takes the
                ' previous Y. Horizontal pairs are never bridged.
                If currentOffsetSegment.OffsetSegment.Orientation = Orientation.D AndAlso preOffsetSegment.OffsetSegment.Orientation = Orientation.D Then
                    If Math.Abs(currentOffsetSegment.OffsetSegment.LineSeg.StartY - preOffsetSegment.OffsetSegment.EndPoint.Y) < CommonConstants.CASING_MAX_DISTANCE Then
                        If currentOffsetSegment.OffsetSegment.LineSeg.StartY > preOffsetSegment.OffsetSegment.EndPoint.Y Then
                            'Update Offset of previous segment
                            preOffsetSegment.OffsetSegment.StartPoint.Y = currentOffsetSegment.OffsetSegment.EndPoint.Y
                            preOffsetSegment.OffsetSegment.EndPoint.Y = currentOffsetSegment.OffsetSegment.EndPoint.Y

                            preOffsetSegment.OffsetSegment.LineSeg.StartY = currentOffsetSegment.OffsetSegment.EndPoint.Y
                            preOffsetSegment.OffsetSegment.LineSeg.EndY = currentOffsetSegment.OffsetSegment.EndPoint.Y
                        Else
                            'Update Offset of current segment
                            currentOffsetSegment.OffsetSegment.StartPoint.Y = preOffsetSegment.OffsetSegment.EndPoint.Y
                            currentOffsetSegment.OffsetSegment.EndPoint.Y = preOffsetSegment.OffsetSegment.EndPoint.Y

                            currentOffsetSegment.OffsetSegment.LineSeg.StartY = preOffsetSegment.OffsetSegment.EndPoint.Y
                            currentOffsetSegment.OffsetSegment.LineSeg.EndY = preOffsetSegment.OffsetSegment.EndPoint.Y
                        End If
                    End If
                ElseIf currentOffsetSegment.OffsetSegment.Orientation = Orientation.U AndAlso preOffsetSegment.OffsetSegment.Orientation = Orientation.U Then

                    ' For two horizontal U segments within CASING_MAX_DISTANCE, both take the
                    ' smaller Y.
                    If Math.Abs(currentOffsetSegment.OffsetSegment.EndPoint.Y - preOffsetSegment.OffsetSegment.EndPoint.Y) < CommonConstants.CASING_MAX_DISTANCE Then
                        If currentOffsetSegment.OffsetSegment.EndPoint.Y > preOffsetSegment.OffsetSegment.EndPoint.Y Then
                            'Update Offset of current segment
                            currentOffsetSegment.OffsetSegment.StartPoint.Y = preOffsetSegment.OffsetSegment.EndPoint.Y
                            currentOffsetSegment.OffsetSegment.EndPoint.Y = preOffsetSegment.OffsetSegment.EndPoint.Y

                            currentOffsetSegment.OffsetSegment.LineSeg.StartY = preOffsetSegment.OffsetSegment.EndPoint.Y
                            currentOffsetSegment.OffsetSegment.LineSeg.EndY = preOffsetSegment.OffsetSegment.EndPoint.Y
                        Else
                            'Update Offset of previous segment
                            preOffsetSegment.OffsetSegment.StartPoint.Y = currentOffsetSegment.OffsetSegment.EndPoint.Y
                            preOffsetSegment.OffsetSegment.EndPoint.Y = currentOffsetSegment.OffsetSegment.EndPoint.Y

                            preOffsetSegment.OffsetSegment.LineSeg.StartY = currentOffsetSegment.OffsetSegment.EndPoint.Y
                            preOffsetSegment.OffsetSegment.LineSeg.EndY = currentOffsetSegment.OffsetSegment.EndPoint.Y
                        End If
                    End If
                End If
            End If
            i += 1
        End While
        Dim newOffsetSegmentList As List(Of CompSegmentWithOffset) = New List(Of CompSegmentWithOffset)
        Dim listOfSegmentRadius As List(Of CompSegmentWithOffset) = New List(Of CompSegmentWithOffset)
        Dim newTmpOffsetSegmentList As List(Of CompSegmentWithOffset) = New List(Of CompSegmentWithOffset)
        ' Builds the result by folding any vertical line that follows a vertical line, or
        ' horizontal after horizontal, into the last kept segment. This pass does not wrap from
        ' the last segment to the first.
        If Not offsetSegmentList Is Nothing AndAlso offsetSegmentList.Count > 0 Then
            newTmpOffsetSegmentList.Add(offsetSegmentList(0))
            For i = 1 To offsetSegmentList.Count - 1
                preSegment = newTmpOffsetSegmentList(newTmpOffsetSegmentList.Count - 1)
                currentSegment = offsetSegmentList(i)
                ' The empty branch is intended: two verticals skip the Continue and fall through
                ' to the merge below, the same as two horizontals.
                If IsVerticalLine(currentSegment.OffsetSegment) AndAlso IsVerticalLine(preSegment.OffsetSegment) Then
                ElseIf Not (IsHorizontalLine(currentSegment.OffsetSegment) AndAlso IsHorizontalLine(preSegment.OffsetSegment)) Then
                    newTmpOffsetSegmentList.Add(offsetSegmentList(i))
                    Continue For
                End If

                ' The kept segment now reaches the later segment's end. The later segment is only
                ' recorded in OriginalSegments, and the kept segment is modified in place, inside
                ' offsetSegmentList as well.
                preSegment.OffsetSegment.EndPoint = currentSegment.OffsetSegment.EndPoint
                preSegment.OffsetSegment.Seg = New LineSegment(preSegment.OffsetSegment.StartPoint.X, preSegment.OffsetSegment.StartPoint.Y, currentSegment.OffsetSegment.EndPoint.X, currentSegment.OffsetSegment.EndPoint.Y)
                UpdateCompSegmentProperties(preSegment, preSegment.OffsetSegment.Seg)
                preSegment.OriginalSegments.Add(currentSegment)
            Next

        End If
        ' With bCalcComplengths False, offsetSegmentList is returned instead of the folded list,
        ' and CalcCompLengths is not called.
        If bCalcComplengths Then
            newTmpOffsetSegmentList = CalcCompLengths(newTmpOffsetSegmentList)
        Else
            newTmpOffsetSegmentList = offsetSegmentList
        End If


        Return newTmpOffsetSegmentList
    End Function

#End Region

#Region "Find Next Segment"
    ''' <summary>
    ''' Add the unsorted segment whose start point is nearest to the end point of the source segment, and continue from it
    ''' </summary>
    Private Sub FindNextSegment(ByRef SortedList As ArrayList, ByVal sourceSegment As Object, ByVal allSegments As Object(), ByVal segType As SegMentType)
        Dim nextSegment As Object
        Dim minDistance As Single
        Dim endPoint As Point = Nothing
        ' The segments are typed Object and their members are resolved at run time, so segType
        ' chooses between a plain EndPoint and offsetSegment.EndPoint. Any other segType leaves
        ' endPoint Nothing and the chain stops.
        If segType = SegMentType.CompSegment Then
            endPoint = sourceSegment.EndPoint
        ElseIf segType = SegMentType.CompSegmentWithOffset Then
            endPoint = sourceSegment.offsetSegment.EndPoint
        End If
        ' Starts above any real distance, so the first candidate with both points set always
        ' becomes the current best.
        minDistance = Single.MaxValue
        nextSegment = Nothing

        For Each segment As Object In allSegments
            ' Segments already placed are skipped, and each segment is added at most once; with an
            ' empty SortedList the source segment itself is also a candidate.
            If SortedList.Contains(segment) Then Continue For

            Dim startPoint As Point = Nothing
            If segType = SegMentType.CompSegment Then
                startPoint = segment.StartPoint
            ElseIf segType = SegMentType.CompSegmentWithOffset Then
                startPoint = segment.offsetSegment.StartPoint
            End If

            If Not endPoint Is Nothing AndAlso Not startPoint Is Nothing Then
                ' Plain Euclidean distance between end and start. Example: end (0,0) with
                ' candidates starting at (3,4) and (1,1) gives 5 and about 1.41, so the second is
                ' chosen.
                Dim distance As Single = CSng(Math.Sqrt((endPoint.X - startPoint.X) ^ 2 + (endPoint.Y - startPoint.Y) ^ 2))
                ' A strict comparison keeps the earliest candidate in allSegments when two
                ' distances are equal.
                If distance < minDistance Then
                    minDistance = distance
                    nextSegment = segment
                End If
            End If
        Next

        If Not nextSegment Is Nothing Then
            SortedList.Add(nextSegment)
            ' Recurses from the chosen segment, one level per segment placed, until no unplaced
            ' candidate is left.
            FindNextSegment(SortedList, nextSegment, allSegments, segType)
        End If
    End Sub
#End Region

#Region "Combine Segments"
    ''' <summary>
    ''' Build GeneralShapeParametric object from offset segments and combine its components
    ''' </summary>
    Private Function CombineSegments(ByVal alCompSegments As List(Of CompSegmentWithOffset)) As GeneralShapeParametric
        Dim ADP As GeneralShapeParametric = Nothing

        ' May return Nothing, and in that case Nothing is passed back to the caller.
        ADP = BuildADPFromCompsegments(alCompSegments)
        If Not ADP Is Nothing Then
            ' CType throws InvalidCastException if the built object is not an
            ' AAdvacnedDrawingParametric.
            CType(ADP, AAdvacnedDrawingParametric).CombineComponents()
        End If
        Return ADP
    End Function
#End Region

#Region "Clockwise Sorting Segment"
    ''' <summary>
    ''' Clock wise sorting for segment
    ''' </summary>
    Private Function SortSegmentClockWise(ByVal comSegments As List(Of CompSegmentWithOffset), ByVal UseADP As Boolean) As List(Of CompSegmentWithOffset)
        Dim se As CompSegmentWithOffset
        Dim co As New List(Of CompSegmentWithOffset)
        ' With UseADP the ADP-based sorter's list is returned directly and the empty list created
        ' above is dropped.
        If UseADP = True Then
            co = SortSegmentsClockwiseWithADP(comSegments)
            Return co
        End If

        ' Otherwise the ArrayList overload sorts the array as offset segments. Each element is
        ' cast back to CompSegmentWithOffset in the loop, which throws if any element is of
        ' another type.
        Dim ar As ArrayList = Me.SortSegmentClockWise(comSegments.ToArray, SegMentType.CompSegmentWithOffset)
        For Each se In ar
            co.Add(se)
        Next
        Return co
    End Function


#End Region

End Class
