' Works out geometry for grille bars and reworks their bill-of-material entries. GetParallelLines
' picks the two edge segments that run along a bar and measures the bar's width from them.
' IsPointOnBar uses half that width as its default tolerance and measures with CalcLength and
' Calculate_Perpendicular_Distance, which takes its slope and intercept from Calculate_m_b.
' FlipGrilleBar builds a copy of a bar entry walked from the other end, and
' SplitGrilleBarBOMAtWideCR cuts a mitered entry at wide checkrail notches, recursing on each
' after-piece. The other functions test whether a point lies on a line or an arc, find where two
' arcs meet, and give an arc's bounding box.
Imports System.Math
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports WeltaRia.WindowClassLibrary
Imports WeltaRia.VSA2010.CADDeclarations
Imports WeltaRia.VSA2010.Data

Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns the bar's segments that share its direction or its centre, with lines turned to run
    ''' the bar's way and arcs given a positive sweep. When exactly two segments of one kind are
    ''' found, BarWidth is set from them; otherwise BarWidth is left as it came in.
    ''' </summary>
    Private Function GetParallelLines(ByVal oGB As GrilleBar, ByRef BarWidth As Single) As SegmentList
        Dim oLSeg As LineSegment
        Dim dAngle, dGBAngle As Double
        Dim oSegList As New SegmentList
        ' One degree in radians. It is the angle tolerance for lines and is also used as the
        ' distance tolerance when comparing arc centres.
        Dim dFudge As Double = 1 * Math.PI / 180
        Dim oSeg As ISegment

        ' An arc bar has no single direction, so dGBAngle stays 0 and the line branch below is
        ' skipped for it.
        If oGB.GrilleBarType <> GrilleBarTypes.Arc Then
            dGBAngle = GetAngle(oGB)
        End If

        'Loop for two line segments in grille bar
        For Each oSeg In oGB.GrilleBarSegments
            If oSeg.SegmentType = SegmentTypes.Line And oGB.GrilleBarType <> GrilleBarTypes.Arc Then
                oLSeg = CType(oSeg, LineSegment)
                dAngle = GetAngle(oLSeg)
                ' A line within one degree of the bar's angle is kept as is. The second test
                ' catches a line one full turn above the bar's angle: 6.27 rad minus 2π is about
                ' -0.013, which is within the tolerance of 0.
                If (dAngle + dFudge > dGBAngle And dAngle - dFudge < dGBAngle) _
                    Or (dAngle - TwoPI + dFudge > dGBAngle And dAngle - TwoPI - dFudge < dGBAngle) Then
                    'Loop condition checks for angle positive or negative with minus two PI
                    oSegList.Add(oLSeg)
                ElseIf dAngle + Math.PI + dFudge > dGBAngle And dAngle + Math.PI - dFudge < dGBAngle Then
                    'Create opposite LineSegment with out of range angle
                    Dim oLineSeg As New LineSegment

                    ' A line pointing half a turn away is stored as a new reversed segment, so
                    ' both kept lines run in the bar's direction. The source segment is not
                    ' changed.
                    oLineSeg.StartX = oLSeg.EndX
                    oLineSeg.StartY = oLSeg.EndY
                    oLineSeg.EndX = oLSeg.StartX
                    oLineSeg.EndY = oLSeg.StartY

                    oSegList.Add(oLineSeg)
                ElseIf dAngle - Math.PI + dFudge > dGBAngle And dAngle - Math.PI - dFudge < dGBAngle Then
                    ' Same reversal when the line's angle is half a turn above the bar's, e.g. a
                    ' line at π rad against a bar at 0.
                    Dim oLineSeg As New LineSegment

                    oLineSeg.StartX = oLSeg.EndX
                    oLineSeg.StartY = oLSeg.EndY
                    oLineSeg.EndX = oLSeg.StartX
                    oLineSeg.EndY = oLSeg.StartY

                    oSegList.Add(oLineSeg)
                End If
            ElseIf oSeg.SegmentType = SegmentTypes.Radius Then
                Dim oArc As RadiusSegment = CType(oSeg, RadiusSegment)
                ' Arcs are kept only when their centre matches the bar's centre within dFudge on
                ' both axes, whatever the bar type.
                If (oArc.CenterX + dFudge > oGB.CenterX And oArc.CenterX - dFudge < oGB.CenterX) _
                    AndAlso (oArc.CenterY + dFudge > oGB.CenterY And oArc.CenterY - dFudge < oGB.CenterY) Then
                    If oArc.EndAngle > 0 Then
                        oSegList.Add(oArc)
                    Else
                        ' A negative sweep is copied as the same arc with a positive sweep
                        ' starting at its other end. For example, start 1.0 with sweep -0.5
                        ' becomes start 0.5 with sweep 0.5.
                        Dim oNewArc As New RadiusSegment
                        oNewArc.CenterX = oArc.CenterX
                        oNewArc.CenterY = oArc.CenterY
                        oNewArc.EndAngle = Abs(oArc.EndAngle)
                        oNewArc.Radius = oArc.Radius
                        oNewArc.SegmentType = SegmentTypes.Radius
                        oNewArc.StartAngle = oArc.StartAngle - oNewArc.EndAngle
                        oSegList.Add(oNewArc)
                    End If
                End If
            End If
        Next

        'Check for two parallel line segments and assign bar width
        If oSegList.Count = 2 Then
            ' Two concentric arcs: the width is the gap between their radii, e.g. radii 12 and
            ' 11.25 give 0.75.
            If oSegList(0).SegmentType = SegmentTypes.Radius And oSegList(1).SegmentType = SegmentTypes.Radius Then
                'Bar width for an arc segment
                BarWidth = Abs(CType(oSegList(0), RadiusSegment).Radius - CType(oSegList(1), RadiusSegment).Radius)
            ElseIf oSegList(0).SegmentType = SegmentTypes.Line And oSegList(1).SegmentType = SegmentTypes.Line Then
                'Bar width for a straight line segment
                Dim oParallelLineSeg(1) As LineSegment
                Dim dParallelBarSlope, dParallelBarYIntercept As Single
                Dim dTempSlope, dTempYIntercept As Single
                Dim dY As Single

                oParallelLineSeg(0) = oSegList(0)
                oParallelLineSeg(1) = oSegList(1)

                ' Near-horizontal, meaning a rise of at most 1/32: the width is the gap between
                ' the two end Y values. The next branch does the same with X for near-vertical
                ' lines. Both cases avoid the slope division below.
                If Abs(oParallelLineSeg(0).EndY - oParallelLineSeg(0).StartY) <= 0.03125 Then
                    BarWidth = Abs(oParallelLineSeg(0).EndY - oParallelLineSeg(1).EndY)
                ElseIf Abs(oParallelLineSeg(0).EndX - oParallelLineSeg(0).StartX) <= 0.03125 Then
                    BarWidth = Abs(oParallelLineSeg(0).EndX - oParallelLineSeg(1).EndX)
                Else
                    dParallelBarSlope = (oParallelLineSeg(0).EndY - oParallelLineSeg(0).StartY) / _
                                        (oParallelLineSeg(0).EndX - oParallelLineSeg(0).StartX)

                    ' Intercept from the point-slope form b = y1 - m*x1.
                    ' Example: (1,1)-(3,3) gives 1 - 1 = 0.
                    dParallelBarYIntercept = oParallelLineSeg(0).StartY - _
                                             dParallelBarSlope * oParallelLineSeg(0).StartX

                    ' dTempSlope holds the intercept c of the perpendicular to the first line
                    ' through the second line's start, taken from y = -x/m + c.
                    dTempSlope = oParallelLineSeg(1).StartY + (oParallelLineSeg(1).StartX / dParallelBarSlope)

                    ' Solving m*x + b = -x/m + c gives the x of the foot of that perpendicular on
                    ' the first line. dY below is the foot's y.
                    dTempYIntercept = (dTempSlope - dParallelBarYIntercept) / _
                                      (dParallelBarSlope + (1 / dParallelBarSlope))

                    dY = dParallelBarSlope * dTempYIntercept + dParallelBarYIntercept

                    ' The width is the distance from the second line's start to that foot.
                    ' Example: first line (0,0)-(2,2) gives m 1 and b 0; second start (0,2) gives
                    ' c 2, foot (1,1) and width √2 ≈ 1.414.
                    BarWidth = Math.Sqrt(Math.Pow(dTempYIntercept - oParallelLineSeg(1).StartX, 2) + _
                                         Math.Pow(dY - oParallelLineSeg(1).StartY, 2))
                End If

            End If
        End If

        ' Segments are in the order met. BarWidth is set only when the list holds a matching pair,
        ' so callers should check Count.
        Return oSegList
    End Function

    ''' <summary>
    ''' FlipGrilleBar
    ''' </summary>
    Private Function FlipGrilleBar(ByRef GBBom As GrilleBarBom) As GrilleBarBom

        ' Builds a new entry for the same bar walked from the other end. Every start/end pair is
        ' swapped: cut angles, cope angles, split flags, end work and coordinates. All other
        ' values are copied, and GBBom itself is never written.
        Dim i As Integer
        Dim FlipBarBOM As New GrilleBarBom

        FlipBarBOM.BarCutAngle = New Single(1) {}
        FlipBarBOM.BarCutAngle(0) = GBBom.BarCutAngle(1)
        FlipBarBOM.BarCutAngle(1) = GBBom.BarCutAngle(0)
        FlipBarBOM.StartCopeAngle = GBBom.EndCopeAngle
        FlipBarBOM.EndCopeAngle = GBBom.StartCopeAngle
        FlipBarBOM.BarThickness = GBBom.BarThickness
        FlipBarBOM.BarType = GBBom.BarType
        FlipBarBOM.bEndSplit = GBBom.bStartSplit
        FlipBarBOM.bStartSplit = GBBom.bEndSplit
        FlipBarBOM.CenterX = GBBom.CenterX
        FlipBarBOM.CenterY = GBBom.CenterY
        FlipBarBOM.EndWorkType.StartW = GBBom.EndWorkType.EndW
        FlipBarBOM.EndWorkType.EndW = GBBom.EndWorkType.StartW
        FlipBarBOM.EndX = GBBom.StartX
        FlipBarBOM.EndY = GBBom.StartY
        FlipBarBOM.ISRadius = GBBom.ISRadius
        FlipBarBOM.Length = GBBom.Length
        FlipBarBOM.NumberOfNotches = GBBom.NumberOfNotches
        FlipBarBOM.OSRadius = GBBom.OSRadius
        FlipBarBOM.Quantity = GBBom.Quantity
        FlipBarBOM.StartX = GBBom.EndX
        FlipBarBOM.StartY = GBBom.EndY

        ' An arc bar's GrilleBar is shared as is. A straight bar gets a new GrilleBar with its
        ' draw ends and touches swapped, but its segment lists are the same list objects as the
        ' source's.
        If GBBom.GrilleBar IsNot Nothing Then
            If GBBom.GrilleBar.GrilleBarType = GrilleBarTypes.Arc Then
                FlipBarBOM.GrilleBar = GBBom.GrilleBar
            Else
                FlipBarBOM.GrilleBar = New GrilleBar
                FlipBarBOM.GrilleBar.DrawEndX = GBBom.GrilleBar.DrawStartX
                FlipBarBOM.GrilleBar.DrawEndY = GBBom.GrilleBar.DrawStartY
                FlipBarBOM.GrilleBar.DrawStartX = GBBom.GrilleBar.DrawEndX
                FlipBarBOM.GrilleBar.DrawStartY = GBBom.GrilleBar.DrawEndY
                FlipBarBOM.GrilleBar.EndTouch = GBBom.GrilleBar.StartTouch
                FlipBarBOM.GrilleBar.GrilleBarSegments = GBBom.GrilleBar.GrilleBarSegments
                FlipBarBOM.GrilleBar.GrilleBarSegmentsAirSpace = GBBom.GrilleBar.GrilleBarSegmentsAirSpace
                FlipBarBOM.GrilleBar.GrilleBarSegmentsForBOM = GBBom.GrilleBar.GrilleBarSegmentsForBOM
                FlipBarBOM.GrilleBar.GrilleBarSegmentsInternal = GBBom.GrilleBar.GrilleBarSegmentsInternal
                FlipBarBOM.GrilleBar.GrilleBarType = GBBom.GrilleBar.GrilleBarType
                FlipBarBOM.GrilleBar.Length = GBBom.GrilleBar.Length
                FlipBarBOM.GrilleBar.StartTouch = GBBom.GrilleBar.EndTouch
            End If
        End If

        Dim NotchLocList As New List(Of NotchLocation)

        ' With zero length the source's notch list is shared, not copied. Otherwise every notch is
        ' rebuilt as a new mirrored object.
        If GBBom.Length = 0 Then
            FlipBarBOM.Notches = GBBom.Notches
        Else
            Dim NewNotch As NotchLocation
            Dim n As NotchLocation
            Dim dTmpTotLen As Double
            For i = 0 To GBBom.Notches.Count - 1
                NewNotch = New NotchLocation
                NewNotch.CutAngle = GBBom.Notches(i).CutAngle
                Select Case GBBom.Notches(i).NotchType
                    Case GrilleAppQuestionFiltering_Grids.NotchTypes.FullNotch
                        NewNotch.NotchType = GrilleAppQuestionFiltering_Grids.NotchTypes.FullNotch
                    ' Mirroring swaps a half notch's side. Full notches stay full, and any other
                    ' type leaves NotchType unset.
                    Case GrilleAppQuestionFiltering_Grids.NotchTypes.HalfNotchLeft
                        NewNotch.NotchType = GrilleAppQuestionFiltering_Grids.NotchTypes.HalfNotchRight
                    Case GrilleAppQuestionFiltering_Grids.NotchTypes.HalfNotchRight
                        NewNotch.NotchType = GrilleAppQuestionFiltering_Grids.NotchTypes.HalfNotchLeft
                End Select
                NewNotch.NotchCenterP = New Point
                If GBBom.Notches(i).NotchCenterP IsNot Nothing Then
                    ' Centre offsets are measured from the start, so the mirrored offset is (End -
                    ' Start) minus the old one; a bar (0,0)-(10,0) with centre 3.5 gives 6.5. The
                    ' x and y values keep their old offset from the centre.
                    NewNotch.NotchCenterP.X = GBBom.EndX - GBBom.Notches(i).NotchCenterP.X - GBBom.StartX
                    NewNotch.NotchCenterP.Y = GBBom.EndY - GBBom.Notches(i).NotchCenterP.Y - GBBom.StartY
                    NewNotch.x = NewNotch.NotchCenterP.X - (GBBom.Notches(i).NotchCenterP.X - GBBom.Notches(i).x)
                    NewNotch.y = NewNotch.NotchCenterP.Y - (GBBom.Notches(i).NotchCenterP.Y - GBBom.Notches(i).y)
                    If GBBom.BarType <> GrilleBarTypes.Arc Then
                        dTmpTotLen = Math.Sqrt(Math.Pow(GBBom.Notches(i).NotchCenterP.X, 2) + Math.Pow(GBBom.Notches(i).NotchCenterP.Y, 2))
                    End If
                    ' The old gap between the notch's Length and its centre distance is counted
                    ' twice and taken off. Example: bar length 10, notch Length 3, centre 3.5
                    ' gives 10 - 3 - 1 = 6. NotchWidth is then |6.5 - 6| * 2 = 1.
                    NewNotch.Length = GBBom.Length - GBBom.Notches(i).Length - ((dTmpTotLen - GBBom.Notches(i).Length) * 2)
                    NewNotch.NotchWidth = (Math.Abs(Math.Sqrt(Math.Pow(NewNotch.NotchCenterP.X, 2) + Math.Pow(NewNotch.NotchCenterP.Y, 2)) - NewNotch.Length)) * 2
                End If
                NotchLocList.Add(NewNotch)
            Next

            ' Appends the rebuilt notches, in their original order, onto the new entry's notch
            ' list.
            For i = 0 To NotchLocList.Count - 1
                n = NotchLocList.Item(i)
                FlipBarBOM.Notches.Add(n)
            Next
        End If

        Return FlipBarBOM
    End Function

    Private Sub CombineLikeBars(ByVal oW As Window, ByRef GBBom() As GrilleBarBom)
        ' Returns at once when a second size is given that is neither empty nor "None" and differs
        ' from the first size. A missing second answer, or matching sizes, falls through.
        If oW.Grilleapp.Questions.Item("Bar Size") IsNot Nothing AndAlso oW.Grilleapp.Questions.Item("Bar Size").CurrentAnswer IsNot Nothing Then
            If oW.Grilleapp.Questions.Item("Second Bar Size") IsNot Nothing AndAlso _
                oW.Grilleapp.Questions.Item("Second Bar Size").CurrentAnswer IsNot Nothing AndAlso _
                oW.Grilleapp.Questions.Item("Second Bar Size").CurrentAnswer.StringValue <> "" Then
                Dim sBarSize1 As String = oW.Grilleapp.Questions.Item("Bar Size").CurrentAnswer.ToString
                Dim sBarSize2 As String = oW.Grilleapp.Questions.Item("Second Bar Size").CurrentAnswer.ToString

                If sBarSize1 <> sBarSize2 AndAlso sBarSize2 <> "" AndAlso sBarSize2 <> "None" Then
                    Exit Sub
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Works only on the three miter bar types and splits GBBom at its first wide checkrail notch.
    ''' GBBom is trimmed to end at that notch, and a new after-piece starting past the notch is
    ''' appended to SplitGBBoms, which is created when it is Nothing. Returns True only when this
    ''' call split.
    ''' </summary>
    Private Function SplitGrilleBarBOMAtWideCR(ByRef GBBom As GrilleBarBom, ByRef SplitGBBoms() As GrilleBarBom) As Boolean

        Dim SplitBOM As Boolean
        Dim i As Integer
        Dim SplitGBBom As New GrilleBarBom
        SplitBOM = False

        Select Case GBBom.BarType
            Case GrilleBarTypes.DoubleMiter, GrilleBarTypes.LeftMiter, GrilleBarTypes.RightMiter
                For i = 0 To GBBom.Notches.Count - 1
                    If GBBom.Notches(i).BarIsWideCheckrail Then
                        ' The after-piece is a copy, so the cuts below leave it apart from GBBom.
                        SplitGBBom = New GrilleBarBom With {.BarAngle = GBBom.BarAngle, .Quantity = GBBom.Quantity, .OSRadius = GBBom.OSRadius, .ISRadius = GBBom.ISRadius, _
                            .NumberOfNotches = GBBom.NumberOfNotches, .EndX = GBBom.EndX, .EndY = GBBom.EndY, .CenterX = GBBom.CenterX, .CenterY = GBBom.CenterY, _
                            .BarType = GBBom.BarType, .BarType_Radius = GBBom.BarType_Radius, .BarThickness = GBBom.BarThickness, .EndWorkType = GBBom.EndWorkType, _
                            .GrilleBar = GBBom.GrilleBar, .BarIsWideCheckrail = GBBom.BarIsWideCheckrail, .bEndSplit = GBBom.bEndSplit, _
                            .StartCopeAngle = GBBom.StartCopeAngle, .EndCopeAngle = GBBom.EndCopeAngle}
                        SplitGBBom.BarCutAngle = New Single(1) {GBBom.BarCutAngle(0), GBBom.BarCutAngle(1)}
                        SplitGBBom.BarCutAngle(0) = GBBom.Notches(i).CutAngle
                        Dim dNewLen As Single
                        ' dNewLen is twice the distance from the notch point (x, y) to the notch
                        ' centre, i.e. the span the notch takes along the bar.
                        dNewLen = Math.Sqrt(Math.Pow(GBBom.Notches(i).NotchCenterP.X - GBBom.Notches(i).x, 2) + Math.Pow(GBBom.Notches(i).NotchCenterP.Y - GBBom.Notches(i).y, 2)) * 2
                        SplitGBBom.Length = GBBom.Length - GBBom.Notches(i).Length - dNewLen
                        ' The after-piece starts dNewLen along BarAngle (radians) beyond the notch
                        ' point. Example: start (0,0), BarAngle 0, Length 20, notch at x 8 with
                        ' Length 8 and centre 9. Then dNewLen is 2, the after-piece starts at
                        ' (10,0) and its Length is 20 - 8 - 2 = 10.
                        SplitGBBom.StartX = GBBom.Notches(i).x + GBBom.StartX + (dNewLen * Math.Cos(SplitGBBom.BarAngle))
                        SplitGBBom.StartY = GBBom.Notches(i).y + GBBom.StartY + (dNewLen * Math.Sin(SplitGBBom.BarAngle))
                        SplitGBBom.bStartSplit = True

                        ' Later notches are re-based onto the after-piece's start, and their
                        ' Length is recomputed as the distance from it. When the wide notch was
                        ' the last one, a single fresh NotchLocation is added instead.
                        If GBBom.Notches.Count - 1 > i Then
                            For x As Integer = 1 To GBBom.Notches.Count - i - 1
                                Dim NewNotch As New NotchLocation
                                NewNotch.BarIsWideCheckrail = GBBom.Notches(x + i).BarIsWideCheckrail
                                NewNotch.CutAngle = GBBom.Notches(x + i).CutAngle
                                NewNotch.x = GBBom.Notches(x + i).x - (SplitGBBom.StartX - GBBom.StartX)
                                NewNotch.y = GBBom.Notches(x + i).y - (SplitGBBom.StartY - GBBom.StartY)
                                NewNotch.Length = Math.Sqrt(Math.Pow(NewNotch.x, 2) + Math.Pow(NewNotch.y, 2))
                                NewNotch.NotchCenterP = New Point(GBBom.Notches(x + i).NotchCenterP.X - (SplitGBBom.StartX - GBBom.StartX), GBBom.Notches(x + i).NotchCenterP.Y - (SplitGBBom.StartY - GBBom.StartY))
                                NewNotch.NotchType = GBBom.Notches(x + i).NotchType

                                SplitGBBom.Notches.Add(NewNotch)
                            Next
                        Else
                            SplitGBBom.Notches.Add(New NotchLocation)
                        End If

                        ' The original now ends at the notch point with the notch's Length, e.g.
                        ' (8,0) and 8 above, and keeps only the notches before it. These writes
                        ' must follow the after-piece's build, which reads the original end
                        ' values.
                        GBBom.BarCutAngle(1) = GBBom.Notches(i).CutAngle
                        GBBom.EndX = GBBom.Notches(i).x + GBBom.StartX
                        GBBom.EndY = GBBom.Notches(i).y + GBBom.StartY
                        GBBom.bEndSplit = True
                        GBBom.Length = GBBom.Notches(i).Length

                        Dim NewNotchList As New List(Of NotchLocation)

                        For x As Integer = 0 To i - 1
                            NewNotchList.Add(GBBom.Notches(x))
                        Next

                        GBBom.Notches = NewNotchList

                        ' ReDim Preserve grows the array by one so earlier pieces keep their
                        ' slots.
                        If SplitGBBoms Is Nothing Then
                            ReDim SplitGBBoms(0)
                        Else
                            ReDim Preserve SplitGBBoms(UBound(SplitGBBoms) + 1)
                        End If
                        SplitGBBoms(UBound(SplitGBBoms)) = SplitGBBom

                        SplitBOM = True
                        Exit For
                    End If
                Next
        End Select

        ' The after-piece is split again in turn. Each further wide checkrail notch adds another
        ' piece after this one.
        If SplitBOM Then
            SplitGrilleBarBOMAtWideCR(SplitGBBom, SplitGBBoms)
        End If

        Return SplitBOM

    End Function

    ''' <summary>
    ''' True when the values differ by strictly less than sTol, e.g. 1.00005 and 1.0 with the
    ''' default 0.0001.
    ''' </summary>
    Private Function AreSinglesEqual(ByVal sVal1 As Single, ByVal sVal2 As Single, Optional ByVal sTol As Single = 0.0001) As Boolean

        If Abs(sVal1 - sVal2) < sTol Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Function CalcLength(ByVal sx1 As Single, ByVal sy1 As Single, ByVal sx2 As Single, ByVal sy2 As Single) As Single
        ' Straight-line distance between the two points.
        Return Sqrt(((sx1 - sx2) ^ 2) + ((sy1 - sy2) ^ 2))
    End Function

    ''' <summary>
    ''' True only for straight bar types (not Arc, Customer or ElbowMullion), and only when the
    ''' point lies between the bar's draw ends and within dTolerance of its draw line. A Nothing bar
    ''' gives False.
    ''' </summary>
    Private Function IsPointOnBar(ByVal dX As Double, ByVal dY As Double, ByVal oGB As GrilleBar, Optional ByVal dTolerance As Double = -1) As Boolean

        Dim dLenFromEndToCL As Single
        Dim dBarLineLen As Single
        Dim dLenFromStartToCL As Single
        Dim bCL As Boolean = False

        If oGB IsNot Nothing AndAlso _
            oGB.GrilleBarType <> GrilleBarTypes.Arc AndAlso _
            oGB.GrilleBarType <> GrilleBarTypes.Customer AndAlso _
            oGB.GrilleBarType <> GrilleBarTypes.ElbowMullion Then

            ' -1 means use half the bar width, which GetParallelLines writes into dTolerance. If
            ' no pair is found, -1 stays and halves to -0.5, so no point passes.
            If dTolerance = -1 Then
                Me.GetParallelLines(oGB, dTolerance)
                dTolerance /= 2
            End If

            dBarLineLen = CalcLength(oGB.DrawStartX, oGB.DrawStartY, oGB.DrawEndX, oGB.DrawEndY)
            dLenFromStartToCL = CalcLength(oGB.DrawStartX, oGB.DrawStartY, dX, dY)
            dLenFromEndToCL = CalcLength(oGB.DrawEndX, oGB.DrawEndY, dX, dY)

            ' Both end distances must be below the bar length, which rules out points beyond
            ' either end along the line. For bar (0,0)-(10,0), point (11,0) is 11 from the start
            ' and fails.
            If dLenFromStartToCL < dBarLineLen And dLenFromEndToCL < dBarLineLen Then

                Dim sPerpDist As Single = Calculate_Perpendicular_Distance(oGB.DrawStartX, oGB.DrawStartY, oGB.DrawEndX, oGB.DrawEndY, dX, dY)

                ' For a bar width of 1 the tolerance is 0.5, so point (5,0.3) on bar (0,0)-(10,0)
                ' passes.
                If sPerpDist < dTolerance Then
                    bCL = True
                End If

            End If

        End If

        Return bCL

    End Function

    ''' <summary>
    ''' Gives slope m and intercept b of the line through the two points, in the form y = m*x + b.
    ''' Calculate_Perpendicular_Distance handles equal X values itself before calling.
    ''' </summary>
    Private Sub Calculate_m_b(ByVal sStartx As Single, ByVal sStarty As Single, ByVal sEndX As Single, ByVal sEndY As Single, ByRef dM As Double, ByRef dB As Double)

        Try
            dM = (sStarty - sEndY) / (sStartx - sEndX)
            dB = sStarty - (dM * sStartx)
        Catch ex As Exception
        End Try

    End Sub

    Private Function Calculate_Perpendicular_Distance(ByVal dLineStartX As Double, ByVal dLineStartY As Double, ByVal dLineEndX As Double, ByVal dLineEndY As Double, ByVal sX As Double, ByVal sY As Double) As Double

        Dim dLinef_m As Double, dLinef_b As Double
        Dim sDist As Double

        ' Vertical line: the distance is just the X gap.
        If dLineStartX = dLineEndX Then
            Return Math.Abs(sX - dLineStartX)
        End If

        Calculate_m_b(dLineStartX, dLineStartY, dLineEndX, dLineEndY, dLinef_m, dLinef_b)

        ' Point-to-line distance is |y - m*x - b| / √(m² + 1). The line is treated as unbounded,
        ' so the segment ends do not matter. Example: line (0,0)-(4,4) and point (0,2) give 2/√2 ≈
        ' 1.414.
        sDist = ((Math.Abs(sY - (dLinef_m * sX) - dLinef_b))) / Math.Sqrt(Math.Pow(dLinef_m, 2) + 1)

        Return sDist

    End Function

    ''' <summary>
    ''' GetAllRadiusRadiusConnectionPoints
    ''' </summary>
    Private Sub GetAllRadiusRadiusConnectionPoints(ByVal oRSeg0 As RadiusSegment, ByVal oRSeg1 As RadiusSegment, ByRef oPoint As Point, ByRef oPoint2 As Point)
        Dim i As Integer
        Dim dLinefLength As Double
        ' Finds where two arcs connect and writes the point to oPoint. oPoint is replaced by a new
        ' Point on entry, while oPoint2 is written only when the two full circles cross.
        oPoint = New Point
        ' Arcs sharing a centre: the connection is the first arc's start point.
        If oRSeg0.CenterX = oRSeg1.CenterX And oRSeg0.CenterY = oRSeg1.CenterY Then
            '! if center points are the same return start point of radius segment
            oPoint.X = oRSeg0.CenterX + (oRSeg0.Radius * System.Math.Cos(oRSeg0.StartAngle))
            oPoint.Y = oRSeg0.CenterY + (oRSeg0.Radius * System.Math.Sin(oRSeg0.StartAngle))
        Else
            ' Pass 0 compares the angles as given. Passes 1 and 2 add a full turn to the first or
            ' second start angle, so ends that meet across 0 rad still match.
            For i = 0 To 2
                Dim dStartAngle1, dStartAngle2 As Double
                dStartAngle1 = oRSeg0.StartAngle
                dStartAngle2 = oRSeg1.StartAngle
                If i = 1 Then
                    dStartAngle1 = dStartAngle1 + TwoPI
                ElseIf i = 2 Then
                    dStartAngle2 = dStartAngle2 + TwoPI
                End If
                ' The first arc's end angle (start + sweep) meets the second arc's start within
                ' 1/32 rad, so the connection is the first arc's end point. The ElseIf covers the
                ' reverse join and gives the first arc's start point.
                If dStartAngle1 + oRSeg0.EndAngle + 0.03125 > dStartAngle2 And dStartAngle1 + oRSeg0.EndAngle - 0.03125 < dStartAngle2 Then
                    oPoint.X = oRSeg0.CenterX + (oRSeg0.Radius * System.Math.Cos(oRSeg0.StartAngle + oRSeg0.EndAngle))
                    oPoint.Y = oRSeg0.CenterY + (oRSeg0.Radius * System.Math.Sin(oRSeg0.StartAngle + oRSeg0.EndAngle))
                ElseIf dStartAngle2 + oRSeg1.EndAngle + 0.03125 > dStartAngle1 And dStartAngle2 + oRSeg1.EndAngle - 0.03125 < dStartAngle1 Then
                    oPoint.X = oRSeg0.CenterX + (oRSeg0.Radius * System.Math.Cos(oRSeg0.StartAngle))
                    oPoint.Y = oRSeg0.CenterY + (oRSeg0.Radius * System.Math.Sin(oRSeg0.StartAngle))
                Else
                    ' Neither end join matched, so the full circles are intersected, with d the
                    ' distance between centres.
                    dLinefLength = Math.Sqrt(Math.Pow(oRSeg0.CenterX - oRSeg1.CenterX, 2) + Math.Pow(oRSeg0.CenterY - oRSeg1.CenterY, 2))
                    If dLinefLength > oRSeg0.Radius + oRSeg1.Radius Then
                        ' Circles that are apart by at most 1/32 beyond touching give the point on
                        ' the first circle facing the second centre.
                        If dLinefLength <= (oRSeg0.Radius + oRSeg1.Radius + 0.03125F) Then
                            Dim dAngle As Double = GetAngle(oRSeg0.CenterX, oRSeg0.CenterY, oRSeg1.CenterX, oRSeg1.CenterY)
                            oPoint.X = oRSeg0.CenterX + (oRSeg0.Radius * System.Math.Cos(dAngle))
                            oPoint.Y = oRSeg0.CenterY + (oRSeg0.Radius * System.Math.Sin(dAngle))
                        End If
                    ElseIf dLinefLength >= Math.Abs(oRSeg0.Radius - oRSeg1.Radius) Then
                        ' Circle intersection: dDistToMid is the distance from the first centre to
                        ' the chord's midpoint, and dHalfChord is half the chord. Example: centres
                        ' (0,0) and (4,0) with radii 3 and 3 give 2 and √5, so the points are
                        ' (2,-2.236) and (2,2.236).
                        Dim dDistToMid As Double = ((oRSeg0.Radius ^ 2) - (oRSeg1.Radius ^ 2) + (dLinefLength ^ 2)) / (2 * dLinefLength)
                        Dim oMidPoint As New Point
                        oMidPoint.X = oRSeg0.CenterX + ((dDistToMid * (oRSeg1.CenterX - oRSeg0.CenterX)) / dLinefLength)
                        oMidPoint.Y = oRSeg0.CenterY + ((dDistToMid * (oRSeg1.CenterY - oRSeg0.CenterY)) / dLinefLength)

                        Dim dHalfChord As Double = System.Math.Sqrt((oRSeg0.Radius ^ 2) - (dDistToMid ^ 2))

                        Dim oPoint1, oOtherPoint As New Point

                        oPoint1.X = oMidPoint.X + ((dHalfChord * (oRSeg1.CenterY - oRSeg0.CenterY)) / dLinefLength)
                        oPoint1.Y = oMidPoint.Y - ((dHalfChord * (oRSeg1.CenterX - oRSeg0.CenterX)) / dLinefLength)
                        oOtherPoint.X = oMidPoint.X - ((dHalfChord * (oRSeg1.CenterY - oRSeg0.CenterY)) / dLinefLength)
                        oOtherPoint.Y = oMidPoint.Y + ((dHalfChord * (oRSeg1.CenterX - oRSeg0.CenterX)) / dLinefLength)

                        oPoint = oPoint1
                        oPoint2 = oOtherPoint
                    End If
                End If
                ' The loop stops only once oPoint has both coordinates positive. Otherwise the
                ' next pass retries, and the point from the latest pass that set one is what comes
                ' back.
                If oPoint.X > 0 And oPoint.Y > 0 Then
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Function IsPointOnArc(ByVal RadSeg As RadiusSegment, ByVal oPoint As Point) As Boolean

        ' True when the point is within 0.0001 of the circle and its angle about the centre falls
        ' inside the arc's sweep.
        Dim bPointOnArc As Boolean = False
        Dim dPrecision As Double = 0.0001
        Dim dX As Double
        Dim dStartAngle As Double
        Dim dEndAngle As Double

        dX = Math.Sqrt(Math.Pow(RadSeg.CenterX - oPoint.X, 2) + Math.Pow(RadSeg.CenterY - oPoint.Y, 2))

        If Math.Abs(dX - RadSeg.Radius) <= dPrecision Then
            Dim dAngle As Double = GetAngle(RadSeg.CenterX, RadSeg.CenterY, oPoint.X, oPoint.Y)
            dStartAngle = RadSeg.StartAngle
            dEndAngle = RadSeg.EndAngle
            ' A negative sweep is turned into the same arc with a positive sweep starting at its
            ' other end.
            If dEndAngle < 0 Then
                dStartAngle = dStartAngle + dEndAngle
                dEndAngle = Math.Abs(dEndAngle)
            End If
            If dAngle >= dStartAngle - dPrecision Then
                If dAngle <= (dStartAngle + dEndAngle) + dPrecision Then
                    bPointOnArc = True
                End If
            Else
                ' A point whose angle is below the start is tried one full turn higher, to catch
                ' arcs that run past 2π. Example: start 5.5 and sweep 1.5; a point at 0.2 rad
                ' becomes 6.48, which lies inside 5.5 to 7.0.
                dAngle = dAngle + TwoPI
                If dAngle >= dStartAngle - dPrecision Then
                    If dAngle <= (dStartAngle + dEndAngle) + dPrecision Then
                        bPointOnArc = True
                    End If
                End If
            End If
        End If
        Return bPointOnArc

    End Function

    ''' <summary>
    ''' GetArcWidthHeight
    ''' </summary>
    ''' <returns>RadiusBox</returns>
    Private Function GetArcWidthHeight(ByVal CenterX As Single, ByVal CenterY As Single, ByVal Radius As Single, ByVal StartAngle As Double, ByVal ArcAngle As Double) As RadiusBox

        ' Returns the arc's bounding box, with StartPoint holding the minimum X and Y and EndPoint
        ' the maximum. Each side is the circle's extreme when the arc passes that direction (π
        ' left, 0 right, 3π/2 bottom, π/2 top). Otherwise it is the arc end angularly nearest that
        ' direction. Example: centre (0,0), radius 1, start 0 and sweep π/2 give a box from (0,0)
        ' to (1,1).
        Dim ReturnRadBox As RadiusBox
        Dim TempPoint As Point
        Dim EndX As Double
        Dim EndY As Double
        Dim StartX As Double
        Dim StartY As Double
        Dim QuadAngle As Double
        Dim EndAngle2 As Double
        Dim DistanceCalc1 As Double
        Dim DistanceCalc2 As Double

        'correct angle problem
        If ArcAngle < 0 Then
            StartAngle += ArcAngle
            ArcAngle = Math.Abs(ArcAngle)
        End If

        EndAngle2 = StartAngle + ArcAngle

        ' A negative start is lifted by a full turn. An end past 2π by more than one degree wraps,
        ' and one within a degree is held at 2π. After this, EndAngle2 < StartAngle marks an arc
        ' that crosses 0 rad.
        If StartAngle < 0 Then
            StartAngle = TwoPI + StartAngle
        End If
        If EndAngle2 > TwoPI Then
            If EndAngle2 > TwoPI + (Math.PI / 180) Then
                EndAngle2 = EndAngle2 - TwoPI
            Else
                EndAngle2 = TwoPI
            End If
        End If

        'find X coords.
        If StartAngle <= Math.PI And EndAngle2 >= Math.PI Then
            StartX = CenterX - Radius
        Else
            DistanceCalc1 = Math.Abs(Math.PI - StartAngle)
            DistanceCalc2 = Math.Abs(Math.PI - EndAngle2)
            If DistanceCalc1 < DistanceCalc2 Then
                QuadAngle = DistanceCalc1
            Else
                QuadAngle = DistanceCalc2
            End If
            ' The left edge uses the end nearest π: x = CenterX - Radius*cos(that angular
            ' distance).
            StartX = CenterX - (Radius * System.Math.Cos(QuadAngle))
        End If
        If StartAngle >= EndAngle2 And EndAngle2 <= (Math.PI / 2) Then
            EndX = CenterX + Radius
        Else
            If StartAngle > Math.PI Then
                DistanceCalc1 = TwoPI - StartAngle
            Else
                DistanceCalc1 = StartAngle
            End If
            If EndAngle2 > Math.PI Then
                DistanceCalc2 = TwoPI - EndAngle2
            Else
                DistanceCalc2 = EndAngle2
            End If
            If DistanceCalc1 < DistanceCalc2 Then
                QuadAngle = DistanceCalc1
            Else
                QuadAngle = DistanceCalc2
            End If
            EndX = CenterX + (Radius * System.Math.Cos(QuadAngle))
        End If

        'find Y coords.
        If StartAngle <= (3 * Math.PI / 2) And (EndAngle2 > (3 * Math.PI / 2) Or EndAngle2 < StartAngle) Then
            StartY = CenterY - Radius
        Else
            If StartAngle < Math.PI / 2 Then
                DistanceCalc1 = (Math.PI / 2) + StartAngle
            ElseIf StartAngle > (3 * Math.PI / 2) Then
                DistanceCalc1 = StartAngle - (3 * Math.PI / 2)
            Else
                DistanceCalc1 = (TwoPI) - ((StartAngle) - (Math.PI / 2))
            End If
            If EndAngle2 < Math.PI / 2 Then
                DistanceCalc2 = (Math.PI / 2) + EndAngle2
            ElseIf EndAngle2 > (3 * Math.PI / 2) Then
                DistanceCalc2 = EndAngle2 - (3 * Math.PI / 2)
            Else
                DistanceCalc2 = (3 * Math.PI / 2) - EndAngle2
            End If
            If DistanceCalc1 < DistanceCalc2 Then
                QuadAngle = DistanceCalc1
            Else
                QuadAngle = DistanceCalc2
            End If
            ' The y of a point at angle θ is CenterY + Radius*sin θ. That equals CenterY -
            ' Radius*cos of θ's distance from 3π/2, which is why the bottom uses cos.
            StartY = CenterY - (Radius * System.Math.Cos(QuadAngle))
        End If
        If (StartAngle <= (Math.PI / 2) Or (StartAngle > EndAngle2 And EndAngle2 <= (Math.PI / 2))) And EndAngle2 >= Math.PI / 2 Then
            EndY = CenterY + Radius
        Else
            If StartAngle <= Math.PI / 2 Then
                DistanceCalc1 = (Math.PI / 2) - StartAngle
            ElseIf StartAngle >= (3 * Math.PI / 2) Then
                DistanceCalc1 = (5 * Math.PI / 2) - StartAngle
            Else
                DistanceCalc1 = StartAngle - (Math.PI / 2)
            End If
            If EndAngle2 <= Math.PI / 2 Then
                DistanceCalc2 = (Math.PI / 2) - EndAngle2
            ElseIf EndAngle2 >= (3 * Math.PI / 2) Then
                DistanceCalc2 = (5 * Math.PI / 2) - EndAngle2
            Else
                DistanceCalc2 = EndAngle2 - (Math.PI / 2)
            End If
            If DistanceCalc1 < DistanceCalc2 Then
                QuadAngle = DistanceCalc1
            Else
                QuadAngle = DistanceCalc2
            End If
            ' The top mirrors the bottom around π/2: CenterY + Radius*cos of the nearest end's
            ' distance from π/2.
            EndY = CenterY + (Radius * System.Math.Cos(QuadAngle))
        End If

        TempPoint = New Point
        TempPoint.X = StartX
        TempPoint.Y = StartY
        ReturnRadBox.StartPoint = TempPoint

        TempPoint = New Point
        TempPoint.X = EndX
        TempPoint.Y = EndY
        ReturnRadBox.EndPoint = TempPoint

        Return ReturnRadBox

    End Function

    Private Function IsPointOnLine(ByVal LineSeg As LineSegment, ByVal oPoint As Point) As Boolean

        ' True when the point lies on the segment within 0.0001. The point is checked first
        ' against the unbounded line, then against the segment's extent from its start.
        Dim bLine As Boolean = False
        Dim dPrecision As Double = 0.0001
        Dim dLineYIntercept, dLineSlope, dY As Double

        If Math.Abs(LineSeg.EndX - LineSeg.StartX) < dPrecision Then
            ' Near-vertical segment: the distance is the X gap from the line.
            dY = Math.Abs(LineSeg.EndX - oPoint.X)
        Else
            dLineSlope = (LineSeg.EndY - LineSeg.StartY) / (LineSeg.EndX - LineSeg.StartX)
            ' The intercept b = (x2*y1 - x1*y2)/(x2 - x1) is the same line as b = y1 - m*x1,
            ' written without using the slope.
            dLineYIntercept = ((LineSeg.EndX * LineSeg.StartY) - (LineSeg.StartX * LineSeg.EndY)) / (LineSeg.EndX - LineSeg.StartX)
            dY = Math.Abs(oPoint.Y - (dLineSlope * oPoint.X) - dLineYIntercept) / Math.Sqrt(Math.Pow(dLineSlope, 2) + 1)
        End If

        If dY < dPrecision Then

            Dim dAngle As Double = GetAngle(LineSeg)
            Dim dPointAngle As Double = GetAngle(LineSeg.StartX, LineSeg.StartY, oPoint.X, oPoint.Y)
            ' When the direction from the start to the point matches the segment's direction, the
            ' point counts only if it is no farther than the segment's length. For segment
            ' (0,0)-(4,0), point (3,0) passes and (5,0) fails.
            If Math.Abs(dAngle - dPointAngle) < dPrecision Then
                Dim dLineLength As Double = Math.Sqrt((Math.Pow(LineSeg.StartX - LineSeg.EndX, 2) + Math.Pow(LineSeg.StartY - LineSeg.EndY, 2)))
                Dim dDistance As Double = Math.Sqrt((Math.Pow(LineSeg.StartX - oPoint.X, 2) + Math.Pow(LineSeg.StartY - oPoint.Y, 2)))
                If dDistance > -1 * dPrecision Then
                    If dDistance <= dLineLength + dPrecision Then
                        bLine = True
                    End If
                End If
            Else
                ' Otherwise the point counts only within 0.0001 of the start, so (-1,0) against
                ' segment (0,0)-(4,0) fails.
                Dim dDistance As Double = Math.Sqrt((Math.Pow(LineSeg.StartX - oPoint.X, 2) + Math.Pow(LineSeg.StartY - oPoint.Y, 2)))
                If dDistance <= dPrecision Then
                    bLine = True
                End If
            End If

        End If

        Return bLine

    End Function

End Class
