' Builds the outline geometry of grille bars for straight, scallop and gothic layouts, as
' GrilleBar objects that carry a main segment list plus internal (GrilleBarSegmentsInternal) and
' air-space (GrilleBarSegmentsAirSpace) lists. The public joinery overloads first build a primary
' bar at the given thickness. They then rebuild the outline for the surround glass, the spacer
' glass and the exterior grille settings, copying each non-empty result into the matching list of
' the primary bar. A straight bar's plain rectangle comes from its centre line and half its
' thickness. ConstructLineGrilleBar chains loose boundary segments into one closed loop and fills
' Positions, texture coordinates and triangle indices, after which
' TransformGrilleBarTextureCoordinatesToOrigin shifts those texture coordinates so their minimum
' sits at zero.
Imports System.Drawing
Imports ZALDETIA.Controls.RenderControl.Primes
Imports ZALDETIA.Controls
Imports System.Math
Imports System.Windows
Imports TormeVex.Geometry
Imports TormeVex

Partial Public Class GetGrilleBarRoutines

#Region " Straight & Scallop Grille Bar Segments "
    ''' <summary>
    ''' Straight bar for a joinery type: the primary outline comes from the thickness-only or
    ''' thickness-plus-internal overload, then surround, spacer and exterior settings may each
    ''' replace one of its segment lists, in that order.
    ''' </summary>
    Public Shared Function GetGenericLineGrilleBar(ByVal startX As Single, ByVal startY As Single, ByVal endX As _
    Single, ByVal endY As Single, ByVal BarThickness As Single, ByVal oGlass As Glass, ByVal oSurroundGlass As _
    Glass, ByVal oSpacerGlass As Glass, ByVal JoineryType As BasePatternLibrary.JoineryInfo) As GrilleBar

        Dim newGrilleBar As GrilleBar
        ' A positive internal thickness makes the primary bar also carry GrilleBarSegmentsInternal
        ' built at that thickness; zero or a negative value leaves that list untouched by this
        ' step.
        If JoineryType.InternalGrilles.BarThickness > 0 Then
            newGrilleBar = GetGenericLineGrilleBar(startX, startY, endX, endY, BarThickness, JoineryType.InternalGrilles.BarThickness)
        Else
            newGrilleBar = GetGenericLineGrilleBar(startX, startY, endX, endY, BarThickness)
        End If


        ' The centre-line end points are recorded as the draw coordinates here because the
        ' lower-level overloads never set them.
        newGrilleBar.DrawStartX = startX
        newGrilleBar.DrawStartY = startY
        newGrilleBar.DrawEndX = endX
        newGrilleBar.DrawEndY = endY

        Dim jNewGrilleBar As GrilleBar
        ' With a surround glass, the outline is rebuilt from the same end points and thickness and
        ' replaces GrilleBarSegments only when the rebuild produced at least one segment, so an
        ' empty result keeps the primary outline.
        If Not oSurroundGlass Is Nothing Then
            jNewGrilleBar = GetGenericLineGrilleBar(startX, startY, endX, endY, BarThickness)
            If jNewGrilleBar.GrilleBarSegments.Count > 0 Then
                newGrilleBar.GrilleBarSegments = jNewGrilleBar.GrilleBarSegments
            End If
        End If

        ' Internal segments are rebuilt at the internal thickness only when that thickness is
        ' positive, cut-length drawing is requested and a spacer glass is supplied; an empty
        ' rebuild leaves the earlier internal list in place.
        If JoineryType.InternalGrilles.BarThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength And Not oSpacerGlass Is Nothing Then
            jNewGrilleBar = GetGenericLineGrilleBar(startX, startY, endX, endY, BarThickness, JoineryType.InternalGrilles.BarThickness)
            If jNewGrilleBar.GrilleBarSegmentsInternal.Count > 0 Then
                newGrilleBar.GrilleBarSegmentsInternal = jNewGrilleBar.GrilleBarSegmentsInternal
            End If
        End If

        ' Exterior grilles produce the air-space outline at ExteriorGrilles.BarThickness; it is
        ' assigned only when non-empty, so a disabled or empty exterior bar leaves
        ' GrilleBarSegmentsAirSpace as it was.
        If JoineryType.ExteriorGrilles.DrawGrilleBars Then
            If JoineryType.ExteriorGrilles.DrawToCutLength And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                jNewGrilleBar = GetGenericLineGrilleBar(startX, startY, endX, endY, JoineryType.ExteriorGrilles.BarThickness)
            Else
                jNewGrilleBar = GetGenericLineGrilleBar(startX, startY, endX, endY, JoineryType.ExteriorGrilles.BarThickness)
            End If
            If jNewGrilleBar.GrilleBarSegments.Count > 0 Then
                newGrilleBar.GrilleBarSegmentsAirSpace = jNewGrilleBar.GrilleBarSegments
            End If
        End If
        Return newGrilleBar
    End Function 'GetGenericLineGrilleBar - straight line

    ' This is for the scallop joinery shape
    Public Shared Function GetScallopGrilleBar(ByVal startX As Single, ByVal startY As Single, ByVal endX As Single, _
    ByVal endY As Single, ByVal radius As Single, ByVal barThickness As Single, ByVal oGlass As Glass, ByVal oSurroundGlass As _
    Glass, ByVal oSpacerGlass As Glass, ByVal JoineryType As BasePatternLibrary.JoineryInfo) As GrilleBar
        ' Scallop counterpart of the straight joinery overload: every outline comes from the
        ' glass-aware GetScallopGrilleBar overload, with the glass chosen per layer (oGlass for
        ' primary and internal, then oSurroundGlass, oSpacerGlass or the exterior grille glass).
        Dim newGrilleBar As GrilleBar

        ' Unlike the later spacer step, this internal copy is assigned without an emptiness check,
        ' so an empty scallop at the internal thickness still replaces GrilleBarSegmentsInternal.
        If JoineryType.InternalGrilles.BarThickness > 0 Then
            newGrilleBar = GetScallopGrilleBar(oGlass, startX, startY, endX, endY, radius, barThickness)
            Dim iGrilleBar As GrilleBar = GetScallopGrilleBar(oGlass, startX, startY, endX, endY, radius, JoineryType.InternalGrilles.BarThickness)
            newGrilleBar.GrilleBarSegmentsInternal = iGrilleBar.GrilleBarSegments

        Else
            newGrilleBar = GetScallopGrilleBar(oGlass, startX, startY, endX, endY, radius, barThickness)
        End If

        Dim jNewGrilleBar As GrilleBar
        ' Surround glass rebuilds the scallop against that glass at the primary thickness and
        ' overrides GrilleBarSegments when the result has segments.
        If Not oSurroundGlass Is Nothing Then
            jNewGrilleBar = GetScallopGrilleBar(oSurroundGlass, startX, startY, endX, endY, radius, barThickness)
            If jNewGrilleBar.GrilleBarSegments.Count > 0 Then
                newGrilleBar.GrilleBarSegments = jNewGrilleBar.GrilleBarSegments
            End If
        End If

        ' The spacer-glass outline at the internal thickness takes precedence over the
        ' oGlass-based internal outline set above, but only when it has segments.
        If JoineryType.InternalGrilles.BarThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength And Not oSpacerGlass Is Nothing Then
            jNewGrilleBar = GetScallopGrilleBar(oSpacerGlass, startX, startY, endX, endY, radius, JoineryType.InternalGrilles.BarThickness)
            If jNewGrilleBar.GrilleBarSegments.Count > 0 Then
                newGrilleBar.GrilleBarSegmentsInternal = jNewGrilleBar.GrilleBarSegments
            End If
        End If

        If JoineryType.ExteriorGrilles.DrawGrilleBars Then
            ' The exterior grille glass is used only when cut-length drawing is on and that glass
            ' is set; otherwise the scallop is built against oGlass at the exterior thickness.
            If JoineryType.ExteriorGrilles.DrawToCutLength And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                jNewGrilleBar = GetScallopGrilleBar(JoineryType.ExteriorGrilles.Glass, startX, startY, endX, endY, radius, JoineryType.ExteriorGrilles.BarThickness)
            Else
                jNewGrilleBar = GetScallopGrilleBar(oGlass, startX, startY, endX, endY, radius, JoineryType.ExteriorGrilles.BarThickness)
            End If
            If jNewGrilleBar.GrilleBarSegments.Count > 0 Then
                newGrilleBar.GrilleBarSegmentsAirSpace = jNewGrilleBar.GrilleBarSegments
            End If
        End If

        Return newGrilleBar
    End Function ' for scallop grille bars

#End Region

#Region " Gothic Grille Bar "

    ''' <summary>
    ''' Gothic bars come as a GrilleBarList; each layer (internal, surround, spacer, exterior) is
    ''' built as a parallel list from the glass-aware GetGothicGrilleBar overload and merged index
    ''' by index. Merging happens only when the parallel list has the same count as the primary
    ''' list, because bars are paired by position; a count mismatch skips that layer without notice.
    ''' </summary>
    Public Shared Function GetGothicGrilleBar(ByVal pointX As Single, ByVal pointY As Single, ByVal centerX As Single, ByVal centerY As Single, _
                    ByVal barThickness As Single, ByVal dDirection As Glass.Direction, ByVal gType As Glass.Gothic, ByVal oGlass As Glass, ByVal oSurroundGlass As _
    Glass, ByVal oSpacerGlass As Glass, ByVal JoineryType As BasePatternLibrary.JoineryInfo) As GrilleBarList
        '            --------Exterior----  ---Interior-----
        'for segment                                index = 2
        'for grillebar                      index = 1

        Dim newGothic As GrilleBarList
        If JoineryType.InternalGrilles.BarThickness > 0 Then
            newGothic = GetGothicGrilleBar(oGlass, pointX, pointY, centerX, centerY, barThickness, dDirection, gType)
            Dim iGothic As GrilleBarList = GetGothicGrilleBar(oGlass, pointX, pointY, centerX, centerY, JoineryType.InternalGrilles.BarThickness, dDirection, gType)

            ' In this overload the internal copy has no Count > 0 check, so an empty internal bar
            ' still overwrites its target, unlike the loops further down.
            If newGothic.Count = iGothic.Count Then
                For i As Integer = 0 To iGothic.Count - 1 'At present, GrilleBarListing is just an arraylist. However, if it ever were to be made a trueList, you better declare the For-Loop counter as a list element 
                    newGothic(i).GrilleBarSegmentsInternal = iGothic(i).GrilleBarSegments
                Next
            End If
        Else
            newGothic = GetGothicGrilleBar(oGlass, pointX, pointY, centerX, centerY, barThickness, dDirection, gType)
        End If

        Dim jNewGothic As GrilleBarList
        If Not oSurroundGlass Is Nothing Then
            jNewGothic = GetGothicGrilleBar(oSurroundGlass, pointX, pointY, centerX, centerY, barThickness, dDirection, gType)
            ' Besides the segments, the surround result supplies the draw start and end points
            ' that the angle loop at the end reads; bars whose surround outline is empty keep
            ' their own draw points.
            If newGothic.Count = jNewGothic.Count Then ' now I add code here for the rotated contour
                For i As Integer = 0 To jNewGothic.Count - 1
                    If jNewGothic(i).GrilleBarSegments.Count > 0 Then
                        newGothic(i).GrilleBarSegments = jNewGothic(i).GrilleBarSegments
                        newGothic(i).DrawStartY = jNewGothic(i).DrawStartY
                        newGothic(i).DrawEndY = jNewGothic(i).DrawEndY
                        newGothic(i).DrawStartX = jNewGothic(i).DrawStartX
                        newGothic(i).DrawEndX = jNewGothic(i).DrawEndX
                    End If
                Next
            End If
        End If
        ' Spacer glass overrides the internal outline per bar, skipping bars whose rebuilt outline
        ' is empty.
        If JoineryType.InternalGrilles.BarThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength And Not oSpacerGlass Is Nothing Then
            jNewGothic = GetGothicGrilleBar(oSpacerGlass, pointX, pointY, centerX, centerY, JoineryType.InternalGrilles.BarThickness, dDirection, gType)
            If newGothic.Count = jNewGothic.Count Then
                For i As Integer = 0 To jNewGothic.Count - 1
                    If jNewGothic(i).GrilleBarSegments.Count > 0 Then
                        newGothic(i).GrilleBarSegmentsInternal = jNewGothic(i).GrilleBarSegments
                    End If
                Next
            End If
        End If

        ' The exterior grille glass is chosen only with cut-length drawing on and a glass set;
        ' each non-empty bar of the result becomes that index's air-space outline.
        If JoineryType.ExteriorGrilles.DrawGrilleBars Then
            If JoineryType.ExteriorGrilles.DrawToCutLength And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                jNewGothic = GetGothicGrilleBar(JoineryType.ExteriorGrilles.Glass, pointX, pointY, centerX, centerY, JoineryType.ExteriorGrilles.BarThickness, dDirection, gType)
            Else
                jNewGothic = GetGothicGrilleBar(oGlass, pointX, pointY, centerX, centerY, JoineryType.ExteriorGrilles.BarThickness, dDirection, gType)
            End If
            If newGothic.Count = jNewGothic.Count Then
                For i As Integer = 0 To jNewGothic.Count - 1
                    If jNewGothic(i).GrilleBarSegments.Count > 0 Then
                        newGothic(i).GrilleBarSegmentsAirSpace = jNewGothic(i).GrilleBarSegments
                    End If
                Next
            End If
        End If

        ' Now determine and set the start rad and end rad regardless whether it's rotated or not. 
        Dim gripStart, gripEnd As Double

        ' StartRad is the angle from each bar's centre to its draw start, and EndRad is the sweep
        ' from start to end rather than an absolute angle: a start angle of 0.5 and an end angle
        ' of 2.0 give StartRad 0.5 and EndRad 1.5. The difference is stored unwrapped, so its sign
        ' follows the range GetAngle returns. This runs after the surround merge so that the
        ' surround draw points are used.
        For Each gbOne As GrilleBar In newGothic
            gripStart = SharedLibrary.DrawingHelpers.GetAngle(gbOne.CenterX, gbOne.CenterY, gbOne.DrawStartX, gbOne.DrawStartY) ' startpoint in object for center calculation
            gripEnd = SharedLibrary.DrawingHelpers.GetAngle(gbOne.CenterX, gbOne.CenterY, gbOne.DrawEndX, gbOne.DrawEndY) ' end point in object for center calculation
            gbOne.StartRad = gripStart
            gbOne.EndRad = gripEnd - gripStart
        Next

        Return newGothic

    End Function


    ''' <summary>
    ''' Same layering as the gothic overload above, with sprLineBar forwarded to every gothic build;
    ''' here the first internal copy also skips bars whose internal outline is empty.
    ''' </summary>
    Public Shared Function GetGothicGrilleBar(ByVal pointX As Single, ByVal pointY As Single, ByVal centerX As Single, ByVal centerY As Single, _
                                              ByVal barThickness As Single, ByVal dDirection As Glass.Direction, ByVal gType As Glass.Gothic, _
                                                 ByVal sprLineBar As LineSegment, ByVal oGlass As Glass, _
                                                 ByVal oSurroundGlass As Glass, ByVal oSpacerGlass As Glass, _
                                                 ByVal JoineryType As BasePatternLibrary.JoineryInfo) As GrilleBarList

        '            --------Exterior----  ---Interior-----
        'for segment                                index = 2
        'for grillebar                      index = 1

        Dim newGothic As GrilleBarList
        If JoineryType.InternalGrilles.BarThickness > 0 Then
            newGothic = GetGothicGrilleBar(oGlass, pointX, pointY, centerX, centerY, barThickness, dDirection, gType, sprLineBar)
            Dim iGothic As GrilleBarList = GetGothicGrilleBar(oGlass, pointX, pointY, centerX, centerY, JoineryType.InternalGrilles.BarThickness, dDirection, gType, sprLineBar)

            If newGothic.Count = iGothic.Count Then
                For i As Integer = 0 To iGothic.Count - 1 'At present, GrilleBarListing is just an arraylist. However, if it ever were to be made a trueList, you better declare the For-Loop counter as a list element 
                    If iGothic(i).GrilleBarSegments.Count > 0 Then
                        newGothic(i).GrilleBarSegmentsInternal = iGothic(i).GrilleBarSegments
                    End If
                Next
            End If
        Else
            newGothic = GetGothicGrilleBar(oGlass, pointX, pointY, centerX, centerY, barThickness, dDirection, gType, sprLineBar)
        End If

        Dim jNewGothic As GrilleBarList
        If Not oSurroundGlass Is Nothing Then
            jNewGothic = GetGothicGrilleBar(oSurroundGlass, pointX, pointY, centerX, centerY, barThickness, dDirection, gType, sprLineBar)
            If newGothic.Count = jNewGothic.Count Then ' now I add code here for the rotated contour
                For i As Integer = 0 To jNewGothic.Count - 1
                    If jNewGothic(i).GrilleBarSegments.Count > 0 Then
                        newGothic(i).GrilleBarSegments = jNewGothic(i).GrilleBarSegments
                        newGothic(i).DrawStartY = jNewGothic(i).DrawStartY
                        newGothic(i).DrawEndY = jNewGothic(i).DrawEndY
                        newGothic(i).DrawStartX = jNewGothic(i).DrawStartX
                        newGothic(i).DrawEndX = jNewGothic(i).DrawEndX
                    End If

                Next
            End If
        End If
        If JoineryType.InternalGrilles.BarThickness > 0 And JoineryType.InternalGrilles.DrawToCutLength And Not oSpacerGlass Is Nothing Then
            jNewGothic = GetGothicGrilleBar(oSpacerGlass, pointX, pointY, centerX, centerY, JoineryType.InternalGrilles.BarThickness, dDirection, gType, sprLineBar)
            If newGothic.Count = jNewGothic.Count Then
                For i As Integer = 0 To jNewGothic.Count - 1
                    If jNewGothic(i).GrilleBarSegments.Count > 0 Then
                        newGothic(i).GrilleBarSegmentsInternal = jNewGothic(i).GrilleBarSegments
                    End If
                Next
            End If
        End If

        If JoineryType.ExteriorGrilles.DrawGrilleBars Then
            If JoineryType.ExteriorGrilles.DrawToCutLength And Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                jNewGothic = GetGothicGrilleBar(JoineryType.ExteriorGrilles.Glass, pointX, pointY, centerX, centerY, JoineryType.ExteriorGrilles.BarThickness, dDirection, gType, sprLineBar)
            Else
                jNewGothic = GetGothicGrilleBar(oGlass, pointX, pointY, centerX, centerY, JoineryType.ExteriorGrilles.BarThickness, dDirection, gType, sprLineBar)
            End If
            If newGothic.Count = jNewGothic.Count Then
                For i As Integer = 0 To jNewGothic.Count - 1
                    If jNewGothic(i).GrilleBarSegments.Count > 0 Then
                        newGothic(i).GrilleBarSegmentsAirSpace = jNewGothic(i).GrilleBarSegments
                    End If
                Next
            End If
        End If

        ' Now determine and set the start rad and end rad regardless whether it's rotated or not. 
        Dim gripStart, gripEnd As Double

        ' The sweep is again stored as end angle minus start angle, measured from each bar's own
        ' centre.
        For Each gbOne As GrilleBar In newGothic
            gripStart = SharedLibrary.DrawingHelpers.GetAngle(gbOne.CenterX, gbOne.CenterY, gbOne.DrawStartX, gbOne.DrawStartY) ' startpoint in object for center calculation
            gripEnd = SharedLibrary.DrawingHelpers.GetAngle(gbOne.CenterX, gbOne.CenterY, gbOne.DrawEndX, gbOne.DrawEndY) ' end point in object for center calculation
            gbOne.StartRad = gripStart
            gbOne.EndRad = gripEnd - gripStart
        Next

        Return newGothic

    End Function

#End Region

#Region "Line Grille Bar"


    ''' <summary>
    ''' Builds a rectangular bar around the centre line from (startX, startY) to (endX, endY): two
    ''' corner points at each end, a cap segment at each end and the two long edges, added in the
    ''' order start cap, top edge, end cap, bottom edge. StartTouch and EndTouch are cleared, and
    ''' the draw coordinates are left for callers to set.
    ''' </summary>
    Public Shared Function GetGenericLineGrilleBar(ByVal startX As Single, ByVal startY As Single, ByVal endX As Single, _
                                                   ByVal endY As Single, ByVal barThickness As Single) As GrilleBar
        Dim angle, angleReversed, halfThickness As Single
        Dim segLine As ISegment
        Dim segRadius As ISegment
        Dim newGrilleBar As GrilleBar = New GrilleBar()
        newGrilleBar.StartTouch = False
        newGrilleBar.EndTouch = False

        ' pStartTopLeft and pEndTopLeft hold the centre-line end points; the corner points are
        ' computed from them.
        Dim pStartTopLeft As PointF = New PointF(startX, startY)
        Dim pStartTopRight As PointF = PointF.Empty
        Dim pStartBottomRight As PointF = PointF.Empty
        Dim pEndTopLeft As PointF = New PointF(endX, endY)
        ' store grillebar and line segments in this grillebar
        Dim pEndTopRight As PointF = PointF.Empty
        Dim pEndBottomRight As PointF = PointF.Empty

        ' angle is the direction from start to end; angleReversed, from ReverseAngle, is used only
        ' for the end cap.
        angle = TormeVex.Geometry.GetAngle(startX, startY, endX, endY)
        angleReversed = TormeVex.Geometry.ReverseAngle(angle)
        ' ComputePointAboveAndBelow receives half the thickness, e.g. 1 for a barThickness of 2,
        ' together with the centre point and angle of each end.
        halfThickness = barThickness / 2

        ' Get the 4 corners of the grillebar
        ComputePointAboveAndBelow(pStartTopRight, pStartBottomRight, pStartTopLeft, angle, halfThickness)
        ComputePointAboveAndBelow(pEndTopRight, pEndBottomRight, pEndTopLeft, angle, halfThickness)

        ' The start cap spans the two start corners with Index 0; the end cap, built as a
        ' LineSegment despite its variable name, spans the two end corners with Index 2.
        segLine = New LineSegment(pStartTopRight.X, pStartTopRight.Y, pStartBottomRight.X, pStartBottomRight.Y)
        segLine.Index = 0 ' first index per JoineryType.cs
        segRadius = New LineSegment(pEndTopRight.X, pEndTopRight.Y, pEndBottomRight.X, pEndBottomRight.Y)
        segRadius.Index = 2
        AddSegment(newGrilleBar.GrilleBarSegments, segLine, pStartTopRight, pStartBottomRight, angle)
        newGrilleBar.GrilleBarSegments.AddLineSegment(pStartTopRight.X, pStartTopRight.Y, pEndTopRight.X, pEndTopRight.Y)
        ' The end cap is passed the reversed angle while the start cap gets the forward angle; the
        ' bottom edge runs from the end corner back to the start corner.
        AddSegment(newGrilleBar.GrilleBarSegments, segRadius, pEndTopRight, pEndBottomRight, angleReversed)
        newGrilleBar.GrilleBarSegments.AddLineSegment(pEndBottomRight.X, pEndBottomRight.Y, pStartBottomRight.X, pStartBottomRight.Y)

        Return newGrilleBar
    End Function 'GetGenericLineGrilleBar - Angle based

    ''' <summary>
    ''' Outline at barThickness plus a second outline at internalBarThickness stored as
    ''' GrilleBarSegmentsInternal; both share the same centre line, so the internal outline is the
    ''' same rectangle at another width.
    ''' </summary>
    Public Shared Function GetGenericLineGrilleBar(ByVal startX As Single, ByVal startY As Single, ByVal endX As _
    Single, ByVal endY As Single, ByVal barThickness As Single, ByVal internalBarThickness As Single) As GrilleBar


        Dim newGrilleBar As GrilleBar
        newGrilleBar = GetGenericLineGrilleBar(startX, startY, endX, endY, barThickness)
        Dim jNewGrilleBar As GrilleBar = GetGenericLineGrilleBar(startX, startY, endX, endY, internalBarThickness)
        newGrilleBar.GrilleBarSegmentsInternal = jNewGrilleBar.GrilleBarSegments
        Return newGrilleBar
    End Function 'GetGenericLineGrilleBar

    ''' <summary>
    ''' Returns the part of the infinite line through (x, y) at angle that falls within the glass's
    ''' DO rectangle (DOStartX to DOStartX + DOWidth, DOStartY to DOStartY + DOHeight), as a black
    ''' DrawLine.
    ''' </summary>
    Private Shared Function GetDrawLine(ByVal glass As Glass, ByVal x As Single, ByVal y As Single, ByVal angle As _
        Single) As DrawLine
        Dim ptfStart, ptfEnd As PointF
        Dim yInterceptWrongAxe, slope As Single
        Dim lineNew As DrawLine

        ' Mod keeps the sign of a negative angle, so -0.5 stays -0.5 and falls into the angle <=
        ' PI branches below.
        angle = angle Mod (2 * PI)
        slope = Tan(angle)
        ' yInterceptWrongAxe is b in y = slope * x + b, the line's y value at x = 0.
        yInterceptWrongAxe = y - (slope * x)
        Dim ptfCenter As PointF = New PointF(x, y)


        ptfStart = New PointF()
        ptfEnd = New PointF()

        ' Angles that round to 0 or PI at four decimals count as horizontal, where slope is near
        ' zero and solving for x would blow up; the line then spans the full DO width at height y,
        ' left to right for 0 and right to left for PI.
        If Round(angle, 4) = 0 OrElse Round(angle, 4) = Round(PI, 4) Then ' horizontal line
            ptfStart.X = If(angle <= PI / 2, glass.DOStartX, glass.DOStartX + glass.DOWidth)
            ptfStart.Y = y
            ptfEnd.X = If(angle <= PI / 2, glass.DOStartX + glass.DOWidth, glass.DOStartX)
            ptfEnd.Y = y
        Else
            ' Otherwise the line starts on the top edge for angles up to PI and on the bottom edge
            ' above PI, ends on the opposite edge, and x is solved from y = slope * x + b.
            ptfStart.Y = If(angle <= PI, glass.DOStartY, glass.DOStartY + glass.DOHeight)
            ptfEnd.Y = If(angle <= PI, glass.DOStartY + glass.DOHeight, glass.DOStartY)
            ptfStart.X = (ptfStart.Y - yInterceptWrongAxe) / slope 'violates the DRY principal
            ' When an edge crossing falls left or right of the rectangle, x is clamped to that
            ' side and y recomputed. Example: through (5, 5) at PI/4 with a DO origin of (0, 0),
            ' width 10 and height 20, slope is 1 and b is 0; the start is (0, 0), and the end
            ' first lands at (20, 20), which clamps to (10, 10).
            If ptfStart.X < glass.DOStartX Then
                ptfStart.X = glass.DOStartX
                ptfStart.Y = slope * ptfStart.X + yInterceptWrongAxe
            End If

            If ptfStart.X > glass.DOStartX + glass.DOWidth Then
                ptfStart.X = glass.DOStartX + glass.DOWidth
                ptfStart.Y = slope * ptfStart.X + yInterceptWrongAxe
            End If

            ' The end point gets the same solve-then-clamp treatment as the start.
            ptfEnd.X = (ptfEnd.Y - yInterceptWrongAxe) / slope 'violates the DRY principal
            If ptfEnd.X < glass.DOStartX Then
                ptfEnd.X = glass.DOStartX
                ptfEnd.Y = slope * ptfEnd.X + yInterceptWrongAxe
            End If

            If ptfEnd.X > glass.DOStartX + glass.DOWidth Then
                ptfEnd.X = glass.DOStartX + glass.DOWidth
                ptfEnd.Y = slope * ptfEnd.X + yInterceptWrongAxe
            End If
        End If
        lineNew = New DrawLine(ptfStart.X, ptfStart.Y, ptfEnd.X, ptfEnd.Y, 0, Color.Black, 0)
        Return lineNew
    End Function

    ''' <summary>
    ''' Chains the boundary segments in alIntersections into one closed outline on oGB, filling
    ''' GrilleBarSegments, Positions, RelativeTextureCoordinates and TriangleIndices. The four
    ''' above/below points are the ends of the bar's two long edges; where no listed segment
    ''' continues the chain, the walk follows a long edge to its other end. Entries are removed from
    ''' alIntersections as they are used, the list must hold at least one entry because its first
    ''' element is read unconditionally, and segments are appended to whatever GrilleBarSegments
    ''' already holds.
    ''' </summary>
    Private Shared Sub ConstructLineGrilleBar(ByRef oGB As GrilleBar, ByVal alIntersections As SegmentList, ByVal ptfAboveStart As _
   PointF, ByVal ptfAboveEnd As PointF, ByVal ptfBelowStart As PointF, ByVal ptfBelowEnd As PointF, ByVal angle As _
   Double)

        Dim ptfStart, ptfAdded As PointF
        Dim thresholdDistance As Single = Single.MaxValue
        Dim newDistance As Single = 0
        Dim rs1 As ISegment
        Dim ls As LineSegment
        Dim rds As RadiusSegment
        Dim numOfTotalSegments As Integer
        Dim ptfnNext As Nullable(Of PointF)
        Dim ptCenter As Windows.Point
        ' The matching tolerance is half the shortest nonzero segment, measured as the straight
        ' distance between its end points; lengths 4, 10 and 0 give a tolerance of 2. If every
        ' segment has zero length it stays at half of Single.MaxValue, so any point matches.
        For Each seg As ISegment In alIntersections
            newDistance = Geometry.Distance(seg.GetStartPoint(), seg.GetEndPoint())
            If newDistance < thresholdDistance AndAlso newDistance > 0 Then
                thresholdDistance = newDistance
            End If
        Next
        thresholdDistance = thresholdDistance / 2

        ' remove duplicate segments
        For i As Integer = alIntersections.Count - 1 To 0 Step -1
            ' Pairs are compared from the back; a match (same type and same ends, or ends swapped
            ' regardless of type) removes the earlier entry j, and i is decremented because the
            ' entry at i has shifted down by one.
            For j As Integer = i - 1 To 0 Step -1
                If alIntersections(i).SegmentType = alIntersections(j).SegmentType AndAlso _
                    alIntersections(i).GetStartPoint() = alIntersections(j).GetStartPoint() AndAlso _
                    alIntersections(i).GetEndPoint() = alIntersections(j).GetEndPoint() Then
                    ' duplicate
                ElseIf alIntersections(i).GetEndPoint() = alIntersections(j).GetStartPoint() AndAlso _
                    alIntersections(i).GetStartPoint() = alIntersections(j).GetEndPoint() Then
                    ' reversed duplicate
                Else
                    Continue For
                End If
                alIntersections.RemoveAt(j)
                i = i - 1
            Next
        Next

        ' The first and last entries are compared separately; a copy of the first is dropped from
        ' the end, and LABEL1 is reached either way.
        If alIntersections.Count > 1 Then
            ' remove start-end duplicate segments
            If alIntersections(0).SegmentType = alIntersections(alIntersections.Count - 1).SegmentType AndAlso _
                alIntersections(0).GetStartPoint() = alIntersections(alIntersections.Count - 1).GetStartPoint() AndAlso _
                alIntersections(0).GetEndPoint() = alIntersections(alIntersections.Count - 1).GetEndPoint() Then
                ' duplicate
            ElseIf alIntersections(0).GetEndPoint() = alIntersections(alIntersections.Count - 1).GetStartPoint() AndAlso _
                alIntersections(0).GetStartPoint() = alIntersections(alIntersections.Count - 1).GetEndPoint() Then
                ' reversed duplicate
            Else
                GoTo LABEL1
            End If
            alIntersections.RemoveAt(alIntersections.Count - 1)
        End If
        '-------------------------------------
LABEL1:
        ' Positions and texture coordinates are recreated on every call, unlike GrilleBarSegments.
        oGB.Positions = New List(Of Windows.Point)
        oGB.RelativeTextureCoordinates = New List(Of Windows.Point)

        ' The first remaining entry starts the walk; its start point becomes the first position
        ' and the target of the closing line.
        rs1 = alIntersections(0)
        oGB.GrilleBarSegments.Add(rs1)

        alIntersections.RemoveAt(0)

        ptfStart = rs1.GetStartPoint()
        oGB.Positions.Add(New Windows.Point(ptfStart.X, ptfStart.Y))
        ' ptCenter is the midpoint of the bar's draw start and end, so the Draw coordinates must
        ' be set before this runs. Each position's texture coordinate comes from
        ' RotatePointAroundPivot with -angle - PI / 2 around that midpoint.
        ptCenter = New Windows.Point((oGB.DrawStartX + oGB.DrawEndX) / 2, (oGB.DrawStartY + oGB.DrawEndY) / 2)
        oGB.RelativeTextureCoordinates.Add(RotatePointAroundPivot(-angle - PI / 2, oGB.Positions.Last(), ptCenter))
        ' Arc segments get extra handling through DrawLineGrilleRadiusIntersection, here for the
        ' first segment and below for each arc picked up during the walk.
        If rs1.SegmentType = SegmentTypes.Radius Then
            DrawLineGrilleRadiusIntersection(oGB, rs1, angle, ptCenter)
        End If
        ptfAdded = rs1.GetEndPoint()

        ' One iteration per remaining segment plus one, leaving room for steps along the long
        ' edges; an iteration that finds nothing adds a repeated position that is removed later.
        numOfTotalSegments = alIntersections.Count + 2 - 1
        For Cntr As Integer = 0 To numOfTotalSegments - 1
            oGB.Positions.Add(New Windows.Point(ptfAdded.X, ptfAdded.Y))
            oGB.RelativeTextureCoordinates.Add(RotatePointAroundPivot(-angle - PI / 2, oGB.Positions.Last(), ptCenter))
            Dim htIntersections As New Dictionary(Of String, PointF)
            ptfnNext = Nothing
            Dim smallestDistance As Single = Single.MaxValue
            Dim newSmallestDistance As Single
            Dim multiplier As Single = 0.001
            htIntersections.Add("ptfBelowStart", ptfBelowStart)
            htIntersections.Add("ptfBelowEnd", ptfBelowEnd)
            htIntersections.Add("ptfAboveStart", ptfAboveStart)
            htIntersections.Add("ptfAboveEnd", ptfAboveEnd)

            For Each kvp As KeyValuePair(Of String, PointF) In htIntersections
                newSmallestDistance = Geometry.Distance(kvp.Value, ptfAdded)
                ' The nearest long-edge corner within tolerance wins, and its distance plus 0.001
                ' becomes the limit a segment end must not exceed, so a segment end as close as
                ' the corner, or up to 0.001 farther, is taken in preference to walking the edge.
                If newSmallestDistance < smallestDistance AndAlso newSmallestDistance < thresholdDistance Then
                    smallestDistance = newSmallestDistance + multiplier
                    ' The corner found is mapped to the other end of the same long edge, which
                    ' becomes the fallback next point.
                    Select Case kvp.Key
                        Case "ptfBelowStart"
                            ptfnNext = htIntersections.Item("ptfBelowEnd")
                        Case "ptfBelowEnd"
                            ptfnNext = htIntersections.Item("ptfBelowStart")
                        Case "ptfAboveStart"
                            ptfnNext = htIntersections.Item("ptfAboveEnd")
                        Case "ptfAboveEnd"
                            ptfnNext = htIntersections.Item("ptfAboveStart")
                    End Select
                End If
            Next

            Dim segmentAdded As Boolean = False
            For intersectionCntr As Integer = 0 To alIntersections.Count - 1
                Dim spr As ISegment
                spr = alIntersections(intersectionCntr)

                ' A line whose start is near the current point is added as is; one whose end is
                ' near is added reversed as a new LineSegment. Either way the walk moves to its
                ' far end and the entry leaves the list.
                If spr.SegmentType = SegmentTypes.Line Then
                    If Geometry.Distance(ptfAdded, spr.GetStartPoint()) < thresholdDistance AndAlso Geometry.Distance(ptfAdded, spr.GetStartPoint()) <= smallestDistance Then
                        oGB.GrilleBarSegments.Add(spr)
                        ptfAdded = spr.GetEndPoint
                        alIntersections.RemoveAt(intersectionCntr)
                        segmentAdded = True
                        Exit For
                    ElseIf Geometry.Distance(ptfAdded, spr.GetEndPoint()) < thresholdDistance AndAlso Geometry.Distance(ptfAdded, spr.GetEndPoint()) <= smallestDistance Then
                        ls = spr
                        oGB.GrilleBarSegments.Add(New LineSegment(ls.EndX, ls.EndY, ls.StartX, ls.StartY))
                        ptfAdded = spr.GetStartPoint()
                        alIntersections.RemoveAt(intersectionCntr)
                        segmentAdded = True
                        Exit For
                    End If

                ElseIf spr.SegmentType = SegmentTypes.Radius Then
                    If Geometry.Distance(ptfAdded, spr.GetStartPoint()) < thresholdDistance AndAlso Geometry.Distance(ptfAdded, spr.GetStartPoint()) <= smallestDistance Then
                        oGB.GrilleBarSegments.Add(spr)
                        ptfAdded = spr.GetEndPoint
                        alIntersections.RemoveAt(intersectionCntr)
                        segmentAdded = True
                        DrawLineGrilleRadiusIntersection(oGB, spr, angle, ptCenter)
                        Exit For
                    ElseIf Geometry.Distance(ptfAdded, spr.GetEndPoint()) < thresholdDistance AndAlso Geometry.Distance(ptfAdded, spr.GetEndPoint()) <= smallestDistance Then
                        ' An arc matched at its end is altered before being added: StartAngle
                        ' becomes StartAngle + EndAngle and EndAngle is negated, so 0.5 and 1.0
                        ' become 1.5 and -1.0.
                        rds = spr
                        rds.StartAngle += rds.EndAngle
                        rds.EndAngle *= -1
                        oGB.GrilleBarSegments.Add(rds)
                        ptfAdded = spr.GetEndPoint
                        alIntersections.RemoveAt(intersectionCntr)
                        segmentAdded = True
                        DrawLineGrilleRadiusIntersection(oGB, rds, angle, ptCenter)
                        Exit For
                    End If
                End If
            Next

            ' With no continuing segment, the walk follows the long edge to the corner picked
            ' above; if no corner was within tolerance either, the point stays where it is for
            ' this iteration.
            If Not segmentAdded AndAlso ptfnNext IsNot Nothing Then
                oGB.GrilleBarSegments.AddLineSegment(New LineSegment(ptfAdded.X, ptfAdded.Y, ptfnNext.Value.X, ptfnNext.Value.Y))
                ptfAdded = ptfnNext.Value
            End If
        Next
        ' The closing line runs from wherever the walk ended back to the first segment's start
        ' point.
        oGB.GrilleBarSegments.AddLineSegment(New LineSegment(ptfAdded.X, ptfAdded.Y, ptfStart.X, ptfStart.Y))
        oGB.Positions.Add(New Windows.Point(ptfAdded.X, ptfAdded.Y))
        oGB.RelativeTextureCoordinates.Add(RotatePointAroundPivot(-angle - PI / 2, oGB.Positions.Last(), ptCenter))

        ' Consecutive equal positions are collapsed from the back, and the matching texture
        ' coordinate is removed too, so both lists stay index-aligned.
        For i As Integer = oGB.Positions.Count - 2 To 0 Step -1
            If oGB.Positions(i) = oGB.Positions(i + 1) Then
                oGB.Positions.RemoveAt(i + 1)
                oGB.RelativeTextureCoordinates.RemoveAt(i + 1)
            End If
        Next

        ' A last position equal to the first is dropped because the polygon closes implicitly.
        If oGB.Positions.Count > 1 AndAlso oGB.Positions(0) = oGB.Positions(oGB.Positions.Count - 1) Then
            oGB.Positions.RemoveAt(oGB.Positions.Count - 1)
            oGB.RelativeTextureCoordinates.RemoveAt(oGB.RelativeTextureCoordinates.Count - 1)
        End If

        ' Clockwise orders are reversed together with their texture coordinates, so triangulation
        ' receives an order for which PointsAreClockwise is false.
        If PointsAreClockwise(oGB.Positions) Then
            oGB.Positions.Reverse()
            oGB.RelativeTextureCoordinates.Reverse()
        End If

        ' Texture coordinates are moved to the origin after all removals and the reversal, so the
        ' shift depends only on the surviving points.
        TransformGrilleBarTextureCoordinatesToOrigin(oGB)

        ' The triangle indices refer to the final Positions list, so nothing may be removed from
        ' it after this line.
        oGB.TriangleIndices = TriangulatePolygon(oGB.Positions)

    End Sub
    ''' <summary>
    ''' Translates the texture coordinates so the smallest X and the smallest Y both become zero,
    ''' replacing the list with a new one: for (-3, 2) and (1, 5) the minimum is (-3, 2), giving (0,
    ''' 0) and (4, 3). A Nothing list is left alone, and an empty list is replaced by an empty one.
    ''' </summary>
    Public Shared Sub TransformGrilleBarTextureCoordinatesToOrigin(grilleBar As GrilleBar)

        If grilleBar.RelativeTextureCoordinates Is Nothing Then Return


        Dim smallestX As Double = Double.MaxValue
        Dim smallestY As Double = Double.MaxValue

        For Each pt As Windows.Point In grilleBar.RelativeTextureCoordinates
            If pt.X < smallestX Then smallestX = pt.X
            If pt.Y < smallestY Then smallestY = pt.Y
        Next

        Dim newRelTexCoords As New List(Of Windows.Point)(grilleBar.RelativeTextureCoordinates.Count)

        For Each pt As Windows.Point In grilleBar.RelativeTextureCoordinates
            newRelTexCoords.Add(New Windows.Point(pt.X - smallestX, pt.Y - smallestY))
        Next
        grilleBar.RelativeTextureCoordinates = newRelTexCoords

    End Sub
#End Region

End Class
