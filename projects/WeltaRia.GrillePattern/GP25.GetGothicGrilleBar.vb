' Builds Gothic grille bar lists by merging the bars that several glass outlines give for the same
' centre, and works out cut lengths, joint angles and boxes for a closed ring of line and arc
' component segments. Both GetGothicGrilleBar overloads take the main glass's bar list as the
' base. They overlay, bar by bar and by index, the segments and draw points from the internal,
' surround, spacer and exterior-grille glass, skipping any overlay whose bar count differs. They
' then derive each bar's start angle and sweep from its final draw points. CalcCompLengths copies
' and trims the ring, drops side pieces with no usable connection, sets joinery angles between
' neighbours, places connection points from the settings, measures each piece and stores the
' overall box on element 0. It recurses while pieces of non-positive length are removed, and uses
' GetArcWidthHeight for each arc's extent.
Partial Public Class GP25
    Inherits clsGrillePattern

    ''' <summary>
    ''' Overlays run in a fixed order (internal thickness, surround glass, spacer glass, exterior
    ''' grille), and later steps overwrite what earlier ones set on the same bar. Each overlay pairs
    ''' bars by index and is skipped whole when its list length differs from the base list.
    ''' </summary>
    Public Function GetGothicGrilleBar(ByVal pointX As Single, ByVal pointY As Single, ByVal centerX As Single, ByVal centerY As Single, ByVal barThickness As Single, ByVal dDirection As Glass.Direction, ByVal gType As Glass.Gothic, ByVal oGlass As Glass, ByVal oSurroundGlass As Glass, ByVal oSpacerGlass As Glass, ByRef JoineryType As JoineryInfo) As GrilleBarList
        Dim i As Integer
        Dim oGrilleBar As GrilleBar
        Dim GB As GrilleBarList
        Dim GBS As GrilleBarList
        Dim GBISegs As GrilleBarList
        Dim dEndRad As Double
        Dim dStartRad As Double

        'Get Loc Bar
        If JoineryType.InternalGrilles.BarThickness > 0 Then
            ' Both calls share centre, direction and type and differ only in thickness, so their
            ' bars are paired by index below.
            GB = oGlass.GetGothicGrilleBar(pointX, pointY, centerX, centerY, barThickness, dDirection, gType)
            'Get Values for the Internal Loc GB
            GBISegs = oGlass.GetGothicGrilleBar(pointX, pointY, centerX, centerY, JoineryType.InternalGrilles.BarThickness, dDirection, gType)

            ' When the two lengths differ, no bar gets internal segments from this step.
            If GB.Count = GBISegs.Count Then
                For i = 0 To GBISegs.Count - 1
                    ' Unlike the sprLineBar overload, this copies even an empty segment list, so a
                    ' bar can end up with an empty internal list.
                    GB(i).GrilleBarSegmentsInternal = GBISegs(i).GrilleBarSegments
                Next i
            End If

        Else
            GB = oGlass.GetGothicGrilleBar(pointX, pointY, centerX, centerY, barThickness, dDirection, gType)
        End If

        ' The surround glass replaces both the outline segments and the four draw coordinates, so
        ' the angles computed at the end follow the surround glass whenever its bar count matches.
        If Not oSurroundGlass Is Nothing Then
            GBS = oSurroundGlass.GetGothicGrilleBar(pointX, pointY, centerX, centerY, barThickness, dDirection, gType)
            If GB.Count = GBS.Count Then
                For i = 0 To GBS.Count - 1
                    GB(i).GrilleBarSegments = GBS(i).GrilleBarSegments
                    GB(i).DrawStartY = GBS(i).DrawStartY
                    GB(i).DrawEndY = GBS(i).DrawEndY
                    GB(i).DrawStartX = GBS(i).DrawStartX
                    GB(i).DrawEndX = GBS(i).DrawEndX
                Next i
            End If
        End If

        ' When this passes, the spacer glass's internal-thickness segments replace those set
        ' above, but only for bars where the spacer result has segments.
        If JoineryType.InternalGrilles.BarThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength And Not oSpacerGlass Is Nothing Then
            'Internal GL Bar Include Here
            GBS = oSpacerGlass.GetGothicGrilleBar(pointX, pointY, centerX, centerY, JoineryType.InternalGrilles.BarThickness, dDirection, gType)
            If GB.Count = GBS.Count Then
                For i = 0 To GBS.Count - 1
                    If GBS(i).GrilleBarSegments.Count > 0 Then
                        GB(i).GrilleBarSegmentsInternal = GBS(i).GrilleBarSegments
                    End If
                Next i
            End If
        End If

        ' Exterior bars go to GrilleBarSegmentsAirSpace, cut from the exterior grille's own glass
        ' when DrawToCutLength is set and that glass exists, otherwise from the main glass at the
        ' exterior thickness.
        If JoineryType.ExteriorGrilles.DrawGrilleBars Then
            If JoineryType.ExteriorGrilles.DrawToCutLength And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                GBS = JoineryType.ExteriorGrilles.Glass.GetGothicGrilleBar(pointX, pointY, centerX, centerY, _
                    JoineryType.ExteriorGrilles.BarThickness, dDirection, gType)
            Else
                GBS = oGlass.GetGothicGrilleBar(pointX, pointY, centerX, centerY, JoineryType.ExteriorGrilles.BarThickness, dDirection, gType)
            End If
            If GB.Count = GBS.Count Then
                For i = 0 To GBS.Count - 1
                    If GBS(i).GrilleBarSegments.Count > 0 Then
                        GB(i).GrilleBarSegmentsAirSpace = GBS(i).GrilleBarSegments
                    End If
                Next i
            End If
        End If
        ' The angle pass runs last so that it sees any draw points replaced by the surround glass.
        For Each oGrilleBar In GB
            dStartRad = GetAngle(oGrilleBar.CenterX, oGrilleBar.CenterY, oGrilleBar.DrawStartX, oGrilleBar.DrawStartY)
            dEndRad = GetAngle(oGrilleBar.CenterX, oGrilleBar.CenterY, oGrilleBar.DrawEndX, oGrilleBar.DrawEndY)
            oGrilleBar.StartRad = dStartRad
            ' EndRad holds the sweep from start to end, not an absolute angle: a start at 0.5 rad
            ' and an end at 2.0 rad store StartRad 0.5 and EndRad 1.5.
            oGrilleBar.EndRad = dEndRad - dStartRad
        Next

        Return GB
    End Function

    ''' <summary>
    ''' Same merge as the overload above, with sprLineBar passed to every glass call; here the
    ''' internal-thickness step copies only non-empty segment lists, in line with the spacer and
    ''' exterior steps.
    ''' </summary>
    Public Function GetGothicGrilleBar(ByVal pointX As Single, ByVal pointY As Single, ByVal centerX As Single, _
                                       ByVal centerY As Single, ByVal barThickness As Single, ByVal dDirection As Glass.Direction, _
                                       ByVal gType As Glass.Gothic, ByVal sprLineBar As LineSegment, ByVal oGlass As Glass, _
                                       ByVal oSurroundGlass As Glass, ByVal oSpacerGlass As Glass, ByRef JoineryType As JoineryInfo) As GrilleBarList
        Dim i As Integer
        Dim oGrilleBar As GrilleBar
        Dim GB As GrilleBarList
        Dim GBS As GrilleBarList
        Dim GBISegs As GrilleBarList
        Dim dEndRad As Double
        Dim dStartRad As Double

        'Get Loc Bar
        If JoineryType.InternalGrilles.BarThickness > 0 Then
            ' This is the base list; every later step pairs its results with these bars by index.
            GB = oGlass.GetGothicGrilleBar(pointX, pointY, centerX, centerY, barThickness, dDirection, gType, sprLineBar)
            'Get Values for the Internal Loc GB
            GBISegs = oGlass.GetGothicGrilleBar(pointX, pointY, centerX, centerY, JoineryType.InternalGrilles.BarThickness, dDirection, gType, sprLineBar)
            If GB.Count = GBISegs.Count Then
                For i = 0 To GBISegs.Count - 1
                    If GBISegs(i).GrilleBarSegments.Count > 0 Then
                        GB(i).GrilleBarSegmentsInternal = GBISegs(i).GrilleBarSegments
                    End If
                Next i
            End If

        Else
            GB = oGlass.GetGothicGrilleBar(pointX, pointY, centerX, centerY, barThickness, dDirection, gType, sprLineBar)
        End If

        ' As in the other overload, the surround glass overwrites segments and draw points before
        ' the angle pass reads them.
        If Not oSurroundGlass Is Nothing Then
            GBS = oSurroundGlass.GetGothicGrilleBar(pointX, pointY, centerX, centerY, barThickness, dDirection, gType, sprLineBar)
            If GB.Count = GBS.Count Then
                For i = 0 To GBS.Count - 1
                    GB(i).GrilleBarSegments = GBS(i).GrilleBarSegments
                    GB(i).DrawStartY = GBS(i).DrawStartY
                    GB(i).DrawEndY = GBS(i).DrawEndY
                    GB(i).DrawStartX = GBS(i).DrawStartX
                    GB(i).DrawEndX = GBS(i).DrawEndX
                Next i
            End If
        End If

        If JoineryType.InternalGrilles.BarThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength And Not oSpacerGlass Is Nothing Then
            'Internal GL Bar Include Here
            GBS = oSpacerGlass.GetGothicGrilleBar(pointX, pointY, centerX, centerY, JoineryType.InternalGrilles.BarThickness, dDirection, gType, sprLineBar)
            If GB.Count = GBS.Count Then
                For i = 0 To GBS.Count - 1
                    If GBS(i).GrilleBarSegments.Count > 0 Then
                        GB(i).GrilleBarSegmentsInternal = GBS(i).GrilleBarSegments
                    End If
                Next i
            End If
        End If

        If JoineryType.ExteriorGrilles.DrawGrilleBars Then
            If JoineryType.ExteriorGrilles.DrawToCutLength And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                GBS = JoineryType.ExteriorGrilles.Glass.GetGothicGrilleBar(pointX, pointY, centerX, _
                    centerY, JoineryType.ExteriorGrilles.BarThickness, dDirection, gType, sprLineBar)
            Else
                GBS = oGlass.GetGothicGrilleBar(pointX, pointY, centerX, centerY, JoineryType.ExteriorGrilles. _
                                                BarThickness, dDirection, gType, sprLineBar)
            End If
            If GB.Count = GBS.Count Then
                For i = 0 To GBS.Count - 1
                    If GBS(i).GrilleBarSegments.Count > 0 Then
                        GB(i).GrilleBarSegmentsAirSpace = GBS(i).GrilleBarSegments
                    End If
                Next i
            End If
        End If

        For Each oGrilleBar In GB
            dStartRad = GetAngle(oGrilleBar.CenterX, oGrilleBar.CenterY, oGrilleBar.DrawStartX, oGrilleBar.DrawStartY)
            dEndRad = GetAngle(oGrilleBar.CenterX, oGrilleBar.CenterY, oGrilleBar.DrawEndX, oGrilleBar.DrawEndY)
            oGrilleBar.StartRad = dStartRad
            ' Stores the sweep, end angle minus start angle, in EndRad.
            oGrilleBar.EndRad = dEndRad - dStartRad
        Next

        Return GB
    End Function

    ''' <summary>
    ''' The neighbour before index 0 is the last element and the one after the last is index 0, so
    ''' the array is handled as a closed loop. Both parameters are ByRef: the input array gets its
    ''' Seg, LineSeg and RadSeg fields made consistent, and CS may gain per-side settings. Pieces
    ''' are measured as projected length for lines and outside-radius arc length for arcs.
    ''' </summary>
    Private Function CalcCompLengths(ByRef oCompSegs() As CompSegment, ByRef CS As CompSettings) As CompSegment()
        Dim i As Integer
        Dim cSeg As CompSegment
        Dim oLineSegs(1) As LineSegment
        Dim oLineSeg As LineSegment
        Dim oPoint As Point
        Dim dA As Double
        Dim dB As Double
        Dim dC As Double
        Dim oRadSegs(1) As RadiusSegment
        Dim oRadSeg As RadiusSegment
        Dim oCompSegs2() As CompSegment
        Dim oTempSegs() As CompSegment
        Dim iItems As Integer
        Dim aPoints(1) As Single
        Dim dAngle As Double
        Dim bFound As Boolean
        Dim aMaxes() As Integer
        Dim iMax As Integer
        Dim MinY As Single
        Dim MinX As Single
        Dim MaxY As Single
        Dim MaxX As Single
        Dim StartY As Single
        Dim StartX As Single
        Dim EndY As Single
        Dim EndX As Single
        Dim oCompSeg As CompSegment
        Dim iNext As Integer
        Dim dRadiusBeta As Double
        Dim dStartAngle As Double
        Dim dEndAngle As Double
        Dim dArcAngle As Double

        'Orientation Types Are
        'LeftSide
        'RightSide
        'Sill
        'Head
        'None
        ReDim oCompSegs2(UBound(oCompSegs))

        ' Later steps read Seg on every kept element, so each element must have Seg, LineSeg or
        ' RadSeg set, and Seg is used first when present. The copy gets newly built geometry
        ' objects, so trimming the copy does not move the caller's segments.
        For i = 0 To UBound(oCompSegs)
            oCompSegs2(i).Orientation = oCompSegs(i).Orientation
            If Not oCompSegs(i).Seg Is Nothing Then
                If oCompSegs(i).Seg.SegmentType = SegmentTypes.Line Then
                    oLineSeg = CType(oCompSegs(i).Seg, LineSegment)
                    oCompSegs2(i).LineSeg = New LineSegment(oLineSeg.StartX, oLineSeg.StartY, oLineSeg.EndX, oLineSeg.EndY)
                    oCompSegs2(i).Seg = oCompSegs2(i).LineSeg
                    ' Fills the caller's LineSeg from Seg so both fields refer to the same line.
                    oCompSegs(i).LineSeg = CType(oCompSegs(i).Seg, LineSegment)
                Else
                    oRadSeg = CType(oCompSegs(i).Seg, RadiusSegment)
                    oCompSegs2(i).RadSeg = New RadiusSegment(oRadSeg.Radius, oRadSeg.CenterX, oRadSeg.CenterY, _
                        oRadSeg.StartAngle, oRadSeg.EndAngle)
                    oCompSegs2(i).Seg = oCompSegs2(i).RadSeg
                    oCompSegs(i).RadSeg = CType(oCompSegs(i).Seg, RadiusSegment)
                End If
            ElseIf Not oCompSegs(i).LineSeg Is Nothing Then
                oCompSegs2(i).LineSeg = New LineSegment(oCompSegs(i).LineSeg.StartX, oCompSegs(i).LineSeg.StartY, oCompSegs(i).LineSeg.EndX, oCompSegs(i).LineSeg.EndY)
                oCompSegs2(i).Seg = oCompSegs2(i).LineSeg
                oCompSegs(i).Seg = oCompSegs(i).LineSeg
            ElseIf Not oCompSegs(i).RadSeg Is Nothing Then
                oCompSegs2(i).RadSeg = New RadiusSegment(oCompSegs(i).RadSeg.Radius, oCompSegs(i).RadSeg.CenterX, _
                    oCompSegs(i).RadSeg.CenterY, oCompSegs(i).RadSeg.StartAngle, oCompSegs(i).RadSeg.EndAngle)
                oCompSegs2(i).Seg = oCompSegs2(i).RadSeg
                oCompSegs(i).Seg = oCompSegs(i).RadSeg
            End If
        Next i

        'Trim the Segments so that end points overlap
        TrimSegments(oCompSegs2)

        ' Collects the indexes of LeftSide or RightSide pieces whose connection to the previous or
        ' next piece comes back with a NaN coordinate. A piece can be listed twice, once per end,
        ' which the removal loop accepts because it only tests membership.
        iItems = 0
        For i = 0 To UBound(oCompSegs2)
            If oCompSegs2(i).Orientation = CSOrientation.LeftSide Or oCompSegs2(i).Orientation = CSOrientation.RightSide Then
                If i > 0 Then  'Get end Loc of prev
                    ' At index 0 the previous piece is the last one, which closes the loop.
                    oPoint = GetConnectionLoc(oCompSegs2(i - 1), oCompSegs2(i), 0, 0)
                Else
                    oPoint = GetConnectionLoc(oCompSegs2(UBound(oCompSegs2)), oCompSegs2(i), 0, 0)
                End If
                If Not oPoint Is Nothing Then
                    ' A Nothing result is not flagged; only a returned point with NaN X or Y marks
                    ' the piece.
                    If Single.IsNaN(oPoint.X) Or Single.IsNaN(oPoint.Y) Then
                        ReDim Preserve aMaxes(iItems)
                        aMaxes(iItems) = i
                        iItems = iItems + 1
                    End If
                End If
                ' At the last index the next piece is index 0.
                If i < UBound(oCompSegs2) Then  'Get Start Loc of next item
                    oPoint = GetConnectionLoc(oCompSegs2(i), oCompSegs2(i + 1), 0, 0)
                Else
                    oPoint = GetConnectionLoc(oCompSegs2(i), oCompSegs2(0), 0, 0)
                End If
                If Not oPoint Is Nothing Then
                    If Single.IsNaN(oPoint.X) Or Single.IsNaN(oPoint.Y) Then
                        ReDim Preserve aMaxes(iItems)
                        aMaxes(iItems) = i
                        iItems = iItems + 1
                    End If
                End If
            End If
        Next i

        ' Rebuilds the array without the flagged indexes; with nothing flagged, oCompSegs2 stays
        ' as it is.
        ReDim oTempSegs(0)
        iNext = 0
        If iItems > 0 Then  'There is at least one CompItem with 2 parallel Lines, so remove them
            For i = 0 To UBound(oCompSegs2)
                bFound = True
                For iMax = 0 To UBound(aMaxes)
                    If aMaxes(iMax) = i Then
                        bFound = False
                    End If
                Next iMax
                If bFound Then
                    ReDim Preserve oTempSegs(iNext)
                    oTempSegs(iNext) = oCompSegs2(i)
                    iNext = iNext + 1
                End If
            Next i
            ' From here on oCompSegs2 is a new, shorter local array, and the caller's oCompSegs
            ' keeps every piece.
            oCompSegs2 = oTempSegs
        End If

        For i = 0 To UBound(oCompSegs2)
            ' -1 marks both cut angles as unset, and this method assigns them nowhere else.
            oCompSegs2(i).StartCutAngle = -1
            oCompSegs2(i).EndCutAngle = -1
            ' LineSeg or RadSeg is set again from Seg so the code below can read the typed field.
            If oCompSegs2(i).Seg.SegmentType = SegmentTypes.Line Then
                oCompSegs2(i).LineSeg = CType(oCompSegs2(i).Seg, LineSegment)
            Else
                oCompSegs2(i).RadSeg = CType(oCompSegs2(i).Seg, RadiusSegment)
                ' The sign of an arc's EndAngle picks which way the head offsets go. With radius
                ' 20, HeadO 1 and HeadT 2, a positive EndAngle gives OSRadius 23 and ISRadius 21,
                ' and any other value, 0 included, gives 17 and 19.
                If oCompSegs2(i).RadSeg.EndAngle > 0 Then
                    oCompSegs2(i).OSRadius = oCompSegs2(i).RadSeg.Radius + CS.HeadO + CS.HeadT
                    oCompSegs2(i).ISRadius = oCompSegs2(i).RadSeg.Radius + CS.HeadO
                Else
                    oCompSegs2(i).OSRadius = oCompSegs2(i).RadSeg.Radius - CS.HeadO - CS.HeadT
                    oCompSegs2(i).ISRadius = oCompSegs2(i).RadSeg.Radius - CS.HeadO
                End If
            End If
            ' iNext is reused here as the index of the previous piece, wrapping to the last at
            ' index 0.
            If i = 0 Then   'Get Prev Comp Seg
                iNext = UBound(oCompSegs2)
            Else
                iNext = i - 1
            End If
            oCompSeg = oCompSegs2(iNext)
            If oCompSegs2(i).Seg.SegmentType = SegmentTypes.Line And oCompSeg.Seg.SegmentType = SegmentTypes.Line Then
                oLineSegs(0) = CType(oCompSeg.Seg, LineSegment)
                oLineSegs(1) = oCompSegs2(i).LineSeg
                'Get Sides of Triangle
                dA = Math.Sqrt((oLineSegs(0).StartX - oLineSegs(0).EndX) ^ 2 + _
                    (oLineSegs(0).StartY - oLineSegs(0).EndY) ^ 2)
                dB = Math.Sqrt((oLineSegs(1).StartX - oLineSegs(1).EndX) ^ 2 + _
                    (oLineSegs(1).StartY - oLineSegs(1).EndY) ^ 2)
                ' dC runs from the previous line's start to this line's end, so, with the lines
                ' meeting end to start, the cosine law gives the angle at their shared corner.
                ' Example: (0,0)-(0,10) then (0,10)-(10,10) gives dA 10, dB 10 and dC 14.14, a
                ' cosine of 0 and an angle of π/2.
                dC = Math.Sqrt((oLineSegs(0).StartX - oLineSegs(1).EndX) ^ 2 + _
                    (oLineSegs(0).StartY - oLineSegs(1).EndY) ^ 2)
                'Get the Joinery Angle, Cos Law
                dAngle = Math.Acos((dA ^ 2 + dB ^ 2 - dC ^ 2) / (2 * dA * dB))
                ' The same corner angle is this piece's start angle and the previous piece's end
                ' angle; where two arcs meet, both are left untouched.
                oCompSegs2(i).JoineryStartAngle = dAngle
                oCompSegs2(iNext).JoineryEndAngle = dAngle
            ElseIf oCompSegs2(i).Seg.SegmentType = SegmentTypes.Line Or _
                oCompSeg.Seg.SegmentType = SegmentTypes.Line Then
                ' For a line meeting an arc, the triangle is the line plus the two distances from
                ' the arc centre to the line's ends.
                If oCompSegs2(i).Seg.SegmentType = SegmentTypes.Radius Then
                    oRadSegs(0) = CType(oCompSegs2(i).Seg, RadiusSegment)
                    oLineSegs(0) = CType(oCompSeg.Seg, LineSegment)
                Else
                    oRadSegs(0) = CType(oCompSeg.Seg, RadiusSegment)
                    oLineSegs(0) = CType(oCompSegs2(i).Seg, LineSegment)
                End If
                'Get Sides of Triangle
                dA = Math.Sqrt((oLineSegs(0).StartX - oLineSegs(0).EndX) ^ 2 + _
                               (oLineSegs(0).StartY - oLineSegs(0).EndY) ^ 2)
                If oCompSegs2(i).Seg.SegmentType = SegmentTypes.Radius Then
                    dB = Math.Sqrt((oRadSegs(0).CenterX - oLineSegs(0).EndX) ^ 2 + _
                        (oRadSegs(0).CenterY - oLineSegs(0).EndY) ^ 2)
                    dC = Math.Sqrt((oRadSegs(0).CenterX - oLineSegs(0).StartX) ^ 2 + _
                        (oRadSegs(0).CenterY - oLineSegs(0).StartY) ^ 2)
                    'Get the Joinery Angle, Cos Law
                    dAngle = Math.Acos((dA ^ 2 + dB ^ 2 - dC ^ 2) / (2 * dA * dB))
                    ' The cosine law gives the angle at the line end that meets the arc, between
                    ' the line and the radius to that end. The arc's tangent is perpendicular to
                    ' that radius, so adding it to or taking it from π/2 turns it into an angle
                    ' against the tangent, the choice set by which side of π/2 the end lies as
                    ' seen from the centre.
                    dRadiusBeta = GetAngle(oRadSegs(0).CenterX, oRadSegs(0).CenterY, oLineSegs(0).EndX, oLineSegs(0).EndY)
                    If dRadiusBeta > 1.5707963267948966 Then
                        dAngle = 1.5707963267948966 + dAngle
                    Else
                        dAngle = 1.5707963267948966 - dAngle
                    End If
                Else
                    dB = Math.Sqrt((oRadSegs(0).CenterX - oLineSegs(0).StartX) ^ 2 + _
                        (oRadSegs(0).CenterY - oLineSegs(0).StartY) ^ 2)
                    dC = Math.Sqrt((oRadSegs(0).CenterX - oLineSegs(0).EndX) ^ 2 + _
                        (oRadSegs(0).CenterY - oLineSegs(0).EndY) ^ 2)
                    'Get the Joinery Angle, Cos Law
                    dAngle = Math.Acos((dA ^ 2 + dB ^ 2 - dC ^ 2) / (2 * dA * dB))
                    ' Mirror case: this piece is the line, so its start meets the previous arc,
                    ' the angle is taken at the line's start, and the π/2 adjustment is reversed.
                    dRadiusBeta = GetAngle(oRadSegs(0).CenterX, oRadSegs(0).CenterY, oLineSegs(0).StartX, oLineSegs(0).StartY)
                    If dRadiusBeta > 1.5707963267948966 Then
                        dAngle = 1.5707963267948966 - dAngle
                    Else
                        dAngle = 1.5707963267948966 + dAngle
                    End If
                End If
                oCompSegs2(i).JoineryStartAngle = dAngle
                oCompSegs2(iNext).JoineryEndAngle = dAngle
            End If
        Next i

        ' A single SideO is spread to both sides only when neither side has its own offset. This
        ' runs before the GetSettings calls below, and because CS is ByRef the caller keeps the
        ' copied values.
        If CS.SideO <> 0 And CS.LeftSideO = 0 And CS.RightSideO = 0 Then
            CS.LeftSideO = CS.SideO
            CS.RightSideO = CS.SideO
            CS.LeftSideT = CS.SideT
            CS.RightSideT = CS.SideT
        End If

        For i = 0 To UBound(oCompSegs2)
            ' cSeg is a working copy of the element and is stored back at the end of the loop.
            cSeg = oCompSegs2(i)
            If i = 0 Then   'Get Prev Comp Seg
                oCompSeg = oCompSegs2(UBound(oCompSegs2))
            Else
                oCompSeg = oCompSegs2(i - 1)
            End If
            'Figure Out the Impacts to the start of the cSeg
            aPoints = GetSettings(cSeg, oCompSeg, CS, False)
            ' In both connection calls aPoints(0) goes with cSeg and aPoints(1) with the
            ' neighbour, hence the swapped argument order here, where the previous piece comes
            ' first.
            oPoint = GetConnectionLoc(oCompSeg, cSeg, aPoints(1), aPoints(0))
            cSeg.StartPoint = oPoint
            If cSeg.Seg.SegmentType = SegmentTypes.Radius Then
                ' The angle at the start connection is stored in RadiusEndAngle and the one at the
                ' end connection in RadiusStartAngle; the sweep tests below read them with this
                ' pairing.
                dStartAngle = GetAngle(cSeg.RadSeg.CenterX, cSeg.RadSeg.CenterY, oPoint.X, oPoint.Y)
                cSeg.RadiusEndAngle = dStartAngle
            End If

            If i = UBound(oCompSegs2) Then  'Get Next Comp Seg
                oCompSeg = oCompSegs2(0)
            Else
                oCompSeg = oCompSegs2(i + 1)
            End If
            'Figure Out the Impacts to the End of the cSeg
            aPoints = GetSettings(cSeg, oCompSeg, CS, True)
            oPoint = GetConnectionLoc(cSeg, oCompSeg, aPoints(0), aPoints(1))
            cSeg.EndPoint = oPoint

            If cSeg.Seg.SegmentType = SegmentTypes.Radius Then
                dEndAngle = GetAngle(cSeg.RadSeg.CenterX, cSeg.RadSeg.CenterY, oPoint.X, oPoint.Y)
                cSeg.RadiusStartAngle = dEndAngle
                ' dArcAngle first serves as a slack of about 10 degrees for the quadrant tests,
                ' and is reused later to hold the sweep.
                dArcAngle = 0.17453292519943295
                ' And binds tighter than Or, so this reads (RadiusEndAngle > RadiusStartAngle And
                ' EndAngle > 0) Or (RadiusEndAngle < RadiusStartAngle And EndAngle <= 0).
                If cSeg.RadiusEndAngle > cSeg.RadiusStartAngle And cSeg.RadSeg.EndAngle > 0 _
                    Or cSeg.RadiusEndAngle < cSeg.RadiusStartAngle And cSeg.RadSeg.EndAngle <= 0 Then
                    ' This is the wrap across angle 0: RadiusEndAngle 5.5 and RadiusStartAngle 0.5
                    ' give 2π - 5.5 + 0.5 ≈ 1.28 instead of the direct difference of 5.0.
                    If cSeg.RadiusEndAngle > (4.71238898038469) And cSeg.RadiusEndAngle < (2 * Math.PI) And cSeg.RadiusStartAngle > 0 And cSeg.RadiusStartAngle < (1.5707963267948966) Then
                        cSeg.RadiusSweepAngle = (2 * Math.PI) - cSeg.RadiusEndAngle + cSeg.RadiusStartAngle
                    Else
                        cSeg.RadiusSweepAngle = cSeg.RadiusEndAngle - cSeg.RadiusStartAngle
                    End If
                Else
                    ' The same wrap tests with the 10-degree slack, so angles slightly past a
                    ' quadrant edge still count. This first case gives a positive sweep (start
                    ' 5.5, end 0.5 gives 1.28), and the second a negative one (end 5.5, start 0.5
                    ' gives -1.28).
                    If cSeg.RadiusStartAngle >= 4.71238898038469 - dArcAngle And cSeg.RadiusStartAngle <= 2 * Math.PI + dArcAngle And cSeg.RadiusEndAngle >= 0 - dArcAngle And cSeg.RadiusEndAngle <= 1.5707963267948966 + dArcAngle Then
                        cSeg.RadiusSweepAngle = (2 * Math.PI) - cSeg.RadiusStartAngle + cSeg.RadiusEndAngle
                    ElseIf cSeg.RadiusEndAngle >= 4.71238898038469 - dArcAngle And cSeg.RadiusEndAngle <= 2 * Math.PI + dArcAngle And cSeg.RadiusStartAngle >= 0 - dArcAngle And cSeg.RadiusStartAngle <= 1.5707963267948966 + dArcAngle Then
                        cSeg.RadiusSweepAngle = cSeg.RadiusEndAngle - (2 * Math.PI) - cSeg.RadiusStartAngle
                    Else
                        If cSeg.RadSeg.EndAngle > 0 And cSeg.RadiusStartAngle < cSeg.RadiusEndAngle Or cSeg.RadSeg.EndAngle < 0 And cSeg.RadiusStartAngle > cSeg.RadiusEndAngle Then
                            cSeg.RadiusSweepAngle = cSeg.RadiusStartAngle - cSeg.RadiusEndAngle
                        Else
                            ' Example: RadiusStartAngle 2.0 and RadiusEndAngle 1.0 give 2π - 1.0 ≈
                            ' 5.28.
                            cSeg.RadiusSweepAngle = (2 * Math.PI) - (cSeg.RadiusStartAngle - cSeg.RadiusEndAngle)
                        End If
                    End If
                End If

                ' A zero sweep means both connection angles match; it is replaced by a value just
                ' under 2π, a near-full circle.
                If cSeg.RadiusSweepAngle = 0 Then
                    cSeg.RadiusSweepAngle = 6.278821984049601
                End If
            End If

            If cSeg.Seg.SegmentType = SegmentTypes.Line Then
                dAngle = GetAngle(cSeg.LineSeg)
                dA = Math.Sqrt((cSeg.EndPoint.X - cSeg.StartPoint.X) ^ 2 + (cSeg.EndPoint.Y - cSeg.StartPoint.Y) ^ 2)
                ' dB is how far the chord from start point to end point turns from the original
                ' line's direction, so dA·cos(dB) is the chord projected on that direction. A
                ' 10-unit chord along the line gives 10, and one pointing back along it gives -10.
                dB = Math.Abs(GetAngle(cSeg.StartPoint.X, cSeg.StartPoint.Y, cSeg.EndPoint.X, cSeg.EndPoint.Y) - dAngle)
                cSeg.CompLength = (dA * Math.Cos(dB))
            Else
                dArcAngle = cSeg.RadiusSweepAngle
                ' The length is negative when the sweep's sign disagrees with the arc's EndAngle
                ' sign, an EndAngle of 0 counting as positive. For example, OSRadius 23 and sweep
                ' 1.28 with a positive EndAngle give 29.4.
                If Not (cSeg.RadSeg.EndAngle < 0 And dArcAngle < 0 Or cSeg.RadSeg.EndAngle >= 0 And dArcAngle >= 0) Then
                    cSeg.CompLength = -Math.Abs(cSeg.OSRadius * dArcAngle)
                Else
                    cSeg.CompLength = Math.Abs(cSeg.OSRadius * dArcAngle)
                End If
                ' The box is taken on the outside radius, starting from the end-connection angle
                ' held in RadiusStartAngle.
                cSeg.RadiusBox = GetArcWidthHeight(cSeg.RadSeg.CenterX, cSeg.RadSeg.CenterY, cSeg.OSRadius, cSeg.RadiusStartAngle, dArcAngle)
            End If
            oCompSegs2(i) = cSeg
        Next i

        ' Orientation is tidied after measuring, so these changes do not affect the side checks
        ' made earlier in this call.
        For i = 0 To UBound(oCompSegs2)
            If oCompSegs2(i).Seg.SegmentType = SegmentTypes.Line Then
                If oCompSegs2(i).Orientation = CSOrientation.Head Then
                    ' A Head line whose X ends differ by less than 1/32 counts as vertical; it
                    ' becomes LeftSide when it runs toward larger Y and RightSide otherwise.
                    If oCompSegs2(i).LineSeg.StartX + 0.03125F > oCompSegs2(i).LineSeg.EndX _
                        And oCompSegs2(i).LineSeg.StartX - 0.03125F < oCompSegs2(i).LineSeg.EndX Then
                        If oCompSegs2(i).LineSeg.StartY < oCompSegs2(i).LineSeg.EndY Then
                            oCompSegs2(i).Orientation = CSOrientation.LeftSide
                        Else
                            oCompSegs2(i).Orientation = CSOrientation.RightSide
                        End If
                    End If
                End If
            ElseIf oCompSegs2(i).Seg.SegmentType = SegmentTypes.Radius Then
                ' Arcs with no orientation become Head.
                If oCompSegs2(i).Orientation = CSOrientation.None Then
                    oCompSegs2(i).Orientation = CSOrientation.Head
                End If
            End If
        Next i

        'Get OverAllBox
        For i = 0 To UBound(oCompSegs2)
            ' Lines never get OSRadius set here, so only arcs with a positive outside radius use
            ' their RadiusBox corners; lines, and any arc whose OSRadius is not positive, use
            ' their two connection points.
            If oCompSegs2(i).OSRadius > 0 Then
                StartX = oCompSegs2(i).RadiusBox.StartPoint.X
                StartY = oCompSegs2(i).RadiusBox.StartPoint.Y
                EndX = oCompSegs2(i).RadiusBox.EndPoint.X
                EndY = oCompSegs2(i).RadiusBox.EndPoint.Y
            Else
                StartX = oCompSegs2(i).StartPoint.X
                StartY = oCompSegs2(i).StartPoint.Y
                EndX = oCompSegs2(i).EndPoint.X
                EndY = oCompSegs2(i).EndPoint.Y
            End If
            ' The first piece seeds all four bounds, and the comparisons below widen them.
            If i = 0 Then   'Initial Pt
                MinX = StartX
                MinY = StartY
                MaxX = EndX
                MaxY = EndY
            End If
            If MinX > StartX Then
                MinX = StartX
            End If
            If MinX > EndX Then
                MinX = EndX
            End If
            If MaxY < StartY Then
                MaxY = StartY
            End If
            If MaxY < EndY Then
                MaxY = EndY
            End If
            If MaxX < StartX Then
                MaxX = StartX
            End If
            If MaxX < EndX Then
                MaxX = EndX
            End If
            If MinY > StartY Then
                MinY = StartY
            End If
            If MinY > EndY Then
                MinY = EndY
            End If
        Next i
        Dim cSegFound As Boolean
        cSegFound = False
        ' cSegFound is True whenever the array has at least one element.
        For i = 0 To UBound(oCompSegs2)
            cSegFound = True
        Next i
        ' The overall box is stored only on element 0, and it includes pieces that the length
        ' filter below may drop.
        If cSegFound Then
            oCompSegs2(0).OAStartX = MinX
            oCompSegs2(0).OAStartY = MinY
            oCompSegs2(0).OAWidth = MaxX - MinX
            oCompSegs2(0).OAHeight = MaxY - MinY
        End If

        ' Keeps pieces with a positive CompLength and drops those of zero or negative length.
        ReDim oTempSegs(0)
        iNext = 0
        For i = 0 To UBound(oCompSegs2)
            If oCompSegs2(i).CompLength > 0 Then
                ReDim Preserve oTempSegs(iNext)
                oTempSegs(iNext) = oCompSegs2(i)
                iNext = iNext + 1
            End If
        Next i
        ' When pieces were dropped and at least two remain, the survivors go through the whole
        ' calculation again, since losing a piece changes its neighbours' joints and connection
        ' points. Each call gets fewer pieces, so the recursion ends. With one survivor, or none
        ' (oTempSegs then holds one default element), the unfiltered array is returned.
        If UBound(oCompSegs2) <> UBound(oTempSegs) Then
            If UBound(oTempSegs) > 0 Then
                oCompSegs2 = CalcCompLengths(oTempSegs, CS)
            End If
        End If
        ' The returned array is never the argument array itself, even when nothing was removed.
        Return oCompSegs2
    End Function

    ''' <summary>
    ''' Returns the bounding box of an arc about the centre: StartPoint holds the smallest X and Y,
    ''' and EndPoint the largest. Each bound is the circle's edge when the arc passes the matching
    ''' angle (π, 0, 3π/2 or π/2), otherwise it is worked from the arc's ends. Example: centre
    ''' (0,0), radius 10, StartAngle 0 and ArcAngle π/2 give X1 0, X2 10, Y1 0 and Y2 10.
    ''' </summary>
    Private Function GetArcWidthHeight(ByVal CenterX As Single, ByVal CenterY As Single, ByVal Radius As Single, ByVal StartAngle As Double, ByVal ArcAngle As Double) As RadiusBox
        Dim oPoint As Point
        Dim dAngle As Double
        Dim dMin As Double
        Dim dMax As Double
        Dim X1 As Double
        Dim Y1 As Double
        Dim X2 As Double
        Dim Y2 As Double
        Dim dEndAngle As Double

        'Max X Value
        'Min X Value
        'Max Y Value
        'Min Y Value

        If ArcAngle < 0 Then
            ' A negative arc is turned to start at its far end, so the rest can assume a positive
            ' sweep: StartAngle 1.0 with ArcAngle -0.5 becomes 0.5 with 0.5.
            StartAngle = StartAngle + ArcAngle
            ArcAngle = Math.Abs(ArcAngle)
        End If
        ' dEndAngle is summed before StartAngle is moved into 0..2π, so a start of -0.5 with an
        ' arc of 1.0 ends at 0.5 while the start becomes about 5.78, leaving the start above the
        ' end.
        dEndAngle = StartAngle + ArcAngle
        If StartAngle < 0 Then
            StartAngle = (2 * Math.PI) + StartAngle
        End If

        If dEndAngle > (2 * Math.PI) Then
            ' An end past 2π by more than about one degree wraps back into range, and a smaller
            ' overshoot is clamped to exactly 2π.
            If dEndAngle > (2 * Math.PI) + 0.017453292519943 Then
                dEndAngle = dEndAngle - (2 * Math.PI)
            Else
                dEndAngle = (2 * Math.PI)
            End If
        End If
        ' The arc reaches angle π, the leftmost point, when it starts at or before π (or wraps
        ' past 0) and ends at or beyond π.
        If (StartAngle <= Math.PI Or StartAngle > dEndAngle) And dEndAngle >= Math.PI Then
            'CCW through the Left to the Bottom
            X1 = CenterX - Radius
        Else
            ' Otherwise the leftmost end is the one nearer to π, and the cosine of that gap gives
            ' its X offset from the centre.
            dMin = Math.Abs(Math.PI - StartAngle)
            dMax = Math.Abs(Math.PI - dEndAngle)
            If dMin < dMax Then
                dAngle = dMin
            Else
                dAngle = dMax
            End If
            X1 = CenterX - (Radius * Math.Cos(dAngle))
        End If
        ' An end that wraps below the start means the arc passes angle 0.
        If StartAngle >= dEndAngle Then
            'CCW through the Top, Right and Bottom
            X2 = CenterX + Radius
        Else
            ' Each end's distance from angle 0 or 2π, whichever is nearer; the smaller of the two
            ' marks the rightmost end.
            If StartAngle > Math.PI Then
                dMin = (2 * Math.PI) - StartAngle
            Else
                dMin = StartAngle
            End If
            If dEndAngle > Math.PI Then
                dMax = (2 * Math.PI) - dEndAngle
            Else
                dMax = dEndAngle
            End If
            If dMin < dMax Then
                dAngle = dMin
            Else
                dAngle = dMax
            End If
            X2 = CenterX + (Radius * Math.Cos(dAngle))
        End If

        ' Angle 3π/2 gives the smallest Y here; the arc covers it when it starts at or before 3π/2
        ' and ends beyond it or wraps past 0.
        If StartAngle <= (1.5 * Math.PI) And (dEndAngle > (1.5 * Math.PI) Or dEndAngle < StartAngle) Then
            'CCW through the Top
            Y1 = CenterY - Radius
        Else
            ' Otherwise Y1 is CenterY less the radius times the cosine of the smaller of two
            ' angular distances worked out for the start and the end.
            If StartAngle < (0.5 * Math.PI) Then
                dMin = (0.5 * Math.PI) + StartAngle
            ElseIf StartAngle > (1.5 * Math.PI) Then
                dMin = StartAngle - (1.5 * Math.PI)
            Else
                dMin = (2 * Math.PI) - (StartAngle - (0.5 * Math.PI))
            End If
            If dEndAngle < (0.5 * Math.PI) Then
                dMax = (0.5 * Math.PI) + dEndAngle
            ElseIf dEndAngle > (1.5 * Math.PI) Then
                dMax = dEndAngle - (1.5 * Math.PI)
            Else
                dMax = (1.5 * Math.PI) - dEndAngle
            End If
            If dMin < dMax Then
                dAngle = dMin
            Else
                dAngle = dMax
            End If
            Y1 = CenterY - (Radius * Math.Cos(dAngle))
        End If
        ' Angle π/2 gives the largest Y, and this test mirrors the one for X1.
        If (StartAngle <= (0.5 * Math.PI) Or StartAngle > dEndAngle) And dEndAngle >= (0.5 * Math.PI) Then
            'CCW through stuff
            Y2 = CenterY + Radius
        Else
            ' Each end's distance from π/2 is measured through 2π for ends at or beyond 3π/2: an
            ' end at 7π/4 is 3π/4 away.
            If StartAngle <= (0.5 * Math.PI) Then
                dMin = (0.5 * Math.PI) - StartAngle
            ElseIf StartAngle >= (1.5 * Math.PI) Then
                dMin = (2.5 * Math.PI) - StartAngle
            Else
                dMin = StartAngle - (0.5 * Math.PI)
            End If
            If dEndAngle <= (0.5 * Math.PI) Then
                dMax = (0.5 * Math.PI) - dEndAngle
            ElseIf dEndAngle >= (1.5 * Math.PI) Then
                dMax = (2.5 * Math.PI) - dEndAngle
            Else
                dMax = dEndAngle - (0.5 * Math.PI)
            End If
            If dMin < dMax Then
                dAngle = dMin
            Else
                dAngle = dMax
            End If
            Y2 = CenterY + (Radius * Math.Cos(dAngle))
        End If
        oPoint = New Point
        oPoint.X = CSng(X1)
        oPoint.Y = CSng(Y1)
        ' The function name serves as the return variable, so these two assignments build the
        ' result.
        GetArcWidthHeight.StartPoint = oPoint
        oPoint = New Point
        oPoint.X = CSng(X2)
        oPoint.Y = CSng(Y2)
        GetArcWidthHeight.EndPoint = oPoint
    End Function

End Class
