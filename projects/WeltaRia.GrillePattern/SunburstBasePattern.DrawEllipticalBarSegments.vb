' Builds the outlines of curved grille bars as lists of circular arcs and straight lines. There
' are three bar shapes: a general elliptical bar made of one major arc joined to minor arcs or
' flat ends, a quarter-elliptical corner bar, and a closed four-arc oval. DrawQuarterEllipticalBar
' derives a minor and a major radius from the bar's bounding box and passes them to
' DrawEllipticalBarSegments once for each glass layer. That method adds outer-edge arcs (radius
' plus half the thickness), inner-edge arcs (radius minus half the thickness) and the lines that
' close the ends. DrawOval derives two end arcs and two side arcs from the oval's width and
' height, using GetLine to turn a point and an angle into a direction line for
' DrawSurroundRoutines.GetConnectionPoint; it can instead lay a supplied static bar around four
' quadrants. Throughout, a RadiusSegment's EndAngle is used as a sweep added to StartAngle, and
' negative sweeps run the inner edge back the other way.
Imports System.Drawing

Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

#Region "Public Methods"
#Region "Drawing Methods"
    ''' <summary>
    ''' Draws an elliptical bar given parameters for a rectangular bar.
    ''' Assumes the ellipse is central over the rectangle.
    ''' </summary>
    ''' <param name="BarStartY">The Y coordinate of the bar's starting point</param>
    ''' <param name="MjrCenter">The center point of the major radius</param>
    ''' <param name="MjrRadius">The radius in the X axis of the ellipse</param>
    ''' <param name="MnrCenterLeft">The left side center point of the ellipse</param>
    ''' <param name="MnrCenterRight">The right side center point of the ellipse</param>
    ''' <param name="MnrRadius">The radius in the Y axis of the ellipse</param>
    ''' <param name="MnrAngle">The radians angle of the ellipse's being located in the Y axis</param>
    ''' <param name="BarThickness">The thickness of the bar</param>
    ''' <param name="StartEndX">Fixes the X coordinate of the start/end of the bar</param>
    ''' <returns>The segment lists needed to draw this elliptical bar</returns>
    ''' <remarks>
    ''' This method is usefull for any ellipse defined by its major and minor radi, but whose center is below the spanned rectangle.
    ''' </remarks>
    Private Function DrawEllipticalBarSegments(ByVal BarStartY As Single, _
                                               ByVal MjrCenter As PointF, _
                                               ByVal MjrRadius As Single, _
                                               ByVal MnrCenterLeft As PointF, _
                                               ByVal MnrCenterRight As PointF, _
                                               ByVal MnrRadius As Single, _
                                               ByVal MnrAngle As Single, _
                                               ByVal BarThickness As Single, _
                                               Optional ByVal StartEndX As Single = 0) As SegmentList
        'creates returned segment list
        Dim oSegs As New SegmentList
        'create local line and radius parameters
        Dim oLine As LineSegment
        ' oRad keeps a copy of the outer left minor arc so the left foot line can end on that
        ' arc's foot point after oRadLeft has been reused for later segments.
        Dim oRad, oRadLeft As RadiusSegment
        ' OutTheta and InTheta are the angles at which the outer and inner minor arcs reach height
        ' BarStartY; RightTheta and LeftX are the angles at which the outer and inner major arcs
        ' reach x = StartEndX.
        Dim InTheta, OutTheta As Single
        Dim RightTheta As Double
        Dim LeftX As Double
        Dim Y As Single

        ' A minor center at (0, 0) means that side has no minor arc. A Nothing PointF argument
        ' arrives as (0, 0), which is how DrawQuarterEllipticalBar marks the missing side. Y is
        ' the foot's offset from whichever minor center is present.
        If MnrCenterLeft.Y = 0 And MnrCenterLeft.X = 0 Then
            Y = BarStartY - MnrCenterRight.Y
        Else
            Y = BarStartY - MnrCenterLeft.Y
        End If
        ' Asin needs Y within the offset radius: if |Y| exceeds MnrRadius - BarThickness/2,
        ' InTheta is NaN and so is every point built from it. Example: MnrRadius 2.5, thickness 1
        ' and Y = 1 give OutTheta = Asin(1/3) ≈ 0.340 and InTheta = Asin(0.5) ≈ 0.524.
        OutTheta = Math.Asin(Y / (MnrRadius + BarThickness / 2))
        InTheta = Math.Asin(Y / (MnrRadius - BarThickness / 2))
        ' These are the horizontal insets of the full minor radius at those angles. They only seed
        ' the left foot line's X values, which are replaced whenever oRad is set.
        Dim LeftEndX As Single = MnrRadius - Math.Cos(OutTheta) * MnrRadius
        Dim rightendX As Single = MnrRadius - Math.Cos(InTheta) * MnrRadius


        ' Outer left minor arc: it starts at π - MnrAngle, where the outer major arc ends, and
        ' sweeps MnrAngle - OutTheta to π - OutTheta at the foot.
        If MnrCenterLeft.X > 0 Then
            'create the left minor radius
            oRadLeft = New RadiusSegment
            With oRadLeft
                .CenterX = MnrCenterLeft.X
                .CenterY = MnrCenterLeft.Y
                .Radius = MnrRadius + BarThickness / 2
                .SegmentType = SegmentTypes.Circular
                .StartAngle = Math.PI - MnrAngle
                .EndAngle = MnrAngle - OutTheta
            End With
            'add it to list
            oRad = oRadLeft.CloneMe
            oSegs.Add(oRadLeft)
        End If

        'create the major radius at top of bar (right) ---
        'find starting and ending angles of this start
        RightTheta = 0
        LeftX = 0
        ' Only one end can be flat. With no right minor center, the right end sits at StartEndX:
        ' π/2 + Asin((cx - StartEndX)/R) has cosine (StartEndX - cx)/R, so the arc point there has
        ' x = StartEndX. Example: cx = 50, StartEndX = 100 and outer R = 100 give π/2 + Asin(-0.5)
        ' = π/3, and 50 + 100·Cos(π/3) = 100.
        If MnrCenterRight.X = 0 And MnrCenterRight.Y = 0 Then
            RightTheta = Math.PI / 2 + Math.Asin((MjrCenter.X - StartEndX) / (MjrRadius + BarThickness / 2))
            LeftX = Math.PI / 2 + Math.Asin((MjrCenter.X - StartEndX) / (MjrRadius - BarThickness / 2))
        ElseIf MnrCenterLeft.X = 0 And MnrCenterLeft.Y = 0 Then
            ' This is the mirror branch for a missing left minor center. Because Asin is odd, it
            ' yields the same angle as the branch above. When both centers are present, both
            ' angles stay 0.
            RightTheta = Math.PI / 2 - Math.Asin((StartEndX - MjrCenter.X) / (MjrRadius + BarThickness / 2))
            LeftX = Math.PI / 2 - Math.Asin((StartEndX - MjrCenter.X) / (MjrRadius - BarThickness / 2))
        End If
        ' Outer major arc, with radius MjrRadius + BarThickness/2.
        oRadLeft = New RadiusSegment
        With oRadLeft
            .CenterX = MjrCenter.X
            .CenterY = MjrCenter.Y
            .Radius = MjrRadius + BarThickness / 2
            .SegmentType = SegmentTypes.Circular
            ' Flat right end: the arc runs from RightTheta to π - MnrAngle, where the outer left
            ' minor arc begins.
            If MnrCenterRight.X = 0 And MnrCenterRight.Y = 0 Then
                .StartAngle = RightTheta
                .EndAngle = Math.PI - RightTheta - MnrAngle
            ElseIf MnrCenterLeft.X = 0 And MnrCenterLeft.Y = 0 Then
                ' Flat left end: the arc runs from MnrAngle, where the outer right minor arc ends,
                ' to RightTheta at x = StartEndX.
                .StartAngle = MnrAngle
                .EndAngle = RightTheta - MnrAngle
            Else
                ' Both minor arcs present: the arc is symmetric about π/2, running from MnrAngle
                ' to π - MnrAngle.
                .StartAngle = MnrAngle
                .EndAngle = Math.PI - (MnrAngle * 2)
            End If
        End With
        'add it to list
        oSegs.Add(oRadLeft)

        'create the right minor radius and it's ending flat
        If MnrCenterRight.X = 0 And MnrCenterRight.Y = 0 Then
            ' Flat right end: a vertical line at StartEndX from the outer arc point at RightTheta
            ' to the inner arc point at LeftX. Cos(π/2 - θ) equals Sin θ, which gives each point's
            ' Y.
            oLine = New LineSegment(StartEndX, _
                                    Convert.ToSingle(MjrCenter.Y + (MjrRadius + BarThickness / 2) * Math.Cos(Math.PI / 2 - RightTheta)), _
                                    StartEndX, _
                                    Convert.ToSingle(MjrCenter.Y + (MjrRadius - BarThickness / 2) * Math.Cos(Math.PI / 2 - LeftX)))
            oSegs.Add(oLine)
        Else
            ' Outer right minor arc, from OutTheta at the foot to MnrAngle, where the outer major
            ' arc starts.
            oRadLeft = New RadiusSegment
            With oRadLeft
                .CenterX = MnrCenterRight.X
                .CenterY = MnrCenterRight.Y
                .Radius = MnrRadius + BarThickness / 2
                .SegmentType = SegmentTypes.Circular
                .StartAngle = 0 + OutTheta
                .EndAngle = MnrAngle - OutTheta
            End With
            oSegs.Add(oRadLeft)
            ' Foot line at BarStartY. EndX is the outer right arc's foot point. The StartX set
            ' here is replaced below by the inner arc's foot point once that arc exists.
            oLine = New LineSegment
            With oLine
                .StartX = MnrCenterRight.X + MnrRadius - BarThickness / 2 - rightendX
                .StartY = BarStartY
                .EndX = Convert.ToSingle((oRadLeft.Radius * Math.Cos(oRadLeft.StartAngle)) + oRadLeft.CenterX)
                .EndY = BarStartY
            End With
            ' Inner right minor arc: it starts at MnrAngle and ends at StartAngle + EndAngle =
            ' InTheta, on the foot.
            oRadLeft = New RadiusSegment
            With oRadLeft
                .CenterX = MnrCenterRight.X
                .CenterY = MnrCenterRight.Y
                .Radius = MnrRadius - BarThickness / 2
                .SegmentType = SegmentTypes.Circular
                .StartAngle = MnrAngle
                .EndAngle = -MnrAngle + InTheta
            End With
            ' The inner arc's foot point closes the foot line. The line is added before the inner
            ' arc, so it sits between the outer and inner right arcs in the list.
            With oLine
                .StartX = Convert.ToSingle((oRadLeft.Radius * Math.Cos(oRadLeft.StartAngle + oRadLeft.EndAngle)) + oRadLeft.CenterX)
            End With
            oSegs.Add(oLine)
            oSegs.Add(oRadLeft)
        End If

        'create the major radius at the bottom of the bar (left) ---
        'find starting and ending angles of this end
        oRadLeft = New RadiusSegment
        ' Inner major arc, with radius MjrRadius - BarThickness/2. Its sweep is negative, so it
        ' runs opposite to the outer major arc.
        With oRadLeft
            .CenterX = MjrCenter.X
            .CenterY = MjrCenter.Y
            .Radius = MjrRadius - BarThickness / 2
            .SegmentType = SegmentTypes.Circular
            ' Flat right end: the arc runs from π - MnrAngle back to LeftX, because adding
            ' MnrAngle - (π - LeftX) to the start gives LeftX.
            If MnrCenterRight.X = 0 And MnrCenterRight.Y = 0 Then
                .StartAngle = Math.PI - MnrAngle
                .EndAngle = Convert.ToSingle(MnrAngle - (Math.PI - LeftX))
            ElseIf MnrCenterLeft.X = 0 And MnrCenterLeft.Y = 0 Then
                ' Flat left end: the arc runs from LeftX back to MnrAngle.
                .StartAngle = LeftX
                .EndAngle = -(LeftX - MnrAngle)
            Else
                ' Both minor arcs present: the arc runs from π - MnrAngle back to MnrAngle.
                .StartAngle = Math.PI - MnrAngle
                .EndAngle = -(Math.PI - (MnrAngle * 2))
            End If
        End With
        oSegs.Add(oRadLeft)

        'draw the left minor radius if it exists
        If MnrCenterLeft.X > 0 Then 'draw inner left radius
            ' Inner left minor arc: it runs from π - InTheta at the foot to π - MnrAngle, where
            ' the inner major arc ends, mirroring the inner right arc.
            oRadLeft = New RadiusSegment
            With oRadLeft
                .CenterX = MnrCenterLeft.X
                .CenterY = MnrCenterLeft.Y
                .Radius = MnrRadius - BarThickness / 2
                .SegmentType = SegmentTypes.Circular
                .StartAngle = Math.PI - InTheta
                .EndAngle = -MnrAngle + InTheta
            End With
            oSegs.Add(oRadLeft)
            'now draw line from end of this radius to other radius
            oLine = New LineSegment
            ' Left foot line at BarStartY, from the inner left arc's foot to the outer left arc's
            ' foot.
            With oLine
                .StartX = MnrCenterLeft.X - MnrRadius + BarThickness / 2 + rightendX
                .StartY = BarStartY
                .EndX = MnrCenterLeft.X - MnrRadius - BarThickness / 2 + LeftEndX
                .EndY = BarStartY
                ' oRad is always set when this branch runs, since both places use the same
                ' MnrCenterLeft.X > 0 test. Its StartAngle + EndAngle is π - OutTheta, so CenterX
                ' - R·Cos(OutTheta) is the outer arc's foot X. StartX becomes the inner arc's
                ' start point at π - InTheta.
                If IsNothing(oRad) = False Then
                    .StartX = Convert.ToSingle((oRadLeft.Radius * Math.Cos(oRadLeft.StartAngle)) + oRadLeft.CenterX)
                    .EndX = Convert.ToSingle(oRad.CenterX - (oRad.Radius * Math.Cos(Math.PI - (oRad.EndAngle + oRad.StartAngle))))
                End If
            End With
            oSegs.Add(oLine)
        Else
            'just draw a flat line
            oLine = New LineSegment
            ' Flat left end at StartEndX: Sin of LeftX and Sin of RightTheta give the inner and
            ' outer major arcs' Y at that X.
            With oLine
                .StartX = StartEndX
                .EndX = StartEndX
                .StartY = Convert.ToSingle(MjrCenter.Y + (MjrRadius - BarThickness / 2) * Math.Sin(LeftX))
                .EndY = Convert.ToSingle(MjrCenter.Y + (MjrRadius + BarThickness / 2) * Math.Sin(RightTheta))
            End With
            oSegs.Add(oLine)
        End If
        'return results
        Return oSegs
    End Function

    ''' <summary>
    ''' Draw a Quarter Elliptical Grille Bar
    ''' </summary>
    Private Function DrawQuarterEllipticalBar(ByVal oGlass As Glass, _
                                              ByVal BarStartX As Single, _
                                              ByVal BarStartY As Single, _
                                              ByVal BarWidth As Single, _
                                              ByVal BarHeight As Single, _
                                              ByVal BarThickness As Single, _
                                              ByVal oSurroundGlass As Glass, _
                                              ByVal oSpacerGlass As Glass, _
                                              ByVal JoineryType As BasePatternLibrary.JoineryInfo) As GrilleBar
        'Get the basic info from the selected glass
        Dim THETA As Double


        ' r is the minor radius at the corner and RAD is the major radius, both derived from the
        ' bounding box. THETA is passed on as the angle where the two arcs meet.
        Dim ar, a, r, RAD As Double
        Dim oGrilleBar As GrilleBar
        Dim wgt As Integer
        Dim p2, p1 As PointF
        Dim oGlassType As FacingTypes
        Dim oWindowType As WindowTypes

        ' Example used below: BarWidth 4 and BarHeight 3 give a = 5 and ar = Atan(0.75).
        a = Math.Sqrt((BarHeight ^ 2) + (BarWidth ^ 2))

        ar = Math.Atan(BarHeight / BarWidth)
        ' Now the radius is
        r = (a - (BarWidth - BarHeight)) / 2 / Math.Cos(ar)
        ' r = (a - (W - H))/2/Cos(ar), which is (5 - 1)/2/0.8 = 2.5 in the example. RAD = r + (W -
        ' r)/Sin(2·Atan((H - r)/(W - r))) = 2.5 + 1.5/Sin(2·Atan(1/3)) = 2.5 + 1.5/0.6 = 5.
        RAD = r + ((BarWidth - r) / Math.Sin(Math.Atan((BarHeight - r) / (BarWidth - r)) * 2))
        ' Now the theta is
        THETA = Math.Atan((RAD - BarHeight) / (BarWidth - r))
        ' THETA = Atan((RAD - H)/(W - r)), which is Atan(2/1.5) ≈ 0.927 in the example.
        ' oWindowType and oGlassType are not assigned anywhere else in this method, so the facing
        ' tests below depend on what this call leaves in oGlassType.
        GetGlassShape(oGlass, oWindowType, oGlassType)

        oGrilleBar = New GrilleBar
        ' Both facings put the major center at height BarStartY + BarHeight - RAD (BarStartY - 2
        ' in the example). They differ in which side edge holds the center and in which corners
        ' the drawn start and end lie.
        With oGrilleBar
            .GrilleBarType = GrilleBarTypes.Radial
            If oGlassType = FacingTypes.Left Then
                .CenterX = BarStartX + BarWidth
                .CenterY = CSng(BarStartY + BarHeight - RAD)
                .DrawEndX = BarStartX
                .DrawEndY = BarStartY
                .DrawStartX = BarStartX + BarWidth
                .DrawStartY = BarStartY + BarHeight
                .EndTouch = True
                .Radius = CSng(RAD)
                .StartTouch = True
            Else 'right hand glass
                .CenterX = BarStartX
                .CenterY = CSng(BarStartY + BarHeight - RAD)
                .DrawEndX = BarStartX
                .DrawEndY = BarStartY + BarHeight
                .DrawStartX = BarStartX + BarWidth
                .DrawStartY = BarStartY
                .EndTouch = True
                .Radius = CSng(RAD)
                .StartTouch = True
            End If
        End With

        ' Left facing: p2 is the minor center, r in from the left edge on line BarStartY, and p1
        ' is the major center. Passing Nothing for MnrCenterRight gives (0, 0), so
        ' DrawEllipticalBarSegments builds a flat right end at StartEndX.
        If oGlassType = FacingTypes.Left Then
            p2 = New PointF(BarStartX + r, BarStartY)
            p1 = New PointF(BarStartX + BarWidth, CSng(BarStartY + BarHeight - RAD))
            'Now the side bars, these are the same for all cases
            For wgt = 0 To 2 Step 1 'do for the glass, the surround glass, and the spacer
                ' Each pass picks one layer: 0 the pane itself, 1 the surround glass, 2 the spacer
                ' glass. A missing layer is skipped.
                Dim oGlasstoUse As Glass = Nothing
                'get the glass piece to apply this to
                If wgt = 0 Then
                    oGlasstoUse = oGlass
                ElseIf wgt = 1 Then
                    oGlasstoUse = oSurroundGlass
                ElseIf wgt = 2 Then
                    oGlasstoUse = oSpacerGlass
                End If
                If Not IsNothing(oGlasstoUse) Then
                    ' For corner glass, the foot height is taken from each layer's own DOStartY.
                    ' p1 and p2 were fixed before the loop, so only the foot and the flat end
                    ' move. BarStartY is a ByVal copy, so the change stays in this method but
                    ' carries into later passes.
                    If oGlass.GlassShape = WindowTypes.Corner Then
                        BarStartY = oGlasstoUse.DOStartY
                        BarWidth = oGlasstoUse.DOStartX + oGlasstoUse.DOWidth - BarStartX
                    End If

                    ' The flat end sits at the layer's right edge, DOStartX + DOWidth. The pane
                    ' uses BarThickness. The surround uses the internal grille thickness and the
                    ' spacer uses the exterior grille thickness, each only when that thickness is
                    ' above zero; the exterior also needs DrawGrilleBars.
                    If wgt = 0 Then
                        'create the segment list for the window pane's grille bar
                        oGrilleBar.GrilleBarSegments = DrawEllipticalBarSegments(BarStartY, p1, CSng(RAD), p2, Nothing, CSng(r), CSng(THETA), BarThickness, oGlasstoUse.DOStartX + oGlasstoUse.DOWidth)
                    ElseIf wgt = 1 And JoineryType.InternalGrilles.BarThickness > 0 Then
                        oGrilleBar.GrilleBarSegmentsInternal = DrawEllipticalBarSegments(BarStartY, p1, CSng(RAD), p2, Nothing, CSng(r), CSng(THETA), JoineryType.InternalGrilles.BarThickness, oGlasstoUse.DOStartX + oGlasstoUse.DOWidth)
                    ElseIf wgt = 2 And JoineryType.ExteriorGrilles.DrawGrilleBars And JoineryType.ExteriorGrilles.BarThickness > 0 Then
                        oGrilleBar.GrilleBarSegmentsAirSpace = DrawEllipticalBarSegments(BarStartY, p1, CSng(RAD), p2, Nothing, CSng(r), CSng(THETA), JoineryType.ExteriorGrilles.BarThickness, oGlasstoUse.DOStartX + oGlasstoUse.DOWidth)
                    End If

                End If
            Next wgt


        Else 'it's a right hand glass (0 to 90 degrees)

            ' Right facing swaps the roles: the minor center sits r in from the right edge and is
            ' passed as MnrCenterRight, with Nothing for the left. The flat end is therefore on
            ' the left, at the layer's DOStartX.
            p1 = New PointF(BarStartX + BarWidth - r, BarStartY)
            p2 = New PointF(BarStartX, CSng(BarStartY + BarHeight - RAD))
            'Now the side bars, these are the same for all cases
            For wgt = 0 To 2 Step 1 'do for the glass, the surround glass, and the spacer
                Dim oGlasstoUse As Glass = Nothing
                'get the glass piece to apply this to
                If wgt = 0 Then
                    oGlasstoUse = oGlass
                ElseIf wgt = 1 Then
                    oGlasstoUse = oSurroundGlass
                ElseIf wgt = 2 Then
                    oGlasstoUse = oSpacerGlass
                End If
                If Not IsNothing(oGlasstoUse) Then
                    ' Here corner glass resets only the foot height.
                    If oGlass.GlassShape = WindowTypes.Corner Then
                        BarStartY = oGlasstoUse.DOStartY
                    End If

                    If wgt = 0 Then
                        'create the segment list for the window pane's grille bar
                        oGrilleBar.GrilleBarSegments = DrawEllipticalBarSegments(BarStartY, p2, CSng(RAD), Nothing, p1, CSng(r), CSng(THETA), BarThickness, oGlasstoUse.DOStartX)
                    ElseIf wgt = 1 And JoineryType.InternalGrilles.BarThickness > 0 Then
                        oGrilleBar.GrilleBarSegmentsInternal = DrawEllipticalBarSegments(BarStartY, p2, CSng(RAD), Nothing, p1, CSng(r), CSng(THETA), JoineryType.InternalGrilles.BarThickness, oGlasstoUse.DOStartX)
                    ElseIf wgt = 2 And JoineryType.ExteriorGrilles.DrawGrilleBars And JoineryType.ExteriorGrilles.BarThickness > 0 Then
                        oGrilleBar.GrilleBarSegmentsAirSpace = DrawEllipticalBarSegments(BarStartY, p2, CSng(RAD), Nothing, p1, CSng(r), CSng(THETA), JoineryType.ExteriorGrilles.BarThickness, oGlasstoUse.DOStartX)
                    End If
                End If
            Next wgt

        End If

        ' Segment lists for skipped layers are not assigned here.
        Return oGrilleBar
    End Function


    ''' <summary>
    ''' Draws the Oval grille bar.
    ''' </summary>
    ''' <param name="oGlass">The glass piece to find the grille bars' locations for</param>
    ''' <param name="DrawCenterX">The x coordinate of the oval's center</param>
    ''' <param name="DrawCenterY">The y coordinate of the oval's center</param>
    ''' <param name="Width">The overall width of this oval</param>
    ''' <param name="Height">The overall height of this oval</param>
    ''' <param name="Barthickness">The thickness of the grille bars</param>
    ''' <param name="oSurroundGlass">The exterior Surround Glass</param>
    ''' <param name="oSpacerGlass">The spacer glass</param>
    ''' <param name="JoineryType">The joinery specifications of this grille bar</param>
    ''' <param name="UseStaticBar">Whether we are making the grillebar static (unmoving)</param>
    ''' <param name="StaticBar">The segment lists defining the shape of the static bar</param>
    ''' <returns>The GrllleBar object of the grillebars</returns>
    ''' <remarks>Grille bar width does not affect this grille bar style in the draw calcs</remarks>
    Private Function DrawOval(ByVal oGlass As Glass, _
                                   ByVal DrawCenterX As Single, _
                                   ByVal DrawCenterY As Single, _
                                   ByVal Width As Single, _
                                   ByVal Height As Single, _
                                   ByVal Barthickness As Single, _
                                   ByVal oSurroundGlass As Glass, _
                                   ByVal oSpacerGlass As Glass, _
                                   ByRef JoineryType As JoineryInfoSunburst, _
                                   ByVal UseStaticBar As Boolean, _
                                   ByRef StaticBar As StaticOvalBars) As GrilleBar
        'Calcs for the Oval GrilleBar

        'Quarter up grille attributes
        Dim GrilleStartX As Single
        ' BarIsRotated is only ever set to True, inside the static-bar branch, so once set it
        ' stays set for the later layers.
        Dim BarIsRotated As Boolean

        'Elliptical attributes
        Barthickness = Barthickness
        ' A static bar with no segments falls back to the computed four-arc oval.
        If IsNothing(StaticBar) = False Then
            If IsNothing(StaticBar.Segs) Then UseStaticBar = False
        End If

        Dim RadiusY As Single
        Dim radiusX As Single
        Dim RadiusXHypotenuse As Single
        Dim RadiusHypotenuse As Single
        Dim GrilleStartY As Single
        Dim AngleFromCenterYForRadiusXLine As Single

        ' radiusX holds the full Width, so radiusX / 2 below is the half-width. Example used
        ' below: Width 200 and Height 100, so RadiusY is 50.
        RadiusY = Height / 2
        radiusX = Width
        GrilleStartY = DrawCenterY
        RadiusXHypotenuse = radiusX / 2
        RadiusHypotenuse = Math.Sqrt(RadiusXHypotenuse ^ 2 + RadiusY ^ 2) 'Distance from braberen to arc midpoint.

        Dim StraightLineGrillesHeight As Single

        ' This equals Atan(half-width / half-height), about 1.107 rad (63.4°) in the example. It
        ' is the angle of the lines through the end-arc centers built below, and the arcs are
        ' split at it.
        AngleFromCenterYForRadiusXLine = Math.PI / 2 - Math.Atan(RadiusY / (radiusX / 2))

        Dim StraightLineGrillesAngle As Single
        ' The complement of that angle, about 0.464 rad in the example.
        StraightLineGrillesAngle = Math.Abs(AngleFromCenterYForRadiusXLine - (Math.PI / 2))

        Dim StraightLineGrillesLength As Single
        ' Half-width minus half-height, 50 in the example. A negative value (taller than wide)
        ' switches the sign used just below.
        StraightLineGrillesLength = radiusX / 2 - RadiusY
        Dim StraightLineGrillesWidth As Single
        StraightLineGrillesWidth = Math.Abs(Math.Sin((StraightLineGrillesAngle) - (Math.PI / 2)) * StraightLineGrillesLength)
        If StraightLineGrillesLength < 0 Then
            StraightLineGrillesWidth = radiusX / 2 + StraightLineGrillesWidth
        Else
            StraightLineGrillesWidth = radiusX / 2 - StraightLineGrillesWidth
        End If
        ' In the example: 0.894 × 50 = 44.72, then 100 - 44.72 = 55.28, divided by Cos(0.464)
        ' gives 61.80, and the height is half of that, 30.90.
        StraightLineGrillesWidth = StraightLineGrillesWidth / Math.Cos(StraightLineGrillesAngle)
        StraightLineGrillesHeight = StraightLineGrillesWidth / 2
        Dim RadiusYlineX As Single

        RadiusYlineX = (Math.Sin(StraightLineGrillesAngle) * StraightLineGrillesHeight)
        Dim YlineEndX As Single

        ' This gives a point on a line at the split angle: (172.36, 13.82) in the example.
        YlineEndX = radiusX - (Math.Cos(StraightLineGrillesAngle) * StraightLineGrillesHeight)

        Dim RadiusYLine As LineSegment
        Dim EllipseXLine As LineSegment
        ' RadiusYLine runs through that point at the split angle, and EllipseXLine is the x axis.
        ' The crossing point reported by GetConnectionPoint is at x ≈ 165.45 in the example.
        RadiusYLine = GetLine(YlineEndX, RadiusYlineX, AngleFromCenterYForRadiusXLine)
        EllipseXLine = GetLine(0, 0, 0)

        Dim radiusXConnectX As Double, radiusXConnectY As Double

        DrawSurroundRoutines.GetConnectionPoint(RadiusYLine, EllipseXLine, radiusXConnectX, radiusXConnectY)

        Dim Grille2StartX As Single

        ' Width minus that crossing X is the end-arc radius, about 34.55 in the example, kept in
        ' RadiusYStartX.
        Grille2StartX = radiusX - radiusXConnectX

        Dim RadiusYStartX As Single

        RadiusYStartX = Grille2StartX

        ' This is the offset of each end-arc center from DrawCenterX: (200 - 69.1)/2 ≈ 65.45, so
        ' each end arc reaches 65.45 + 34.55 = 100, the half-width. Grille2StartX and GrilleStartX
        ' then become the absolute left and right end-arc centers.
        GrilleStartX = (radiusX - (Grille2StartX * 2)) / 2

        Grille2StartX = DrawCenterX - GrilleStartX

        GrilleStartX = DrawCenterX + GrilleStartX

        Dim RadiusEndX As Double, RadiusEndY As Double

        Dim RadiusXAngle As Single
        Dim EllipseCenterY As Single
        Dim RadiusXLine As LineSegment
        Dim EllipseYLine As LineSegment

        RadiusXAngle = (Math.Atan((Height / 2 - RadiusYStartX) / (radiusX / 2 - RadiusYStartX)) * 2)

        ' Side-arc radius, by the same construction as RAD in DrawQuarterEllipticalBar: 34.55 +
        ' 65.45/Sin(2·Atan(15.45/65.45)) ≈ 34.55 + 65.45/0.447 ≈ 180.9 in the example.
        EllipseCenterY = RadiusYStartX + ((radiusX / 2 - RadiusYStartX) / Math.Sin((Math.Atan((Height / 2 - RadiusYStartX) / (radiusX / 2 - RadiusYStartX)) * 2)))

        ' These lines start from the two end-arc centers at y = 0 and mirror each other about the
        ' vertical, so they meet on the center line at the first side-arc center, whose Y is then
        ' shifted by GrilleStartY. In the example they meet 146.35 along each line, equal to 180.9
        ' - 34.55, so the side arc is tangent to both end arcs.
        RadiusXLine = GetLine(Grille2StartX, 0, (Math.PI - AngleFromCenterYForRadiusXLine))
        EllipseYLine = GetLine(GrilleStartX, 0, AngleFromCenterYForRadiusXLine)

        'connect or get the intercept of the two radii
        DrawSurroundRoutines.GetConnectionPoint(RadiusXLine, EllipseYLine, RadiusEndX, RadiusEndY)

        RadiusEndY = RadiusEndY + GrilleStartY
        Dim GrilleStartYtoCenter As Single
        Dim GrilleEndYtoCenter As Double

        ' The second side-arc center mirrors the first across DrawCenterY. In the example both
        ' centers sit 130.9 from it, and 180.9 - 130.9 = 50 is the half-height.
        GrilleStartYtoCenter = DrawCenterY - RadiusEndY
        GrilleEndYtoCenter = DrawCenterY + GrilleStartYtoCenter


        Dim SegList As SegmentList
        Dim Oval As GrilleBar

        'create the grille bar
        SegList = New SegmentList
        Oval = New GrilleBar
        ' Radius reports the larger of the side-arc and end-arc radii; the static branch replaces
        ' it.
        With Oval
            .CenterX = DrawCenterX
            .CenterY = DrawCenterY
            .DrawEndX = DrawCenterX - Width / 2
            .DrawStartX = DrawCenterX + Width / 2
            .DrawStartY = GrilleStartY
            .DrawEndY = GrilleStartY
            .StartTouch = True
            .EndTouch = True

            If EllipseCenterY > RadiusYStartX Then
                .Radius = EllipseCenterY
            Else
                .Radius = RadiusYStartX
            End If

            .GrilleBarType = GrilleBarTypes.Radial
        End With

        Dim i As Integer
        Dim BarIsGlass As Boolean
        Dim CurrentBarThickness As Single

        ' Four layers: 0 the pane with Barthickness, 1 the surround glass with Barthickness, 2 the
        ' spacer or internal grille with the internal thickness, and 3 the exterior grille. A
        ' layer marked BarIsGlass gets no segments.
        For i = 0 To 3
            'first find out the current bar thickness
            BarIsGlass = False
            ' A fresh list is needed for each pass because the list object is handed to the
            ' GrilleBar below.
            SegList = New SegmentList ' clear out the segment list before each bar
            Select Case i
                Case 0
                    CurrentBarThickness = Barthickness
                Case 1
                    If IsNothing(oSurroundGlass) = False Then
                        CurrentBarThickness = Barthickness
                    Else 'glass piece does not exist
                        BarIsGlass = True
                    End If
                Case 2
                    ' With spacer glass present, the internal thickness is used even when it is 0.
                    ' Without spacer glass, the layer is drawn only if that thickness is above
                    ' zero.
                    If IsNothing(oSpacerGlass) = False Then
                        CurrentBarThickness = JoineryType.InternalGrilles.BarThickness
                    Else 'internal grille
                        If JoineryType.InternalGrilles.BarThickness > 0 Then
                            CurrentBarThickness = JoineryType.InternalGrilles.BarThickness
                        Else
                            'joinery does not exist
                            BarIsGlass = True
                        End If
                    End If
                Case 3
                    'tests joinery to have external grille with width > 0
                    If JoineryType.ExteriorGrilles.DrawGrilleBars And JoineryType.ExteriorGrilles.BarThickness > 0 Then
                        CurrentBarThickness = JoineryType.ExteriorGrilles.BarThickness
                    Else
                        BarIsGlass = True
                    End If
            End Select


            'if the bar is glass then we don't want to draw it, so we only know what to draw if BarIsGlass = False
            If BarIsGlass = False Then
                ' set up all the center points for this bar


                If UseStaticBar = True Then
                    Dim iSegcount As Integer
                    Dim segToCheck As StaticSeg
                    Dim j As Integer
                    Dim iPass As Integer
                    Dim SegAngle As Single
                    Dim SegAngleRadians As Single
                    Dim radiusToProposeEndPointsForCircumscribingRadiuses As Single = 0
                    Dim segCount As Integer
                    Dim lowestRadius As Single = 999


                    ' The static bar is rotated when the requested orientation disagrees with the
                    ' window's proportions. Rotation swaps each segment's X and Y offsets and
                    ' starts the angle walk a quarter turn later.
                    Select Case JoineryType.StaticOvalBarOrientation
                        Case staticOvalOrientation.HeightGreaterThanWidth
                            If Me.window.Width > window.Height Then
                                BarIsRotated = True
                            End If
                        Case staticOvalOrientation.WidthGreaterThanHeight
                            If Me.window.Height > window.Width Then
                                BarIsRotated = True
                            End If
                    End Select
                    Dim currentAngleFromStart As Single = 0

                    ' Missing sweeps are filled in and written back into StaticBar, which is
                    ' ByRef, so later layers and the caller see them and those segments are not
                    ' recomputed. Each missing sweep is GetAngle from this segment's offset to the
                    ' next one, less the angle already used. The last segment takes what remains
                    ' of π/2, so sweeps computed here for one quarter total a quarter turn.
                    For j = 0 To UBound(StaticBar.Segs)
                        'this computes the sweep angle for all segments if it is not given
                        segToCheck = StaticBar.Segs(j)
                        If segToCheck.SweepAngle <= 0 Then
                            Dim startX As Single
                            Dim startY As Single
                            Dim endX As Single
                            Dim endY As Single
                            startX = segToCheck.XOffset
                            startY = segToCheck.Yoffset
                            'check if this is the last segment
                            If j <> UBound(StaticBar.Segs) Then
                                endX = StaticBar.Segs(j + 1).XOffset
                                endY = StaticBar.Segs(j + 1).Yoffset
                                SegAngle = SharedLibrary.DrawingHelpers.GetAngle(startX, startY, endX, endY)
                                SegAngle = Math.Abs(currentAngleFromStart - SegAngle)
                            Else 'the last segment
                                ' Example: if the earlier segments used 0.5 and 0.6 rad, the last
                                ' one gets π/2 - 1.1 ≈ 0.471.
                                SegAngle = Math.PI / 2 - currentAngleFromStart
                            End If
                            currentAngleFromStart += SegAngle
                            StaticBar.Segs(j).SweepAngle = SegAngle
                        End If
                    Next

                    ' segCount is the last index, so each quarter visits every segment.
                    Dim ends As Integer = UBound(StaticBar.Segs)
                    segCount = ends
                    ' Pass 0 draws each segment at its own radius and pass 1 at radius +
                    ' Barthickness, giving both edges of the bar. The layer thickness chosen above
                    ' is replaced here.
                    For iPass = 0 To 1
                        Select Case iPass
                            Case 0
                                CurrentBarThickness = 0
                            Case 1
                                CurrentBarThickness = Barthickness
                        End Select
                        ' get the current segment center points
                        SegAngleRadians = Math.PI
                        ' The running angle carries across all four corners within a pass. It
                        ' starts at π (3π/2 when rotated), and each segment subtracts its sweep,
                        ' so a quarter whose sweeps total π/2 moves it a quarter turn.
                        If BarIsRotated Then SegAngleRadians = Math.PI * 3 / 2
                        ' Each corner mirrors the offsets by the signs in CornerSideX and
                        ' CornerSideY. Alternate corners walk the segment list in reverse, because
                        ' a mirrored quarter runs the other way.
                        For j = 1 To 4 '  the four corners 1=northeast then counterclockwise
                            Dim CornerSideX As Single
                            Dim CornerSideY As Single
                            Dim startSegIndex As Integer
                            Dim endSegIndex As Integer
                            Dim incrementSegIndex As Integer
                            If BarIsRotated Then ' and that are running clockwise..
                                Select Case j
                                    Case 3
                                        CornerSideX = 1
                                        CornerSideY = 1
                                        startSegIndex = 0
                                        endSegIndex = segCount
                                        incrementSegIndex = 1
                                    Case 2
                                        CornerSideX = -1
                                        CornerSideY = 1
                                        startSegIndex = segCount
                                        endSegIndex = 0
                                        incrementSegIndex = -1
                                    Case 1
                                        CornerSideX = -1
                                        CornerSideY = -1
                                        startSegIndex = 0
                                        endSegIndex = segCount
                                        incrementSegIndex = 1
                                    Case 4
                                        CornerSideX = 1
                                        CornerSideY = -1
                                        startSegIndex = segCount
                                        endSegIndex = 0
                                        incrementSegIndex = -1
                                End Select
                            Else '  bar is running counterclockwise..
                                Select Case j
                                    Case 2
                                        CornerSideX = 1
                                        CornerSideY = 1
                                        startSegIndex = segCount
                                        endSegIndex = 0
                                        incrementSegIndex = -1
                                    Case 1
                                        CornerSideX = -1
                                        CornerSideY = 1
                                        startSegIndex = 0
                                        endSegIndex = segCount
                                        incrementSegIndex = 1
                                    Case 4
                                        CornerSideX = -1
                                        CornerSideY = -1
                                        startSegIndex = segCount
                                        endSegIndex = 0
                                        incrementSegIndex = -1
                                    Case 3
                                        CornerSideX = 1
                                        CornerSideY = -1
                                        startSegIndex = 0
                                        endSegIndex = segCount
                                        incrementSegIndex = 1
                                End Select
                            End If
                            '   loop through all segments
                            For iSegcount = startSegIndex To endSegIndex Step incrementSegIndex
                                Dim ThisStaticSeg As StaticSeg
                                ThisStaticSeg = StaticBar.Segs(iSegcount)
                                Dim segToUse As New RadiusSegment
                                ' set up whether or not we are switching the x & y offsets for vertically oriented bars.
                                If BarIsRotated = False Then
                                    segToUse.CenterX = DrawCenterX + (ThisStaticSeg.XOffset * CornerSideX)
                                    segToUse.CenterY = DrawCenterY + (ThisStaticSeg.Yoffset * CornerSideY)
                                Else
                                    segToUse.CenterX = DrawCenterX + (ThisStaticSeg.Yoffset * CornerSideX)
                                    segToUse.CenterY = DrawCenterY + (ThisStaticSeg.XOffset * CornerSideY)
                                End If

                                ' Each arc starts at the running angle after its sweep is
                                ' subtracted and spans SweepAngle, so it ends where the previous
                                ' arc started.
                                SegAngleRadians -= ThisStaticSeg.SweepAngle
                                segToUse.StartAngle = SegAngleRadians
                                segToUse.EndAngle = ThisStaticSeg.SweepAngle

                                ' Tracks the largest and smallest static radii. lowestRadius
                                ' starts at 999, so only radii below that are counted.
                                segToUse.Radius = ThisStaticSeg.Radius + CurrentBarThickness
                                If ThisStaticSeg.Radius > radiusToProposeEndPointsForCircumscribingRadiuses Then
                                    radiusToProposeEndPointsForCircumscribingRadiuses = ThisStaticSeg.Radius
                                End If
                                If ThisStaticSeg.Radius < lowestRadius Then
                                    lowestRadius = ThisStaticSeg.Radius
                                End If
                                ' Moves StartAngle into a non-negative range by adding whole
                                ' turns.
                                While segToUse.StartAngle < 0
                                    segToUse.StartAngle += CSng(Math.PI * 2)
                                End While
                                SegList.Add(segToUse)
                            Next

                        Next
                    Next
                    ' Uses the same test as the computed oval: the largest static radius when the
                    ' side arc is larger than the end arc, otherwise the smallest.
                    If EllipseCenterY > RadiusYStartX Then
                        Oval.Radius = radiusToProposeEndPointsForCircumscribingRadiuses
                    Else
                        Oval.Radius = lowestRadius
                    End If
                Else
                    ' The computed oval is eight arcs: four on the outer edge at radius +
                    ' thickness/2, then four on the inner edge at radius - thickness/2 with
                    ' negative sweeps. With A as the split angle (63.4° in the example), the outer
                    ' end arcs span 180° ± A and 0° ± A, and the side arcs span 90° ± (90° - A)
                    ' and 270° ± (90° - A), together a full turn.
                    Dim TopArc As New RadiusSegment
                    With TopArc
                        .CenterX = Grille2StartX
                        .CenterY = GrilleStartY
                        .Radius = RadiusYStartX + CurrentBarThickness / 2
                        .SegmentType = SegmentTypes.Circular
                        .StartAngle = CSng(Math.PI - AngleFromCenterYForRadiusXLine)
                        .EndAngle = CSng(AngleFromCenterYForRadiusXLine * 2)
                    End With
                    SegList.Add(TopArc)

                    '  Radius X 

                    TopArc = New RadiusSegment

                    ' Outer side arc on the first side-arc center, from A to π - A.
                    With TopArc
                        .CenterX = RadiusEndX
                        .CenterY = RadiusEndY
                        .Radius = EllipseCenterY + CurrentBarThickness / 2
                        .SegmentType = SegmentTypes.Circular
                        .StartAngle = AngleFromCenterYForRadiusXLine
                        .EndAngle = CSng(Math.PI - 2 * AngleFromCenterYForRadiusXLine)
                    End With
                    SegList.Add(TopArc)

                    TopArc = New RadiusSegment

                    With TopArc
                        .CenterX = GrilleStartX
                        .CenterY = GrilleStartY
                        .Radius = RadiusYStartX + CurrentBarThickness / 2
                        .SegmentType = SegmentTypes.Circular
                        .StartAngle = CSng(Math.PI * 2 - AngleFromCenterYForRadiusXLine)
                        .EndAngle = CSng(AngleFromCenterYForRadiusXLine * 2)
                    End With

                    SegList.Add(TopArc)

                    ' Now the Outer arc for the left hand underneath

                    TopArc = New RadiusSegment

                    ' Outer side arc on the mirrored center, from π + A to 2π - A.
                    With TopArc
                        .CenterX = RadiusEndX
                        .CenterY = GrilleEndYtoCenter

                        .Radius = EllipseCenterY + CurrentBarThickness / 2
                        .SegmentType = SegmentTypes.Circular
                        .StartAngle = CSng(Math.PI + AngleFromCenterYForRadiusXLine)
                        .EndAngle = CSng(Math.PI - AngleFromCenterYForRadiusXLine * 2)
                    End With

                    SegList.Add(TopArc)

                    'Start the inner lower arc going from right to left 
                    TopArc = New RadiusSegment

                    ' The inner edge begins here: this arc runs from 2π - A back to π + A,
                    ' reversing the outer arc on the same center.
                    With TopArc
                        .CenterX = RadiusEndX
                        .CenterY = GrilleEndYtoCenter
                        .Radius = EllipseCenterY - CurrentBarThickness / 2
                        .SegmentType = SegmentTypes.Circular
                        .StartAngle = CSng(Math.PI * 2 - AngleFromCenterYForRadiusXLine)
                        .EndAngle = -CSng(Math.PI - AngleFromCenterYForRadiusXLine * 2)
                    End With

                    SegList.Add(TopArc)

                    TopArc = New RadiusSegment

                    ' Inner right end arc, from A back to -A.
                    With TopArc
                        .CenterX = GrilleStartX
                        .CenterY = GrilleStartY
                        .Radius = RadiusYStartX - CurrentBarThickness / 2
                        .SegmentType = SegmentTypes.Circular
                        .StartAngle = AngleFromCenterYForRadiusXLine
                        .EndAngle = -CSng(AngleFromCenterYForRadiusXLine * 2)
                    End With

                    SegList.Add(TopArc)

                    TopArc = New RadiusSegment

                    ' Inner side arc on the first center, from π - A back to A.
                    With TopArc
                        .CenterX = RadiusEndX
                        .CenterY = RadiusEndY
                        .Radius = EllipseCenterY - CurrentBarThickness / 2
                        .SegmentType = SegmentTypes.Circular
                        .StartAngle = CSng(Math.PI - AngleFromCenterYForRadiusXLine)
                        .EndAngle = -CSng(Math.PI - AngleFromCenterYForRadiusXLine * 2)
                    End With

                    SegList.Add(TopArc)

                    TopArc = New RadiusSegment

                    ' Inner left end arc, from π + A back to π - A.
                    With TopArc
                        .CenterX = Grille2StartX
                        .CenterY = GrilleStartY
                        .Radius = RadiusYStartX - CurrentBarThickness / 2
                        .SegmentType = SegmentTypes.Circular
                        .StartAngle = CSng(Math.PI + AngleFromCenterYForRadiusXLine)
                        .EndAngle = -CSng(AngleFromCenterYForRadiusXLine * 2)
                    End With

                    SegList.Add(TopArc)
                    GrilleEndYtoCenter = DrawCenterY + GrilleStartYtoCenter
                End If
                ' Layers 0 and 1 both store into GrilleBarSegments, so when surround glass exists,
                ' its list replaces the pane's list.
                Select Case i
                    Case 0
                        Oval.GrilleBarSegments = SegList
                    Case 1
                        Oval.GrilleBarSegments = SegList
                    Case 2
                        Oval.GrilleBarSegmentsInternal = SegList
                    Case 3
                        Oval.GrilleBarSegmentsAirSpace = SegList
                End Select
            End If
        Next

        Return Oval

    End Function

    ''' <summary>
    '''  Takes a start point and an angle and creates a LineSegment object from them
    ''' </summary>
    ''' <param name="Startx">The X coordinate of the start point</param>
    ''' <param name="Starty">The Y coordinate of the start point</param>
    ''' <param name="Angle">The radian angle of the line to be created.</param>
    ''' <returns>The line segment starting at this point</returns>
    ''' <remarks></remarks>
    Private Function GetLine(ByVal Startx As Single, _
                                  ByVal Starty As Single, _
                                  ByVal Angle As Single) As LineSegment
        'Dimension the auxillary variables
        Dim eTop2x As Single, eTop2y As Single

        'Find the ending point
        eTop2x = Startx + Math.Cos(Angle) * 5
        ' The end point lies 5 units from the start along Angle; the line only supplies a
        ' direction for GetConnectionPoint. Example: start (0, 0) with angle 0 gives end (5, 0), a
        ' segment of the x axis.
        eTop2y = Starty + Math.Sin(Angle) * 5
        ' Get the line
        Dim XLine As New LineSegment(Startx, _
                                    Starty, _
                                    eTop2x, eTop2y)


        Return XLine
    End Function
#End Region
#End Region
End Class
