' Builds the central hub bar of a sunburst grille and registers it with the layout. For a solid
' hub, the method first checks the requested hub width and height against the radius bars already
' laid out. If the hub fits, the derived circle geometry is stored in the joinery settings; if it
' does not, the stored geometry is written back into the answers. It then draws one hub bar whose
' segments depend on the glass shape code and facing. Each bar carries an outer segment list for
' the surround or main glass and an internal list for the spacer glass. When there is no hub and
' the closed hub type is a connector, a closed polygon connector bar is built instead. It reads
' RadiusBarList, SprLineBar, TempStartY and RPO from the layout properties, so those must be set
' before the call.
Imports System.Math
Imports WeltaRia
Imports SharedLibrary


Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

#Region "Apply Hub Type"


    ''' <summary>
    ''' Reads and may rewrite the solid hub answers on oGlass, updates the joinery properties
    ''' fetched for that glass, and appends the hub or connector bar to
    ''' applylayoutProperties.oGBList and HubBarList. SPO, ISRadiusBar and iRad are set only in the
    ''' branches that need them. When the hub type is neither a solid hub nor a connector-closed
    ''' empty hub, no bar is added; only the spring line bar is restored.
    ''' </summary>
    Public Overridable Sub ApplyHubType(ByVal oGlass As WeltaRia.Glass, ByRef applylayoutProperties As ApplyLayoutPropertiesSunburst)

        Dim xCenter As Single = 0

        Dim yCenter As Single = 0

        Dim SolidHubHeight As Single = 0

        Dim SolidHubWidth As Single = 0

        Dim IsStaticOvalHub As Boolean = False

        ' Joinery for this glass; the solid hub geometry, ellipse overrides, SPO and spoke
        ' settings below are written into this object, so later drawing code sees the values
        ' settled here.
        Dim joineryProperties As JoineryInfoSunburst = Nothing

        Dim gb As GrilleBar = Nothing

        Dim oppositegb As GrilleBar = Nothing

        Dim SolidHubRadius As Single = 0

        Dim SolidHubOffsetFromDO As Single = 0

        Dim SolidHubXOffsetFromDO As Single = 0

        Dim slope As Double = 0

        Dim intercept As Double = 0

        ' Receives only positive major and minor radii from the solid hub settings, and is then
        ' registered under RadCount when no entry exists yet.
        Dim EllipseOverride As EllipticalBarOverrideSettings

        Dim emptyOvalBars As StaticOvalBars

        'This part of code is moved here from the DrawSunbutst3. Before moving this code the drawbars is being called twice with the
        'second being called with proper parameters once the solidhub is handled. By moving it to here the extra call to drawbar has been removed
        'first get joinery values
        joineryProperties = GetJoineryTypeForPatternSunburst(oGlass)
        ' Puts back the saved spring line bar before any branch below reads SprLineBar. When
        ' OrigSprLineBar is Nothing, the current SprLineBar is left as it is.
        If Not applylayoutProperties.OrigSprLineBar Is Nothing Then
            applylayoutProperties.SprLineBar = applylayoutProperties.OrigSprLineBar
        End If

        ' Scratch segments shared by every branch and replaced freely. radSeg ends up holding the
        ' last arc assigned, and its Radius becomes iRad at the end of the solid hub path.
        Dim topSeg As LineSegment = New LineSegment
        Dim botSeg As LineSegment = New LineSegment
        Dim radSeg As RadiusSegment = New RadiusSegment


        'find out what kind of hub to draw
        'first check if there is a solid hub
        If applylayoutProperties.HubType = HubTypes.SolidHub Or applylayoutProperties.HubType = HubTypes.SplitHubWithSolidHub Then
            ' Both answers must exist here, and must be visible on the next line, before the
            ' requested size is considered. Otherwise the geometry already held in
            ' SolidhubSettings is drawn unchanged.
            If Not oGlass.Questions("Solid Hub Specify Width") Is Nothing And Not oGlass.Questions("Solid Hub Specify Height") Is Nothing Then
                If oGlass.Questions.Item("Solid Hub Specify Width").Visible And oGlass.Questions.Item("Solid Hub Specify Height").Visible Then
                    Dim SolidHubWidthVal As Single
                    Dim MaxSolidHubHeightVal As Single

                    MaxSolidHubHeightVal = oGlass.Questions.Item("Solid Hub Specify Height").CurrentFloatValue
                    SolidHubWidthVal = oGlass.Questions.Item("Solid Hub Specify Width").CurrentFloatValue
                    Select Case applylayoutProperties.GlassShape
                        Case 12, 14, 16, 18, 21, 22, 26, 27
                            ' A circular segment over a chord of width w can rise at most w/2,
                            ' which is a semicircle. For w = 20 and a requested h = 15, h is
                            ' clamped to 10.
                            If MaxSolidHubHeightVal > (SolidHubWidthVal / 2) Then
                                MaxSolidHubHeightVal = SolidHubWidthVal / 2
                            End If
                            ' Radius of the circle through both chord ends and the apex: R =
                            ' ((w/2)² + h²) / (2h). For w = 20 and h = 5, R = (100 + 25) / 10 =
                            ' 12.5, and the center lies 12.5 − 5 = 7.5 from the chord. With the
                            ' clamped h = 10, R = 10 and the offset is 0.
                            SolidHubRadius = ((((SolidHubWidthVal / 2) ^ 2) + MaxSolidHubHeightVal ^ 2) / (2 * MaxSolidHubHeightVal))
                            SolidHubOffsetFromDO = SolidHubRadius - MaxSolidHubHeightVal
                            'Make sure that they do not try to go outside the window
                            Dim bInt As Boolean = True
                            ' gb is borrowed as the loop variable here; every shape branch below
                            ' assigns it afresh. A single radius bar whose reduced span cannot
                            ' hold the hub is enough to reject the requested size.
                            For Each gb In applylayoutProperties.RadiusBarList
                                Dim tempWidth As Single = Math.Abs(gb.DrawStartX - gb.DrawEndX)
                                Dim tempHeight As Single = Math.Abs(gb.DrawStartY - gb.DrawEndY)

                                ' For a nearly flat bar, whose vertical extent is within one
                                ' grille bar thickness, the height is measured from DrawStartY up
                                ' to the top of the bar's circle, CenterY + Radius.
                                If tempHeight <= Me.Grilleapp.BarThickness Then
                                    tempHeight = gb.CenterY + gb.Radius - gb.DrawStartY
                                End If
                                ' Clearance around the hub: the full bar thickness plus
                                ' MinDistance on both sides horizontally, and half a thickness
                                ' plus one MinDistance vertically. With thickness 1 and
                                ' MinDistance 0.5, the width shrinks by 2 and the height by 1.
                                tempWidth = tempWidth - (applylayoutProperties.BarThickness + (Me.Grilleapp.MinDistance * 2))
                                tempHeight = tempHeight - (applylayoutProperties.BarThickness / 2 + Me.Grilleapp.MinDistance)
                                If tempWidth <= SolidHubWidthVal Or tempHeight <= MaxSolidHubHeightVal Then
                                    bInt = False
                                End If
                            Next
                            ' The hub fits: the derived geometry is stored for drawing, and the
                            ' answers are rewritten with the (possibly clamped) height and marked
                            ' as answered by the system.
                            If bInt = True Then
                                joineryProperties.SolidhubSettings.SolidHubHeight = MaxSolidHubHeightVal
                                joineryProperties.SolidhubSettings.SolidHubWidth = SolidHubWidthVal
                                joineryProperties.SolidhubSettings.SolidHubOffsetFromDO = SolidHubOffsetFromDO
                                joineryProperties.SolidhubSettings.SolidHubRadius = SolidHubRadius
                                oGlass.Questions.Item("Solid Hub Specify Height").SetCurrentFloatValueAndAnsweredBy(MaxSolidHubHeightVal, AnsweredBy.System)
                                oGlass.Questions.Item("Solid Hub Specify Width").SetCurrentFloatValueAndAnsweredBy(SolidHubWidthVal, AnsweredBy.System)
                            Else
                                'Set the value in the answers, sure the answers are redundant but it will fix data base issues
                                oGlass.Questions.Item("Solid Hub Specify Height").SetCurrentFloatValueAndAnsweredBy(joineryProperties.SolidhubSettings.SolidHubRadius - joineryProperties.SolidhubSettings.SolidHubOffsetFromDO, AnsweredBy.System)
                                ' Rebuilds the answers from the stored circle: height = R − offset
                                ' and width = 2√(R² − offset²). For R = 12.5 and offset 7.5 this
                                ' gives 5 and 20, which reverses the calculation above.
                                oGlass.Questions.Item("Solid Hub Specify Width").SetCurrentFloatValueAndAnsweredBy(2 * (Math.Sqrt(((joineryProperties.SolidhubSettings.SolidHubRadius ^ 2) - (joineryProperties.SolidhubSettings.SolidHubOffsetFromDO ^ 2)))), AnsweredBy.System)
                            End If

                        ' Corner hub: a circle through the points (w, 0) and (0, h) measured from
                        ' the corner, with its center pushed out along one axis only. Either
                        ' SolidHubOffsetFromDO or SolidHubXOffsetFromDO stays at its initial 0.
                        Case 13, 15, 17, 19, 23, 24
                            slope = (-1 * (MaxSolidHubHeightVal / SolidHubWidthVal))
                            intercept = MaxSolidHubHeightVal
                            If SolidHubWidthVal >= MaxSolidHubHeightVal Then
                                ' When w ≥ h, the center moves along the y axis by |h/2 −
                                ' w²/(2h)|. For w = 20 and h = 10: slope = −0.5, so the offset is
                                ' |5 + (−2)(10)| = 15 and the x offset stays 0.
                                SolidHubOffsetFromDO = Abs((-(1 / slope) * 0) + (MaxSolidHubHeightVal / 2) + ((1 / slope) * (SolidHubWidthVal / 2)))
                            Else
                                ' When h > w, the center moves along the x axis instead. For w =
                                ' 10 and h = 20: slope = −2, so (10 + (−0.5)(5)) × (−2) = −15, and
                                ' the x offset is 15.
                                SolidHubXOffsetFromDO = Abs(((MaxSolidHubHeightVal / 2) + ((1 / slope) * (SolidHubWidthVal / 2))) * slope)
                            End If
                            ' Distance from the shifted center to the far end of the width. In the
                            ' first example R = √(15² + 20²) = 25, and both (20, 0) and (0, 10)
                            ' lie 25 from (0, −15). In the second, R = √((15 + 10)²) = 25.
                            SolidHubRadius = Math.Sqrt(((SolidHubOffsetFromDO ^ 2) + (SolidHubXOffsetFromDO + SolidHubWidthVal) ^ 2))
                            'now, check that radius bars do not intersect with solid hub
                            Dim bInt As Boolean = True
                            ' Fit check for corner shapes: both extents of every radius bar lose
                            ' half a bar thickness plus MinDistance and must stay larger than the
                            ' hub's width and height.
                            For Each gb In applylayoutProperties.RadiusBarList
                                Dim LargeLen As Single = Math.Abs(gb.DrawStartX - gb.DrawEndX)
                                Dim OffSetLen As Single = Math.Abs(gb.DrawStartY - gb.DrawEndY)
                                LargeLen = LargeLen - ((applylayoutProperties.BarThickness / 2) + (Me.Grilleapp.MinDistance))
                                OffSetLen = OffSetLen - ((applylayoutProperties.BarThickness / 2) + (Me.Grilleapp.MinDistance))
                                If LargeLen <= SolidHubWidthVal Or OffSetLen <= MaxSolidHubHeightVal Then
                                    bInt = False
                                End If
                            Next
                            If bInt = True Then
                                joineryProperties.SolidhubSettings.SolidHubHeight = MaxSolidHubHeightVal
                                joineryProperties.SolidhubSettings.SolidHubWidth = SolidHubWidthVal
                                joineryProperties.SolidhubSettings.SolidHubOffsetFromDO = SolidHubOffsetFromDO
                                joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO = SolidHubXOffsetFromDO
                                joineryProperties.SolidhubSettings.SolidHubRadius = SolidHubRadius
                            Else
                                ' Rejected size: the answers are rebuilt as height = √(R² − XOff²)
                                ' − Off and width = √(R² − Off²) − XOff. For R = 25, Off = 15 and
                                ' XOff = 0 this gives 10 and 20, the inputs of the first example
                                ' above.
                                oGlass.Questions.Item("Solid Hub Specify Height").SetCurrentFloatValueAndAnsweredBy(Math.Sqrt((joineryProperties.SolidhubSettings.SolidHubRadius ^ 2) - (joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO ^ 2)) - (joineryProperties.SolidhubSettings.SolidHubOffsetFromDO), AnsweredBy.System)
                                oGlass.Questions.Item("Solid Hub Specify Width").SetCurrentFloatValueAndAnsweredBy(Math.Sqrt((joineryProperties.SolidhubSettings.SolidHubRadius ^ 2) - (joineryProperties.SolidhubSettings.SolidHubOffsetFromDO ^ 2)) - (joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO), AnsweredBy.System)
                            End If

                        ' Round hub: only the width answer is used and is taken as the diameter;
                        ' the height answer plays no part in the fit check.
                        Case 8, 20, 25
                            SolidHubRadius = oGlass.Questions.Item("Solid Hub Specify Width").CurrentFloatValue / 2
                            Dim bInt As Boolean = True
                            'now, check that radius bars do not intersect with solid hub
                            For Each gb In applylayoutProperties.RadiusBarList
                                ' Each radius bar's diameter, less one thickness and two
                                ' MinDistance, must stay larger than the requested hub width.
                                Dim LargeLen As Single = gb.Radius * 2
                                LargeLen = LargeLen - (applylayoutProperties.BarThickness + (Me.Grilleapp.MinDistance * 2))
                                If LargeLen <= SolidHubWidthVal Then
                                    bInt = False
                                End If
                            Next
                            ' Only the radius is stored when the hub fits; the answers themselves
                            ' are not rewritten in that case.
                            If bInt = True Then
                                joineryProperties.SolidhubSettings.SolidHubRadius = oGlass.Questions.Item("Solid Hub Specify Width").CurrentFloatValue / 2
                            Else
                                ' When the hub does not fit, both answers are set to the stored
                                ' diameter, so height and width come out equal.
                                oGlass.Questions.Item("Solid Hub Specify Height").SetCurrentFloatValueAndAnsweredBy(2 * (joineryProperties.SolidhubSettings.SolidHubRadius), AnsweredBy.System)
                                oGlass.Questions.Item("Solid Hub Specify Width").SetCurrentFloatValueAndAnsweredBy(2 * (joineryProperties.SolidhubSettings.SolidHubRadius), AnsweredBy.System)
                            End If

                    End Select
                End If
            End If

            ' Elliptical hub radii in the joinery settings are passed on through EllipseOverride
            ' so that the ellipse drawing for this RadCount can use them.
            If joineryProperties.SolidhubSettings.SolidHubMnrRadius > 0 Then
                EllipseOverride.StaticMinorRadius = joineryProperties.SolidhubSettings.SolidHubMnrRadius
            End If
            If joineryProperties.SolidhubSettings.SolidHubMjrRadius > 0 Then
                EllipseOverride.StaticMajorRadius = joineryProperties.SolidhubSettings.SolidHubMjrRadius
            End If
            ' The ContainsKey test guards both the major-radius and minor-radius cases, so an
            ' entry already present for RadCount is kept.
            If (EllipseOverride.StaticMajorRadius > 0 Or EllipseOverride.StaticMinorRadius > 0) AndAlso joineryProperties.EllipseBarOverrideSettings.ContainsKey(applylayoutProperties.RadCount) = False Then
                joineryProperties.EllipseBarOverrideSettings.Add(applylayoutProperties.RadCount, EllipseOverride)
            End If
            ' Drawing by glass shape code. Each branch leaves gb holding the finished hub bar,
            ' with GrilleBarSegments for the outer layer and, where built,
            ' GrilleBarSegmentsInternal for the spacer layer.
            Select Case applylayoutProperties.GlassShape
                ' Case Full Circle, Half Circle, Quarter Circle, Circle Top

                Case 12, 18, 21, 26 ' Full,Half, Quarter and Circle Top
                    ' The elliptical hub is drawn by DrawEllipticalBar, starting half a hub width
                    ' left of the window's horizontal middle.
                    If joineryProperties.SolidhubSettings.SolidHubType = SolidHubTypes.Elliptical Then
                        gb = DrawEllipticalBar(oGlass, (applylayoutProperties.WindowWidth / 2) - (joineryProperties.SolidhubSettings.SolidHubWidth / 2), applylayoutProperties.DivStartY + Me.window.StartY, joineryProperties.SolidhubSettings.SolidHubWidth, joineryProperties.SolidhubSettings.SolidHubHeight, 0, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, joineryProperties, applylayoutProperties.RadCount, Nothing)

                        ' A spacer-glass draw happens only when internal bars have a thickness and
                        ' are drawn to cut length. Each later call replaces gb, so the result kept
                        ' comes from the last call that runs: surround, then spacer, then main
                        ' glass.
                        If joineryProperties.InternalGrilles.BarThickness > 0 And joineryProperties.InternalGrilles.DrawToCutLength Then
                            If Not IsNothing(applylayoutProperties.oSpacerGlass) Then
                                gb = DrawEllipticalBar(applylayoutProperties.oSpacerGlass, (applylayoutProperties.WindowWidth / 2) - (joineryProperties.SolidhubSettings.SolidHubWidth / 2), applylayoutProperties.oSpacerGlass.DOStartY, joineryProperties.SolidhubSettings.SolidHubWidth, joineryProperties.SolidhubSettings.SolidHubHeight, 0, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, joineryProperties, applylayoutProperties.RadCount, Nothing)
                            End If
                        End If

                        ' The surround pass still draws against oGlass, but from the surround
                        ' glass's DOStartY.
                        If Not IsNothing(applylayoutProperties.oSurroundGlass) Then
                            gb = DrawEllipticalBar(oGlass, (applylayoutProperties.WindowWidth / 2) - (joineryProperties.SolidhubSettings.SolidHubWidth / 2), applylayoutProperties.oSurroundGlass.DOStartY, joineryProperties.SolidhubSettings.SolidHubWidth, joineryProperties.SolidhubSettings.SolidHubHeight, 0, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, joineryProperties, applylayoutProperties.RadCount, Nothing)
                        End If

                        ' Keeps only the first three segments of the drawn ellipse; RemoveRange
                        ' needs at least three to be present. An empty internal list is left
                        ' untouched.
                        gb.GrilleBarSegments.RemoveRange(3, gb.GrilleBarSegments.Count - 3)

                        If gb.GrilleBarSegmentsInternal.Count > 0 Then
                            gb.GrilleBarSegmentsInternal.RemoveRange(3, gb.GrilleBarSegmentsInternal.Count - 3)
                        End If

                        ' Pass 0 rebuilds the outer list, which belongs to the surround glass when
                        ' present and to the main glass otherwise. Pass 1 rebuilds the internal
                        ' list for the spacer glass and is skipped when there is no spacer.
                        For i As Integer = 0 To 1
                            Dim SegList As New SegmentList
                            Dim CurrentGlass As Glass = Nothing

                            If i = 0 Then
                                If Not IsNothing(applylayoutProperties.oSurroundGlass) Then
                                    CurrentGlass = applylayoutProperties.oSurroundGlass
                                Else
                                    CurrentGlass = oGlass
                                End If
                            Else
                                CurrentGlass = applylayoutProperties.oSpacerGlass
                            End If

                            If Not IsNothing(CurrentGlass) Then
                                If i = 0 Then
                                    SegList.AddRange(gb.GrilleBarSegments)
                                Else
                                    SegList.AddRange(gb.GrilleBarSegmentsInternal)
                                End If

                                ' A fresh line per pass closes the trimmed arcs with a horizontal
                                ' chord. Its endpoints are filled in from the first and last arcs
                                ' of the list.
                                topSeg = New LineSegment

                                For seg As Integer = 0 To SegList.Count - 1
                                    Dim sg As ISegment = SegList(seg)
                                    Select Case sg.SegmentType
                                        Case SegmentTypes.Radius
                                            If seg = 0 Or seg = SegList.Count - 1 Then
                                                radSeg = DirectCast(sg, RadiusSegment)
                                                ' Since cos(π − θ) = −cos θ, these give the point at
                                                ' angle StartAngle + EndAngle, with EndAngle acting
                                                ' as the sweep. An arc starting past π/2 supplies
                                                ' the chord's end X and its shared Y; any other end
                                                ' arc supplies its start X from StartAngle.
                                                If radSeg.StartAngle > (Math.PI / 2) Then
                                                    topSeg.EndX = Convert.ToSingle(radSeg.CenterX - (Math.Cos((Math.PI) - (radSeg.StartAngle + radSeg.EndAngle)) * radSeg.Radius))
                                                    topSeg.StartY = Convert.ToSingle(Math.Sin((Math.PI) - (radSeg.StartAngle + radSeg.EndAngle)) * radSeg.Radius + radSeg.CenterY)
                                                    topSeg.EndY = topSeg.StartY
                                                Else
                                                    topSeg.StartX = Convert.ToSingle(radSeg.CenterX - (Math.Cos((Math.PI) - (radSeg.StartAngle)) * radSeg.Radius))
                                                End If
                                            End If
                                    End Select
                                Next

                                ' The chord is appended after the kept segments, and the new list
                                ' replaces the bar's outer or internal list.
                                SegList.Add(topSeg)

                                If i = 0 Then
                                    gb.GrilleBarSegments = SegList
                                Else
                                    gb.GrilleBarSegmentsInternal = SegList
                                End If
                            End If
                        Next


                        gb.GrilleBarType = GrilleBarTypes.CircleRadius

                        ' radSeg is taken from the second outer segment so iRad reflects the hub
                        ' arc. If that lookup fails, the exception is swallowed and radSeg keeps
                        ' its earlier value.
                        Try
                            radSeg = gb.GrilleBarSegments(1)
                        Catch
                        End Try
                    Else
                        ' Circular segment hub. The bar is anchored at the window's horizontal
                        ' middle on the main glass DOStartY, and its center sits
                        ' SolidHubOffsetFromDO away from that line.
                        gb = New WeltaRia.GrilleBar
                        gb.DrawStartX = Me.window.StartX + applylayoutProperties.WindowWidth / 2
                        gb.DrawStartY = oGlass.DOStartY
                        gb.DrawEndX = gb.DrawStartX
                        gb.DrawEndY = gb.DrawStartY
                        gb.CenterX = Me.window.StartX + applylayoutProperties.WindowWidth / 2
                        gb.CenterY = oGlass.DOStartY - joineryProperties.SolidhubSettings.SolidHubOffsetFromDO
                        gb.GrilleBarType = GrilleBarTypes.CircleRadius

                        For i As Integer = 0 To 1
                            Dim SegList As New SegmentList
                            Dim CurrentGlass As Glass = Nothing

                            If i = 0 Then
                                If Not IsNothing(applylayoutProperties.oSurroundGlass) Then
                                    CurrentGlass = applylayoutProperties.oSurroundGlass
                                Else
                                    CurrentGlass = oGlass
                                End If
                            Else
                                CurrentGlass = applylayoutProperties.oSpacerGlass
                            End If

                            If Not IsNothing(CurrentGlass) Then
                                radSeg = New RadiusSegment
                                radSeg.CenterX = oGlass.DOStartX + (oGlass.DOWidth / 2)
                                radSeg.CenterY = oGlass.DOStartY - joineryProperties.SolidhubSettings.SolidHubOffsetFromDO
                                radSeg.Radius = joineryProperties.SolidhubSettings.SolidHubRadius
                                ' The arc starts where the circle meets this layer's DOStartY:
                                ' sin(start) = (offset − d) / R, where d = oGlass.DOStartY − layer
                                ' DOStartY. For R = 12.5, offset 7.5 and d = 0, start = asin(0.6)
                                ' ≈ 0.6435.
                                radSeg.StartAngle = Asin((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO - (oGlass.DOStartY - CurrentGlass.DOStartY)) / joineryProperties.SolidhubSettings.SolidHubRadius)
                                ' EndAngle is a sweep that is symmetric about π/2: π − 2 × 0.6435
                                ' ≈ 1.8546 in the example, ending at π − start.
                                radSeg.EndAngle = Math.PI - (2 * radSeg.StartAngle)

                                SegList.Add(radSeg)

                                topSeg = New LineSegment
                                ' The chord endpoints are centerX ± √(R² − (offset − d)²). In the
                                ' example that is ±10, a width of 20 that matches the answer.
                                topSeg.StartX = radSeg.CenterX + Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO - (oGlass.DOStartY - CurrentGlass.DOStartY)) ^ 2))
                                topSeg.StartY = CurrentGlass.DOStartY
                                topSeg.EndX = radSeg.CenterX - Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO - (oGlass.DOStartY - CurrentGlass.DOStartY)) ^ 2))
                                topSeg.EndY = CurrentGlass.DOStartY

                                SegList.Add(topSeg)

                                If i = 0 Then
                                    gb.GrilleBarSegments = SegList
                                Else
                                    gb.GrilleBarSegmentsInternal = SegList
                                End If
                            End If
                        Next

                    End If
                ' Corner hub. The bar is anchored on the right DO edge for left-facing glass and
                ' on the left edge otherwise.
                Case 13, 19, 23
                    gb = New WeltaRia.GrilleBar
                    If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then
                        gb.DrawStartX = oGlass.DOStartX + oGlass.DOWidth
                    Else
                        gb.DrawStartX = oGlass.DOStartX
                    End If

                    gb.DrawStartY = oGlass.DOStartY

                    gb.DrawEndX = gb.DrawStartX
                    gb.DrawEndY = gb.DrawStartY
                    gb.GrilleBarType = GrilleBarTypes.CircleRadius

                    For i As Integer = 0 To 1
                        Dim SegList As New SegmentList
                        Dim CurrentGlass As Glass = Nothing

                        If i = 0 Then
                            If Not IsNothing(applylayoutProperties.oSurroundGlass) Then
                                CurrentGlass = applylayoutProperties.oSurroundGlass
                            Else
                                CurrentGlass = oGlass
                            End If
                        Else
                            CurrentGlass = applylayoutProperties.oSpacerGlass
                        End If

                        If Not IsNothing(CurrentGlass) Then
                            radSeg = New RadiusSegment
                            radSeg.CenterY = oGlass.DOStartY - joineryProperties.SolidhubSettings.SolidHubOffsetFromDO
                            radSeg.Radius = joineryProperties.SolidhubSettings.SolidHubRadius

                            ' Left-facing: the center sits XOff to the right of the main DO edge.
                            ' dx = XOff + (main right − layer right) sets the start at π/2 +
                            ' asin(dx/R). The sweep ends where the circle reaches the layer's
                            ' DOStartY. For R = 25, Off = 15, XOff = 0 and equal glasses: start =
                            ' π/2 and sweep = π/2 − asin(0.6) ≈ 0.9273.
                            If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then
                                radSeg.CenterX = oGlass.DOStartX + oGlass.DOWidth + joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO
                                radSeg.StartAngle = Math.PI / 2 + Asin((joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO + ((oGlass.DOStartX + oGlass.DOWidth) - (CurrentGlass.DOStartX + CurrentGlass.DOWidth))) / joineryProperties.SolidhubSettings.SolidHubRadius)
                                radSeg.EndAngle = (Math.PI - radSeg.StartAngle) - Asin(((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO - (oGlass.DOStartY - CurrentGlass.DOStartY)) / joineryProperties.SolidhubSettings.SolidHubRadius))

                                SegList.Add(radSeg)

                                ' Vertical edge along the layer's right side, from the arc's
                                ' meeting point centerY + √(R² − dx²) to the layer's DOStartY.
                                topSeg = New LineSegment
                                topSeg.StartX = CurrentGlass.DOStartX + CurrentGlass.DOWidth
                                topSeg.StartY = (oGlass.DOStartY - joineryProperties.SolidhubSettings.SolidHubOffsetFromDO) + Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO + ((oGlass.DOStartX + oGlass.DOWidth) - (CurrentGlass.DOStartX + CurrentGlass.DOWidth))) ^ 2))
                                topSeg.EndX = CurrentGlass.DOStartX + CurrentGlass.DOWidth
                                topSeg.EndY = CurrentGlass.DOStartY

                                SegList.Add(topSeg)

                                ' Bottom edge along the layer's DOStartY, from the right side to
                                ' the point where the arc crosses that line.
                                topSeg = New LineSegment
                                topSeg.StartX = CurrentGlass.DOStartX + CurrentGlass.DOWidth
                                topSeg.StartY = CurrentGlass.DOStartY
                                topSeg.EndX = (oGlass.DOStartX + oGlass.DOWidth + joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO) - Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO - (oGlass.DOStartY - CurrentGlass.DOStartY)) ^ 2))
                                topSeg.EndY = CurrentGlass.DOStartY

                                SegList.Add(topSeg)
                            Else
                                ' Right-facing path order is vertical edge, then arc, then bottom
                                ' edge, so the segments still join end to end. The vertical edge
                                ' uses radSeg.CenterY, which was set above.
                                topSeg = New LineSegment
                                topSeg.StartX = CurrentGlass.DOStartX
                                topSeg.StartY = CurrentGlass.DOStartY
                                topSeg.EndX = CurrentGlass.DOStartX
                                topSeg.EndY = (radSeg.CenterY) + Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO - (oGlass.DOStartX - CurrentGlass.DOStartX)) ^ 2))

                                SegList.Add(topSeg)

                                ' The center sits XOff to the left of the main DO start. The sweep
                                ' runs from the layer's DOStartY to π/2 + asin((shift − XOff)/R),
                                ' where shift = main DOStartX − layer DOStartX.
                                radSeg.CenterX = oGlass.DOStartX - joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO
                                radSeg.StartAngle = Asin((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO - (oGlass.DOStartY - CurrentGlass.DOStartY)) / joineryProperties.SolidhubSettings.SolidHubRadius)
                                radSeg.EndAngle = (Math.PI / 2 + Asin(((oGlass.DOStartX - CurrentGlass.DOStartX - joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO) / joineryProperties.SolidhubSettings.SolidHubRadius))) - radSeg.StartAngle

                                SegList.Add(radSeg)

                                topSeg = New LineSegment
                                topSeg.StartX = oGlass.DOStartX - joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO + Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO - (oGlass.DOStartY - CurrentGlass.DOStartY)) ^ 2))
                                topSeg.StartY = CurrentGlass.DOStartY
                                topSeg.EndX = CurrentGlass.DOStartX
                                topSeg.EndY = CurrentGlass.DOStartY

                                SegList.Add(topSeg)
                            End If

                            ' Only the outer pass sets the bar's center and radius; the spacer
                            ' pass just supplies the internal list.
                            If i = 0 Then
                                gb.GrilleBarSegments = SegList
                                gb.CenterX = radSeg.CenterX
                                gb.CenterY = radSeg.CenterY
                                gb.Radius = radSeg.Radius
                            Else
                                gb.GrilleBarSegmentsInternal = SegList
                            End If
                        End If
                    Next
                Case 14, 16, 22, 27
                    ' For shape 22 with an elliptical hub and a spring line bar, the ellipse
                    ' starts from that bar's DrawStartY and the bar is passed on to
                    ' DrawEllipticalBar. Otherwise it is drawn as for the first shape group.
                    If applylayoutProperties.GlassShape = 22 And joineryProperties.SolidhubSettings.SolidHubType = SolidHubTypes.Elliptical Then
                        If Not IsNothing(applylayoutProperties.SprLineBar) Then
                            gb = DrawEllipticalBar(oGlass, (applylayoutProperties.WindowWidth / 2) - (joineryProperties.SolidhubSettings.SolidHubWidth / 2), applylayoutProperties.SprLineBar.DrawStartY, joineryProperties.SolidhubSettings.SolidHubWidth, joineryProperties.SolidhubSettings.SolidHubHeight, 0, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, joineryProperties, applylayoutProperties.RadCount, applylayoutProperties.SprLineBar)
                        Else
                            gb = DrawEllipticalBar(oGlass, (applylayoutProperties.WindowWidth / 2) - (joineryProperties.SolidhubSettings.SolidHubWidth / 2), applylayoutProperties.DivStartY + Me.window.StartY, joineryProperties.SolidhubSettings.SolidHubWidth, joineryProperties.SolidhubSettings.SolidHubHeight, 0, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, joineryProperties, applylayoutProperties.RadCount, Nothing)

                            If joineryProperties.InternalGrilles.BarThickness > 0 And joineryProperties.InternalGrilles.DrawToCutLength Then
                                If Not IsNothing(applylayoutProperties.oSpacerGlass) Then
                                    gb = DrawEllipticalBar(applylayoutProperties.oSpacerGlass, (applylayoutProperties.WindowWidth / 2) - (joineryProperties.SolidhubSettings.SolidHubWidth / 2), applylayoutProperties.oSpacerGlass.DOStartY, joineryProperties.SolidhubSettings.SolidHubWidth, joineryProperties.SolidhubSettings.SolidHubHeight, 0, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, joineryProperties, applylayoutProperties.RadCount, Nothing)
                                End If
                            End If

                            If Not IsNothing(applylayoutProperties.oSurroundGlass) Then
                                gb = DrawEllipticalBar(oGlass, (applylayoutProperties.WindowWidth / 2) - (joineryProperties.SolidhubSettings.SolidHubWidth / 2), applylayoutProperties.oSurroundGlass.DOStartY, joineryProperties.SolidhubSettings.SolidHubWidth, joineryProperties.SolidhubSettings.SolidHubHeight, 0, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, joineryProperties, applylayoutProperties.RadCount, Nothing)
                            End If
                        End If

                        ' Same trimming and chord closing as for the first shape group, applied to
                        ' this group's elliptical result.
                        gb.GrilleBarSegments.RemoveRange(3, gb.GrilleBarSegments.Count - 3)

                        If gb.GrilleBarSegmentsInternal.Count > 0 Then
                            gb.GrilleBarSegmentsInternal.RemoveRange(3, gb.GrilleBarSegmentsInternal.Count - 3)
                        End If

                        For i As Integer = 0 To 1
                            Dim SegList As New SegmentList
                            Dim CurrentGlass As Glass = Nothing

                            If i = 0 Then
                                If Not IsNothing(applylayoutProperties.oSurroundGlass) Then
                                    CurrentGlass = applylayoutProperties.oSurroundGlass
                                Else
                                    CurrentGlass = oGlass
                                End If
                            Else
                                CurrentGlass = applylayoutProperties.oSpacerGlass
                            End If

                            If Not IsNothing(CurrentGlass) Then
                                If i = 0 Then
                                    SegList.AddRange(gb.GrilleBarSegments)
                                Else
                                    SegList.AddRange(gb.GrilleBarSegmentsInternal)
                                End If

                                topSeg = New LineSegment

                                For seg As Integer = 0 To SegList.Count - 1
                                    Dim sg As ISegment = SegList(seg)
                                    Select Case sg.SegmentType
                                        Case SegmentTypes.Radius
                                            If seg = 0 Or seg = SegList.Count - 1 Then
                                                radSeg = DirectCast(sg, RadiusSegment)
                                                If radSeg.StartAngle > (Math.PI / 2) Then
                                                    topSeg.EndX = Convert.ToSingle(radSeg.CenterX - (Math.Cos((Math.PI) - (radSeg.StartAngle + radSeg.EndAngle)) * radSeg.Radius))
                                                    topSeg.StartY = Convert.ToSingle(Math.Sin((Math.PI) - (radSeg.StartAngle + radSeg.EndAngle)) * radSeg.Radius + radSeg.CenterY)
                                                    topSeg.EndY = topSeg.StartY
                                                Else
                                                    topSeg.StartX = Convert.ToSingle(radSeg.CenterX - (Math.Cos((Math.PI) - (radSeg.StartAngle)) * radSeg.Radius))
                                                End If
                                            End If
                                    End Select
                                Next

                                SegList.Add(topSeg)

                                If i = 0 Then
                                    gb.GrilleBarSegments = SegList
                                Else
                                    gb.GrilleBarSegmentsInternal = SegList
                                End If
                            End If
                        Next


                        gb.GrilleBarType = GrilleBarTypes.CircleRadius

                        Try
                            radSeg = gb.GrilleBarSegments(1)
                        Catch
                        End Try
                    Else
                        ' Circular segment hub for this shape group. Its base line depends on the
                        ' lower rectangle answer.
                        gb = New WeltaRia.GrilleBar
                        gb.DrawStartX = Me.window.StartX + applylayoutProperties.WindowWidth / 2
                        gb.DrawStartY = oGlass.DOStartY
                        gb.DrawEndX = gb.DrawStartX
                        gb.DrawEndY = gb.DrawStartY

                        gb.GrilleBarType = GrilleBarTypes.CircleRadius

                        For i As Integer = 0 To 1
                            Dim SegList As New SegmentList
                            Dim CurrentGlass As Glass = Nothing

                            If i = 0 Then
                                If Not IsNothing(applylayoutProperties.oSurroundGlass) Then
                                    CurrentGlass = applylayoutProperties.oSurroundGlass
                                Else
                                    CurrentGlass = oGlass
                                End If
                            Else
                                CurrentGlass = applylayoutProperties.oSpacerGlass
                            End If

                            If Not IsNothing(CurrentGlass) Then
                                radSeg = New RadiusSegment
                                radSeg.CenterX = oGlass.DOStartX + (oGlass.DOWidth / 2)

                                ' "No" keeps the chord on each layer's DOStartY, as in the first
                                ' group. Any other answer puts the chord on the spring line bar's
                                ' center line, DrawStartY plus half the Grilleapp bar thickness,
                                ' for every layer, so the layer shift d drops out of the angle and
                                ' chord formulas.
                                If oGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                                    radSeg.CenterY = oGlass.DOStartY - joineryProperties.SolidhubSettings.SolidHubOffsetFromDO
                                Else
                                    radSeg.CenterY = (applylayoutProperties.SprLineBar.DrawStartY + Me.Grilleapp.BarThickness / 2) - joineryProperties.SolidhubSettings.SolidHubOffsetFromDO
                                End If

                                radSeg.Radius = joineryProperties.SolidhubSettings.SolidHubRadius

                                If oGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                                    radSeg.StartAngle = Asin((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO - (oGlass.DOStartY - CurrentGlass.DOStartY)) / joineryProperties.SolidhubSettings.SolidHubRadius)
                                Else
                                    radSeg.StartAngle = Asin((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO) / joineryProperties.SolidhubSettings.SolidHubRadius)
                                End If

                                radSeg.EndAngle = Math.PI - (2 * radSeg.StartAngle)

                                SegList.Add(radSeg)

                                topSeg = New LineSegment
                                If oGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                                    topSeg.StartX = radSeg.CenterX + Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO - (oGlass.DOStartY - CurrentGlass.DOStartY)) ^ 2))
                                Else
                                    topSeg.StartX = radSeg.CenterX + Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO) ^ 2))
                                End If

                                If oGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                                    topSeg.StartY = CurrentGlass.DOStartY
                                Else
                                    topSeg.StartY = (applylayoutProperties.SprLineBar.DrawStartY + Me.Grilleapp.BarThickness / 2)
                                End If
                                If oGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                                    topSeg.EndX = radSeg.CenterX - Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO - (oGlass.DOStartY - CurrentGlass.DOStartY)) ^ 2))
                                Else
                                    topSeg.EndX = radSeg.CenterX - Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO) ^ 2))
                                End If

                                topSeg.EndY = topSeg.StartY

                                SegList.Add(topSeg)
                            End If

                            ' Unlike the other branches, this assignment also runs when the layer
                            ' is Nothing. With no spacer glass the internal list becomes empty,
                            ' and the final step below refills it when internal bars have
                            ' thickness.
                            If i = 0 Then
                                gb.GrilleBarSegments = SegList
                                gb.CenterX = radSeg.CenterX
                                gb.CenterY = radSeg.CenterY
                                gb.Radius = radSeg.Radius
                            Else
                                gb.GrilleBarSegmentsInternal = SegList
                            End If
                        Next
                    End If
                ' Corner hub for this shape group. The "No" answer anchors on the division's start
                ' within the window; any other answer anchors on the spring line bar.
                Case 15, 17, 24
                    If oGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                        gb = New WeltaRia.GrilleBar
                        If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then
                            gb.DrawStartX = Me.window.StartX + applylayoutProperties.DivStartX + applylayoutProperties.DivWidth
                        Else
                            gb.DrawStartX = Me.window.StartX + applylayoutProperties.DivStartX
                        End If
                        gb.DrawStartY = Me.window.StartY + applylayoutProperties.DivStartY
                        gb.DrawEndX = gb.DrawStartX
                        gb.DrawEndY = gb.DrawStartY

                        gb.GrilleBarType = GrilleBarTypes.CircleRadius

                        For i As Integer = 0 To 1
                            Dim SegList As New SegmentList
                            Dim CurrentGlass As Glass = Nothing

                            If i = 0 Then
                                If Not IsNothing(applylayoutProperties.oSurroundGlass) Then
                                    CurrentGlass = applylayoutProperties.oSurroundGlass
                                Else
                                    CurrentGlass = oGlass
                                End If
                            Else
                                CurrentGlass = applylayoutProperties.oSpacerGlass
                            End If

                            If Not IsNothing(CurrentGlass) Then
                                radSeg = New RadiusSegment
                                radSeg.CenterY = oGlass.DOStartY - joineryProperties.SolidhubSettings.SolidHubOffsetFromDO
                                radSeg.Radius = joineryProperties.SolidhubSettings.SolidHubRadius

                                ' Same geometry as the left-facing corner hub above. Here dx is
                                ' written as XOff − (layer right − main right), which is the same
                                ' value.
                                If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then
                                    radSeg.CenterX = oGlass.DOStartX + oGlass.DOWidth + joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO
                                    radSeg.StartAngle = Math.PI / 2 + Asin((joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO - ((CurrentGlass.DOStartX + CurrentGlass.DOWidth) - (oGlass.DOStartX + oGlass.DOWidth))) / joineryProperties.SolidhubSettings.SolidHubRadius)
                                    radSeg.EndAngle = (Math.PI) - radSeg.StartAngle - Asin(((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO - (oGlass.DOStartY - CurrentGlass.DOStartY)) / joineryProperties.SolidhubSettings.SolidHubRadius))

                                    SegList.Add(radSeg)

                                    topSeg = New LineSegment
                                    topSeg.StartX = CurrentGlass.DOStartX + CurrentGlass.DOWidth
                                    topSeg.StartY = radSeg.CenterY + Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO - ((CurrentGlass.DOStartX + CurrentGlass.DOWidth) - (oGlass.DOStartX + oGlass.DOWidth))) ^ 2))
                                    topSeg.EndX = topSeg.StartX
                                    topSeg.EndY = CurrentGlass.DOStartY

                                    SegList.Add(topSeg)

                                    topSeg = New LineSegment
                                    topSeg.StartX = CurrentGlass.DOStartX + CurrentGlass.DOWidth
                                    topSeg.StartY = CurrentGlass.DOStartY
                                    topSeg.EndX = radSeg.CenterX - Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO - (oGlass.DOStartY - CurrentGlass.DOStartY)) ^ 2))
                                    topSeg.EndY = topSeg.StartY

                                    SegList.Add(topSeg)
                                Else
                                    ' Right-facing order is vertical edge, arc, bottom edge, so
                                    ' the path stays continuous as in the earlier corner hub.
                                    topSeg = New LineSegment
                                    topSeg.StartX = CurrentGlass.DOStartX
                                    topSeg.StartY = CurrentGlass.DOStartY
                                    topSeg.EndX = topSeg.StartX
                                    topSeg.EndY = radSeg.CenterY + Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO - (oGlass.DOStartX - CurrentGlass.DOStartX)) ^ 2))

                                    SegList.Add(topSeg)

                                    radSeg.CenterX = oGlass.DOStartX - joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO
                                    radSeg.StartAngle = Asin((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO - (oGlass.DOStartY - CurrentGlass.DOStartY)) / joineryProperties.SolidhubSettings.SolidHubRadius)
                                    radSeg.EndAngle = (Math.PI / 2 + Asin(((oGlass.DOStartX - CurrentGlass.DOStartX - joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO) / joineryProperties.SolidhubSettings.SolidHubRadius))) - radSeg.StartAngle

                                    SegList.Add(radSeg)

                                    topSeg = New LineSegment
                                    topSeg.StartX = radSeg.CenterX + Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO - (oGlass.DOStartY - CurrentGlass.DOStartY)) ^ 2))
                                    topSeg.StartY = CurrentGlass.DOStartY
                                    topSeg.EndX = CurrentGlass.DOStartX
                                    topSeg.EndY = CurrentGlass.DOStartY

                                    SegList.Add(topSeg)
                                End If

                                If i = 0 Then
                                    gb.GrilleBarSegments = SegList
                                    gb.CenterX = radSeg.CenterX
                                    gb.CenterY = radSeg.CenterY
                                    gb.Radius = radSeg.Radius
                                Else
                                    gb.GrilleBarSegmentsInternal = SegList
                                End If
                            End If
                        Next
                    Else
                        gb = New WeltaRia.GrilleBar
                        If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then
                            gb.DrawStartX = Me.window.StartX + applylayoutProperties.DivStartX + applylayoutProperties.DivWidth
                        Else
                            gb.DrawStartX = Me.window.StartX + applylayoutProperties.DivStartX
                        End If
                        ' The base line is the spring line bar's center, using the layout bar
                        ' thickness. Every layer shares it, so the center and angles below use Off
                        ' alone with no layer shift in y.
                        gb.DrawStartY = applylayoutProperties.SprLineBar.DrawStartY + applylayoutProperties.BarThickness / 2
                        gb.DrawEndX = gb.DrawStartX
                        gb.DrawEndY = gb.DrawStartY

                        gb.GrilleBarType = GrilleBarTypes.CircleRadius

                        For i As Integer = 0 To 1
                            Dim SegList As New SegmentList
                            Dim CurrentGlass As Glass = Nothing

                            If i = 0 Then
                                If Not IsNothing(applylayoutProperties.oSurroundGlass) Then
                                    CurrentGlass = applylayoutProperties.oSurroundGlass
                                Else
                                    CurrentGlass = oGlass
                                End If
                            Else
                                CurrentGlass = applylayoutProperties.oSpacerGlass
                            End If

                            If Not IsNothing(CurrentGlass) Then
                                radSeg = New RadiusSegment
                                ' Center one SolidHubOffsetFromDO away from the spring line base
                                ' rather than from the DO start.
                                radSeg.CenterY = gb.DrawStartY - joineryProperties.SolidhubSettings.SolidHubOffsetFromDO
                                radSeg.Radius = joineryProperties.SolidhubSettings.SolidHubRadius

                                If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then
                                    radSeg.CenterX = oGlass.DOStartX + oGlass.DOWidth + joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO

                                    radSeg.StartAngle = Math.PI / 2 + Asin((joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO - ((CurrentGlass.DOStartX + CurrentGlass.DOWidth) - (oGlass.DOStartX + oGlass.DOWidth))) / joineryProperties.SolidhubSettings.SolidHubRadius)
                                    ' The sweep stops at asin(Off/R), where the circle crosses the
                                    ' base line; for R = 25 and Off = 15 that is about 0.6435
                                    ' short of π − start.
                                    radSeg.EndAngle = (Math.PI) - radSeg.StartAngle - Asin((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO / joineryProperties.SolidhubSettings.SolidHubRadius))

                                    SegList.Add(radSeg)

                                    topSeg = New LineSegment
                                    topSeg.StartX = CurrentGlass.DOStartX + CurrentGlass.DOWidth
                                    topSeg.StartY = radSeg.CenterY + Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO - ((CurrentGlass.DOStartX + CurrentGlass.DOWidth) - (oGlass.DOStartX + oGlass.DOWidth))) ^ 2))
                                    topSeg.EndX = topSeg.StartX
                                    topSeg.EndY = gb.DrawStartY

                                    SegList.Add(topSeg)

                                    topSeg = New LineSegment
                                    topSeg.StartX = CurrentGlass.DOStartX + CurrentGlass.DOWidth
                                    topSeg.StartY = gb.DrawStartY
                                    topSeg.EndX = radSeg.CenterX - Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO) ^ 2))
                                    topSeg.EndY = topSeg.StartY

                                    SegList.Add(topSeg)
                                Else
                                    topSeg = New LineSegment
                                    topSeg.StartX = CurrentGlass.DOStartX
                                    topSeg.StartY = gb.DrawStartY
                                    topSeg.EndX = topSeg.StartX
                                    topSeg.EndY = radSeg.CenterY + Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO - (oGlass.DOStartX - CurrentGlass.DOStartX)) ^ 2))

                                    SegList.Add(topSeg)

                                    radSeg.CenterX = oGlass.DOStartX - joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO
                                    radSeg.StartAngle = Asin((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO) / joineryProperties.SolidhubSettings.SolidHubRadius)
                                    ' Right-facing end: π/2 − asin((XOff − shift)/R) − start. This
                                    ' equals the form used in the "No" branch, because asin is
                                    ' odd.
                                    radSeg.EndAngle = Math.PI / 2 - Asin(((joineryProperties.SolidhubSettings.SolidHubXOffsetFromDO - (oGlass.DOStartX - CurrentGlass.DOStartX)) / joineryProperties.SolidhubSettings.SolidHubRadius)) - radSeg.StartAngle

                                    SegList.Add(radSeg)

                                    topSeg = New LineSegment
                                    topSeg.StartX = radSeg.CenterX + Math.Sqrt((radSeg.Radius ^ 2) - ((joineryProperties.SolidhubSettings.SolidHubOffsetFromDO) ^ 2))
                                    topSeg.StartY = gb.DrawStartY
                                    topSeg.EndX = CurrentGlass.DOStartX
                                    topSeg.EndY = gb.DrawStartY

                                    SegList.Add(topSeg)
                                End If

                                If i = 0 Then
                                    gb.GrilleBarSegments = SegList
                                    gb.CenterX = radSeg.CenterX
                                    gb.CenterY = radSeg.CenterY
                                    gb.Radius = radSeg.Radius
                                Else
                                    gb.GrilleBarSegmentsInternal = SegList
                                End If
                            End If
                        Next
                    End If
                ' Oval or round glass. An elliptical hub type becomes an oval bar around the DO
                ' center; otherwise a full circle of SolidHubRadius is drawn.
                Case 8, 20, 25
                    Dim tempOffsetX As Single = 0
                    Dim tempOffsetY As Single = 0
                    Dim WindowOvalMinorRadius As Single = 0
                    Dim WindowOvalMajorRadius As Single = 0
                    IsStaticOvalHub = False
                    If joineryProperties.SolidhubSettings.SolidHubType = SolidHubTypes.Elliptical Then
                        IsStaticOvalHub = True
                    End If
                    If IsStaticOvalHub Then
                        ' DO center measured from the window origin; the x value has window.StartX
                        ' added back when it is passed to DrawOval.
                        tempOffsetX = oGlass.DOStartX + oGlass.DOWidth / 2 - Me.window.StartX
                        tempOffsetY = oGlass.DOStartY + oGlass.DOHeight / 2 - Me.window.StartY
                        'need make sure the major and minor radius corresponds to the proper
                        'x,y values
                        If applylayoutProperties.WindowWidth >= Me.window.Height Then
                            ' Wide or square windows pair the hub height with the minor radius and
                            ' the width with the major radius. Tall windows swap the pair.
                            WindowOvalMinorRadius = joineryProperties.SolidhubSettings.SolidHubHeight
                            WindowOvalMajorRadius = joineryProperties.SolidhubSettings.SolidHubWidth
                        ElseIf applylayoutProperties.WindowWidth < Me.window.Height Then
                            WindowOvalMinorRadius = joineryProperties.SolidhubSettings.SolidHubWidth
                            WindowOvalMajorRadius = joineryProperties.SolidhubSettings.SolidHubHeight
                        End If
                        Dim tempOvalStatc As New StaticOvalBars
                        If joineryProperties.UseStaticOvalSolidHubs = True Then
                            If IsNothing(joineryProperties.StaticOvalBars) = False Then
                                tempOvalStatc = joineryProperties.StaticOvalBars(UBound(joineryProperties.StaticOvalBars))
                            End If
                        End If
                        gb = DrawOval(oGlass, CSng(tempOffsetX + Me.window.StartX), tempOffsetY, WindowOvalMinorRadius, WindowOvalMajorRadius, applylayoutProperties.BarThickness, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, joineryProperties, joineryProperties.UseStaticOvalSolidHubs, emptyOvalBars)
                        ' Segment index 1 is expected to be an arc for the cast below. If the list
                        ' is too short or the segment is not a RadiusSegment, the exception is
                        ' swallowed and the three assignments are skipped.
                        gb.GrilleBarSegments.RemoveRange(4, gb.GrilleBarSegments.Count - 4) 'Don't want the obround path and square path'
                        gb.GrilleBarType = GrilleBarTypes.CircleRadius
                        Try
                            radSeg = gb.GrilleBarSegments.Item(1)
                            gb.CenterX = radSeg.CenterX
                            gb.CenterY = radSeg.CenterY
                            gb.Radius = radSeg.Radius
                        Catch
                        End Try
                    Else
                        ' Round hub as a single arc at the DO center. The bar's draw start and end
                        ' are both that center point.
                        gb = New WeltaRia.GrilleBar
                        gb.DrawStartX = oGlass.DOStartX + oGlass.DOWidth / 2
                        gb.DrawStartY = oGlass.DOStartY + oGlass.DOHeight / 2
                        gb.DrawEndX = gb.DrawStartX
                        gb.DrawEndY = gb.DrawStartY
                        gb.GrilleBarType = GrilleBarTypes.CircleRadius
                        ' Reuses the RadiusSegment created at the start of the method, since no
                        ' other branch on this path reassigns radSeg before here.
                        radSeg.CenterX = oGlass.DOStartX + oGlass.DOWidth / 2
                        radSeg.CenterY = oGlass.DOStartY + oGlass.DOHeight / 2
                        radSeg.Radius = joineryProperties.SolidhubSettings.SolidHubRadius
                        radSeg.StartAngle = 0.0010908307951688766
                        radSeg.EndAngle = 6.2810034751801376
                        gb.GrilleBarSegments.Add(radSeg)
                        gb.CenterX = radSeg.CenterX
                        gb.CenterY = radSeg.CenterY
                        gb.Radius = radSeg.Radius
                    End If
            End Select

            If Not IsNothing(gb) Then
                ' NoInternalSolidHub takes priority and empties the internal list. Otherwise an
                ' empty internal list is given the outer segments whenever internal bars have a
                ' thickness.
                If joineryProperties.SolidhubSettings.NoInternalSolidHub = True Then
                    gb.GrilleBarSegmentsInternal.Clear()
                ElseIf joineryProperties.InternalGrilles.BarThickness > 0 AndAlso gb.GrilleBarSegmentsInternal.Count = 0 Then
                    gb.GrilleBarSegmentsInternal = gb.GrilleBarSegments
                End If
                ' Exterior bars that are drawn use the outer segments for the airspace list.
                If joineryProperties.ExteriorGrilles.DrawGrilleBars = True Then
                    gb.GrilleBarSegmentsAirSpace = gb.GrilleBarSegments
                End If

                ' The bar just added is also recorded as a hub bar and as ISRadiusBar. iRad takes
                ' the radius of the last arc held by radSeg, which on each circular path is
                ' SolidHubRadius.
                applylayoutProperties.oGBList.Add(gb)
                applylayoutProperties.HubBarList.Add(applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1))
                applylayoutProperties.ISRadiusBar = applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1)
                applylayoutProperties.iRad = radSeg.Radius
            End If
        ElseIf applylayoutProperties.HubType = HubTypes.None And joineryProperties.ClosedHubType = ClosedHubTypes.Connector Then
            Select Case Me.window.WindowType
                Case 12, 14
                    oppositegb = New WeltaRia.GrilleBar
                    oppositegb.GrilleBarType = WeltaRia.GrilleBarTypes.CircleRadius
                    Dim OffsetY As Single

                    'for Quarter circle determine where the spokes meet at 45 degree angle
                    'basically all offsets should be zero from here
                    If Me.window.WindowType = 14 And Not applylayoutProperties.SprLineBar Is Nothing Then
                        ' Window type 14 with a spring line bar puts the connector on the bar's
                        ' center line; otherwise it sits on the main DO start.
                        OffsetY = applylayoutProperties.SprLineBar.DrawStartY + Me.Grilleapp.BarThickness / 2
                    Else
                        OffsetY = oGlass.DOStartY
                    End If

                    Dim spokeCount As Integer = oGlass.Questions.Item("Number of Spokes").CurrentFloatValue
                    'special case of 7
                    If (spokeCount = 7 AndAlso oGlass.Questions.Item("Spoke Configuration").CurrentStringValue = "8 Over 4 Over 4") Then
                        ' Seven spokes in the "8 Over 4 Over 4" configuration are drawn with the
                        ' three-spoke connector.
                        spokeCount = 3
                        'added so the pattern drawing works the same as the data loading.
                    End If

                    ' Only spoke counts 3 and 5 add segments to the connector bar.
                    Select Case spokeCount
                        'For 3 accent spokes.
                        Case 3
                            joineryProperties.SpokeJoinery = SpokeJoinery.StandardSpoke
                            joineryProperties.SpokeAngleType = SpokeAngleType.EqualAngle
                            ' SPO is derived for shape 12, kept as it is for shape 14 with
                            ' VertToSpringline, and zeroed otherwise. For example, DOStartY 10,
                            ' window.StartY 0, RPO 2, TempStartY 8 and thickness 1 give 10 − 0 − 2
                            ' − 2 − 0.5 = 5.5.
                            If (applylayoutProperties.GlassShape = 12) Then
                                ' Calculating SPO for a Full Circle window 
                                ' SPO: The offset from TempStartY to DOStartY
                                '    TempOffsetFromY: The offset from the actual bottom of the Window down to TempStartY
                                '        (SPO - TempOffsetFromY) = The actual offset between the bottom of the Window and the DOStartY (PPparameter "recessDO")
                                'So, working backwards from "recessDO", you get: 
                                joineryProperties.SPO = oGlass.DOStartY - Me.window.StartY - applylayoutProperties.RPO - (oGlass.DOStartY - applylayoutProperties.TempStartY) - applylayoutProperties.BarThickness / 2
                                applylayoutProperties.SPO = joineryProperties.SPO
                            ElseIf (applylayoutProperties.GlassShape = 14) And joineryProperties.VertToSpringline = True Then
                            Else
                                joineryProperties.SPO = 0
                                applylayoutProperties.SPO = 0
                            End If


                            ' Four-sided connector around the glass's horizontal middle cx with
                            ' 45° side edges. For thickness 1 and cx = 10: P0.x ≈ 8.793 on
                            ' OffsetY, P1 = (9.5, OffsetY + 0.7071), P2 = (10.5, same y), and P3.x
                            ' ≈ 11.207 on OffsetY.
                            topSeg.StartX = ((oGlass.StartX + (oGlass.Width / 2)) - (applylayoutProperties.BarThickness / 2)) - (applylayoutProperties.BarThickness * Math.Sin(Math.PI / 4))
                            If (applylayoutProperties.GlassShape = 12) Then
                                ' For shape 12, P0 moves inward and the top edge moves back by the
                                ' same amount s = OffsetY − TempStartY, since tan 45° = 1. The
                                ' side edge's dx and dy both become thickness·0.7071 − s, so it
                                ' stays at 45°.
                                topSeg.StartX = topSeg.StartX + ((OffsetY - applylayoutProperties.TempStartY) * Math.Tan(Math.PI / 4))
                            End If
                            topSeg.StartY = OffsetY

                            topSeg.EndX = (oGlass.StartX + (oGlass.Width / 2)) - (applylayoutProperties.BarThickness / 2)
                            If (applylayoutProperties.GlassShape = 12) Then
                                topSeg.EndY = OffsetY + applylayoutProperties.BarThickness * Math.Cos(Math.PI / 4) - (OffsetY - applylayoutProperties.TempStartY)
                            Else
                                topSeg.EndY = OffsetY + applylayoutProperties.BarThickness * Math.Cos(Math.PI / 4)
                            End If

                            oppositegb.GrilleBarSegments.Add(topSeg)

                            botSeg = New LineSegment
                            botSeg.StartX = topSeg.EndX
                            botSeg.StartY = topSeg.EndY
                            botSeg.EndX = (oGlass.StartX + (oGlass.Width / 2)) + (applylayoutProperties.BarThickness / 2)
                            botSeg.EndY = botSeg.StartY
                            oppositegb.GrilleBarSegments.Add(botSeg)

                            topSeg = New LineSegment
                            topSeg.StartX = botSeg.EndX
                            topSeg.StartY = botSeg.EndY
                            topSeg.EndX = (oGlass.StartX + (oGlass.Width / 2)) + (applylayoutProperties.BarThickness / 2) + (applylayoutProperties.BarThickness * Math.Sin(Math.PI / 4))
                            If (applylayoutProperties.GlassShape = 12) Then
                                ' The matching inward move for P3 keeps the right edge a mirror of
                                ' the left one.
                                topSeg.EndX = topSeg.EndX - ((OffsetY - applylayoutProperties.TempStartY) * Math.Tan(Math.PI / 4))
                            End If
                            topSeg.EndY = OffsetY
                            oppositegb.GrilleBarSegments.Add(topSeg)

                            botSeg = New LineSegment
                            botSeg.StartX = topSeg.EndX
                            botSeg.StartY = topSeg.EndY
                            ' The last edge returns to the first segment's start point, closing
                            ' the polygon.
                            botSeg.EndX = oppositegb.GrilleBarSegments(0).GetStartPoint.X
                            botSeg.EndY = oppositegb.GrilleBarSegments(0).GetStartPoint.Y
                            oppositegb.GrilleBarSegments.Add(botSeg)
                            'formally Case 4
                        Case 5
                            ' Five-spoke connector, with the same SPO rule as above except that
                            ' shape 14 always gets zero here.
                            joineryProperties.SpokeJoinery = SpokeJoinery.StandardSpoke
                            joineryProperties.SpokeAngleType = SpokeAngleType.EqualAngle
                            If (applylayoutProperties.GlassShape = 12) Then
                                ' Calculating SPO for a Full Circle window 
                                ' SPO: The offset from TempStartY to DOStartY
                                '    TempOffsetFromY: The offset from the actual bottom of the Window down to TempStartY
                                '        (SPO - TempOffsetFromY) = The actual offset between the bottom of the Window and the DOStartY (PPparameter "recessDO")
                                'So, working backwards from "recessDO", you get: 
                                joineryProperties.SPO = oGlass.DOStartY - Me.window.StartY - applylayoutProperties.RPO - (oGlass.DOStartY - applylayoutProperties.TempStartY) - applylayoutProperties.BarThickness / 2
                                applylayoutProperties.SPO = joineryProperties.SPO
                            Else
                                joineryProperties.SPO = 0
                                applylayoutProperties.SPO = 0
                            End If

                            'angle of 30 60 or 90 degrees at connector point
                            Dim tempLength As Single = (applylayoutProperties.BarThickness / 2) / Sin(15 * (Math.PI / 180))
                            ' Vertices at 15°, 45° … 165° around (cx, TempStartY − thickness/2),
                            ' with x taken as minus cos so that 15° lies on the left. Each edge
                            ' spans 30° at radius L = (t/2)/sin 15°, so its length is 2L·sin 15° =
                            ' t. For t = 1, L ≈ 1.932.
                            For i As Integer = 30 To 150 Step 30
                                topSeg = New LineSegment
                                topSeg.StartX = (oGlass.StartX + (oGlass.Width / 2))
                                topSeg.StartX = topSeg.StartX - ((Math.Cos(i * Math.PI / 180 - 15 * (Math.PI / 180))) * tempLength)
                                topSeg.StartY = applylayoutProperties.TempStartY - (applylayoutProperties.BarThickness / 2)
                                topSeg.StartY = topSeg.StartY + ((Math.Sin(i * Math.PI / 180 - 15 * (Math.PI / 180))) * tempLength)
                                topSeg.EndX = (oGlass.StartX + (oGlass.Width / 2))
                                topSeg.EndX = topSeg.EndX - ((Math.Cos(i * Math.PI / 180 + 15 * (Math.PI / 180))) * tempLength)
                                topSeg.EndY = applylayoutProperties.TempStartY - (applylayoutProperties.BarThickness / 2)
                                topSeg.EndY = topSeg.EndY + ((Math.Sin(i * Math.PI / 180 + 15 * (Math.PI / 180))) * tempLength)

                                ' For shape 12, an endpoint with y below DOStartY is moved onto
                                ' DOStartY. Its x shifts by (DOStartY − TempStartY)/tan of the
                                ' edge angle from GetAngle. The end point is checked only when the
                                ' start point did not need the move.
                                If applylayoutProperties.GlassShape = 12 Then
                                    If topSeg.StartY < oGlass.DOStartY Then
                                        Dim tempAngle As Double = DrawingHelpers.GetAngle(topSeg.StartX, topSeg.StartY, topSeg.EndX, topSeg.EndY)
                                        topSeg.StartX = topSeg.StartX + ((oGlass.DOStartY - applylayoutProperties.TempStartY) / Math.Tan(tempAngle))
                                        topSeg.StartY = oGlass.DOStartY
                                    ElseIf topSeg.EndY < oGlass.DOStartY Then
                                        Dim tempAngle As Double = DrawingHelpers.GetAngle(topSeg.StartX, topSeg.StartY, topSeg.EndX, topSeg.EndY)
                                        topSeg.EndX = topSeg.EndX + ((oGlass.DOStartY - applylayoutProperties.TempStartY) / Math.Tan(tempAngle))
                                        topSeg.EndY = oGlass.DOStartY
                                    End If
                                End If
                                oppositegb.GrilleBarSegments.Add(topSeg)
                            Next

                            ' For shape 14, every edge is shifted by OffsetY − TempStartY, so the
                            ' polygon sits on the spring line or the DO start instead of
                            ' TempStartY.
                            If applylayoutProperties.GlassShape = 14 Then
                                For Each seg As LineSegment In oppositegb.GrilleBarSegments
                                    seg.StartY = seg.StartY + (OffsetY - applylayoutProperties.TempStartY)
                                    seg.EndY = seg.EndY + (OffsetY - applylayoutProperties.TempStartY)
                                Next
                            End If

                            ' The closing edge runs from the last edge's end back to the first
                            ' edge's start, which makes the five spoke faces a closed outline.
                            topSeg = New LineSegment
                            topSeg.StartX = oppositegb.GrilleBarSegments(oppositegb.GrilleBarSegments.Count - 1).GetEndPoint.X
                            topSeg.StartY = oppositegb.GrilleBarSegments(oppositegb.GrilleBarSegments.Count - 1).GetEndPoint.Y
                            topSeg.EndX = oppositegb.GrilleBarSegments(0).GetStartPoint.X
                            topSeg.EndY = oppositegb.GrilleBarSegments(0).GetStartPoint.Y
                            oppositegb.GrilleBarSegments.Add(topSeg)
                    End Select
            End Select
        End If

        ' The connector has no NoInternalSolidHub check. Its internal list is the outer list
        ' whenever internal bars have a thickness.
        If Not IsNothing(oppositegb) Then
            If joineryProperties.InternalGrilles.BarThickness > 0 Then
                oppositegb.GrilleBarSegmentsInternal = oppositegb.GrilleBarSegments
            End If
            If joineryProperties.ExteriorGrilles.DrawGrilleBars = True Then
                oppositegb.GrilleBarSegmentsAirSpace = oppositegb.GrilleBarSegments
            End If


            ' The connector is recorded in oGBList and HubBarList only; ISRadiusBar and iRad are
            ' left as they were.
            applylayoutProperties.oGBList.Add(oppositegb)
            applylayoutProperties.HubBarList.Add(applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1))
        End If


    End Sub


#End Region


End Class
