Option Strict Off
Option Explicit On

Imports System.Math
Imports ZALDETIA.BasicLibrary.General
Imports ZALDETIA.Visualization.Common
Imports ZALDETIA.BasicLibrary.Marshaling
Imports WeltaRia.GrillePattern.SharedConstants
Imports WeltaRia.GrillePattern.GetGrilleBarRoutines

Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

#Region "Apply Grille to Shape"

    ''' <summary>
    ''' Positions in applylayoutProperties (BarXLoc, DOStartY, DivStartX, TempSide and the like) are
    ''' handled relative to the window origin, and window.StartX / window.StartY are added back only
    ''' when a bar is built or its draw points are stored. Because applylayoutProperties is ByRef,
    ''' every field written below (reordered BarXLoc, recomputed SprLineBar, NumRadius re-read from
    ''' the questions, RadCount, iRad, ISRadiusBar, hubPoints) is what the caller and any later
    ''' pattern step see afterwards.
    ''' </summary>
    Public Overridable Sub ApplyVerticalRadiusBars(ByVal oGlass As WeltaRia.Glass, ByRef applylayoutProperties As SunburstBasePattern.ApplyLayoutPropertiesSunburst)
        ' Locals are declared once and reused across every BarXLoc index; only BarHeight, the two
        ' touch flags and the elliptical flag are reset per index, so StartX, EndX, CenterX,
        ' CenterY and BarRadius keep the previous index's values until a shape branch overwrites
        ' them.
        Dim RadiusCtrOffsetX, RadiusCtrOffsetY As Single
        Dim rectXSide As Single
        Dim SegCenterX, SegCenterY As Single
        Dim HubCenterX, HubCenterY As Single
        Dim foundSLine As Boolean
        ' Passed to CalcCompLengths when the hub path length is measured; it is never assigned
        ' here, so that call receives its default value.
        Dim aCalcSet As DrawSurroundRoutines.CompSettings
        Dim lastLineX, lastLineY, firstLineX, firstLineY As Single
        ' Running distance along the hub path for spoke placement; it starts at the Double default
        ' and is only ever increased, so spoke N sits at N+1 times the even split.
        Dim Bdist As Double
        Dim bDrawBar As Boolean
        Dim CenterX, CenterY, EndX, EndY, BarHeight, StartX, StartY As Single
        Dim blnDoesContainEllipticalBar As Boolean
        Dim EllipseHeight, EllipseWidth As Single
        Dim blLowerRect As Boolean
        Dim i As Integer
        Dim aSeg As WeltaRia.ISegment
        Dim aJoinery As JoineryInfoSunburst
        Dim aGrilleBar As WeltaRia.GrilleBar
        Dim sQuestion As WeltaRia.Question = Nothing
        Dim oRSeg As WeltaRia.RadiusSegment
        Dim oiSeg As WeltaRia.ISegment
        Dim MiddleAng As Double
        Dim bTotal As Boolean
        Dim TempXLoc, YRise As Single
        Dim NextSpokeOffset As Double
        Dim BarRadius, RectangularBarLength, SpokeOffset As Single
        ' Shared inner loop counter for the equal-division height sums, the Y location tables and
        ' the comp segment walk; each use reassigns it in its For header.
        Dim j As Integer = 0

        Dim ColOrig As WeltaRia.GrilleBar
        ' Receives BarXLoc in reverse order when the glass is processed right to left; the
        ' reversed array replaces BarXLoc on the ByRef properties object.
        Dim origBarXLoc() As Single
        Dim ContinueVertBarThroughCG As Boolean
        Dim dblAngle As Single
        Dim startOffset As Integer
        Dim rectEndX, rectEndY, rectYSide, rectStartY As Single
        Dim dblTempX1 As Single
        Dim DropOffset As Single
        Dim EllipseTempHeight As Single
        Dim NumOfRadiusBars As Integer
        Dim MiddleBarNum As Integer
        Dim MinEyebrowRadiusDrop As Single
        Dim numrads As Integer
        Dim maxRadBarHeight As Single
        Dim dHeightForPosInEyebrowDO As Single
        ' X positions that belong to a small open hub; a radius bar is recomputed from the hub
        ' geometry when its BarXLoc matches one of these.
        Dim XLocationArray() As Single
        Dim BarXLocation As Single
        Dim lyLocArray() As Single
        Dim tempBarYLoc() As Single
        Dim tempYLocs() As Single
        Dim baseYLoc As Single
        Dim foundImposs As Boolean
        Dim ellipseStartX, ellipseStartY, ellipseWidthInt, ellipseHeightInt As Single
        Dim internalCenterX, internalCenterY, internalRadius As Single
        Dim EndAng As Single
        Dim oRadSeg As WeltaRia.RadiusSegment
        Dim sprBar As WeltaRia.GrilleBar
        Dim radSegCount As Integer
        Dim iSpokeCount As Integer
        Dim prevCl_Segments As WeltaRia.SegmentList
        Dim Adist As Double
        Dim lastl_segment As WeltaRia.LineSegment
        Dim firstl_segment As WeltaRia.LineSegment
        Dim temp_firstl_segment As WeltaRia.LineSegment
        Dim RSSeg As WeltaRia.ISegment
        Dim l_Segments As WeltaRia.SegmentList
        Dim aRS As WeltaRia.RadiusSegment
        Dim lRS As WeltaRia.RadiusSegment
        ' Composite segments of the hub path (outer arcs plus a closing chord) with computed start
        ' and end points, sweep angles and offset radii, used to measure arc length for spoke
        ' spacing.
        Dim colCS() As DrawSurroundRoutines.CompSegment
        Dim tsecseg As WeltaRia.LineSegment
        Dim tRS As WeltaRia.RadiusSegment
        Dim actualRadGBTempPattern As WeltaRia.WindowTypes
        Dim LLen, SpokeDist As Double
        Dim evenlysplit As Single
        Dim angTempA2, angTempSweep, angEndCount, angTempSweepLine As Double

        ' aGrilleBar is also the For Each variable over several bar lists below, so it is cleared
        ' before the first use to keep a stale reference from being taken as a built bar.
        aGrilleBar = Nothing
        'This method is called per grid cell, so the touch flags are reset here
        bTotal = False
        blLowerRect = False
        ' Start and end coordinates, center and radius are zeroed once here; the per-index loop
        ' resets only BarHeight and the flags, so a branch that sets no coordinates leaves the
        ' last computed values in place.
        StartX = 0
        StartY = 0
        EndX = 0
        EndY = 0
        CenterX = 0
        CenterY = 0
        BarHeight = 0
        EllipseHeight = 0
        EllipseWidth = 0
        blnDoesContainEllipticalBar = False
        BarRadius = 0
        YRise = 0
        RectangularBarLength = 0
        SpokeOffset = 0
        NextSpokeOffset = 0
        bDrawBar = False
        aSeg = Nothing
        aJoinery = Nothing
        ' Joinery settings for this glass drive almost every decision below: pattern type (Prairie
        ' or Ladder), springline offset, radius center offsets, solid hub and small open hub
        ' settings, division types and internal/exterior grille options.
        aJoinery = GetJoineryTypeForPatternSunburst(oGlass)

        ' Work only happens when at least one radius bar is requested or the glass is more than
        ' one division wide; otherwise the method adds nothing and leaves all lists untouched.
        If applylayoutProperties.NumRadius >= 1 Or (applylayoutProperties.NumWide) > 1 Then
            ' BarXLoc must already exist; an empty array has an upper bound of -1 and skips the
            ' whole layout, including hub point generation.
            If UBound(applylayoutProperties.BarXLoc) >= 0 Then
                Dim foundBar() As Boolean = Nothing
                ' The loop below reads foundBar(i) for every BarXLoc index and also its mirror
                ' foundBar(UBound(foundBar) - i), so this call has to leave one flag per X
                ' location; a True flag marks the location as a radius bar position.
                GetSpecifyRadBars(oGlass, foundBar, applylayoutProperties.BarXLoc, aJoinery)
                applylayoutProperties.RightToLeft = False
                ' The first assignment is immediately replaced; the value kept is the one computed
                ' from glass shape and facing, and it decides whether the X locations are walked
                ' in mirrored order.
                applylayoutProperties.RightToLeft = ApplyRightToLeft(oGlass, applylayoutProperties.GlassShape, applylayoutProperties.GlassFacing)
                If applylayoutProperties.RightToLeft Then

                    ' Mirrors the X location order so index 0 becomes the last location; e.g.
                    ' BarXLoc {2, 5, 9} becomes {9, 5, 2}. The positions themselves are unchanged,
                    ' only which index (and therefore which RadCount and foundBar entry) each one
                    ' lines up with.
                    ReDim origBarXLoc(UBound(applylayoutProperties.BarXLoc))
                    For i = 0 To UBound(applylayoutProperties.BarXLoc)
                        origBarXLoc(UBound(applylayoutProperties.BarXLoc) - i) = applylayoutProperties.BarXLoc(i)
                    Next
                    applylayoutProperties.BarXLoc = origBarXLoc

                    ' After the reversal the ladder boundaries are recomputed from the other end:
                    ' with seven locations (upper bound 6) and NumRadius 2, iLeftLadderBar becomes
                    ' 5 and iRightLadderBar becomes 1. When RightToLeft is False these fields keep
                    ' whatever the caller set.
                    applylayoutProperties.iLeftLadderBar = UBound(applylayoutProperties.BarXLoc) - (applylayoutProperties.NumRadius - 1)
                    applylayoutProperties.iRightLadderBar = applylayoutProperties.NumRadius - 1

                End If
                ColOrig = Nothing
                ' Prairie patterns, and Ladder patterns whose Horizontal Bars answer contains
                ' "Bottom", end their non-ladder vertical bars at a horizontal bar instead of the
                ' springline; ColOrig is that horizontal bar.
                If aJoinery.PatternTypeInfo = PatternType.Prairie Or _
                    (aJoinery.PatternTypeInfo = PatternType.Ladder And _
                        InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") > 0) Then
                    ' A fresh bar with DrawStartY 9999 acts as the starting value for the minimum
                    ' search, so any real horizontal bar below that value replaces it. With an
                    ' empty HorizontalBarList ColOrig stays this sentinel bar and is still
                    ' non-Nothing for the ladder test below.
                    ColOrig = New WeltaRia.GrilleBar
                    ColOrig.DrawStartY = 9999
                    ' Keeps the horizontal bar with the smallest DrawStartY; on ties the first one
                    ' found stays, since only a strictly smaller value replaces it.
                    For Each aGrilleBar In applylayoutProperties.HorizontalBarList
                        If aGrilleBar.DrawStartY < ColOrig.DrawStartY Then
                            ColOrig = aGrilleBar
                        End If
                    Next
                End If
                For i = 0 To UBound(applylayoutProperties.BarXLoc)
                    ' Zero or negative X locations produce neither a vertical bar nor a radius
                    ' bar, and RadCount does not advance for them.
                    If applylayoutProperties.BarXLoc(i) > 0 Then
                        ' When both the current and the original springline bar exist, the
                        ' springline bar is rebuilt for every index as a horizontal line (angle 0)
                        ' centered on the glass, shifted from OrigSprLineBar by the joinery
                        ' springline offset and half a bar thickness.
                        If Not applylayoutProperties.SprLineBar Is Nothing And Not applylayoutProperties.OrigSprLineBar Is Nothing Then
                            aGrilleBar = Nothing

                            Select Case applylayoutProperties.GlassShape
                                Case WindowTypes.SegmentArch, WindowTypes.DoubleArch, WindowTypes.DoubleArchPVC, WindowTypes.Qu3QuartersArch
                                    ' Arch shapes: a left-half location that is a radius bar
                                    ' position and still within the radius count gets the offset
                                    ' springline bar. The right-half test uses the mirrored flag
                                    ' and its 1-based mirrored position; e.g. with upper bound 6
                                    ' and i = 5 it checks foundBar(1) and 1 + 1 = 2 <= NumRadius.
                                    ' Locations within half a bar thickness of the window center
                                    ' fall to the else branch.
                                    If foundBar(i) = True And applylayoutProperties.RadCount <= applylayoutProperties.NumRadius And applylayoutProperties.BarXLoc(i) < ((applylayoutProperties.WindowWidth / 2) - applylayoutProperties.BarThickness / 2) Then
                                        aGrilleBar = GetGrilleBarRoutines.GetLineGrilleBar(oGlass.StartX + oGlass.Width / 2, applylayoutProperties.OrigSprLineBar.DrawStartY - aJoinery.SpringlineBarOffset + applylayoutProperties.BarThickness / 2, 0, applylayoutProperties.BarThickness, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery)

                                    ElseIf applylayoutProperties.BarXLoc(i) > ((applylayoutProperties.WindowWidth / 2) + applylayoutProperties.BarThickness / 2) AndAlso (foundBar(UBound(foundBar) - i) And ((UBound(foundBar) - i + 1) <= applylayoutProperties.NumRadius)) Then
                                        aGrilleBar = GetGrilleBarRoutines.GetLineGrilleBar(oGlass.StartX + oGlass.Width / 2, applylayoutProperties.OrigSprLineBar.DrawStartY - aJoinery.SpringlineBarOffset + applylayoutProperties.BarThickness / 2, 0, applylayoutProperties.BarThickness, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery)
                                    Else
                                        ' Locations that are not radius positions, or lie near the
                                        ' center, go back to the unshifted original springline
                                        ' bar.
                                        aGrilleBar = applylayoutProperties.OrigSprLineBar

                                    End If

                                Case WindowTypes.SegmentTrapezoidArch, WindowTypes.SegmentRectangleArch, WindowTypes.SegmentTrapezoidEyebrowArch
                                    ' Trapezoid, rectangle and trapezoid-eyebrow arches only look
                                    ' at foundBar(i), with no side or count test.
                                    If foundBar(i) = True Then
                                        aGrilleBar = GetGrilleBarRoutines.GetLineGrilleBar(oGlass.StartX + oGlass.Width / 2, applylayoutProperties.OrigSprLineBar.DrawStartY - aJoinery.SpringlineBarOffset + applylayoutProperties.BarThickness / 2, 0, applylayoutProperties.BarThickness, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery)
                                    Else
                                        aGrilleBar = applylayoutProperties.OrigSprLineBar

                                    End If
                            End Select
                            ' Shapes not listed in the Select leave aGrilleBar Nothing, so
                            ' SprLineBar keeps the value it had, which can be the bar rebuilt
                            ' after the previous index's vertical bar.
                            If Not aGrilleBar Is Nothing Then
                                applylayoutProperties.SprLineBar = aGrilleBar
                            End If
                        End If
                        ' Per-index reset: by default a radius bar touches at both ends (bTotal
                        ' and blLowerRect True) and no vertical bar is drawn until a shape branch
                        ' sets a positive height.
                        blnDoesContainEllipticalBar = False
                        blLowerRect = False
                        bTotal = True
                        BarHeight = 0

                        ' Picks the vertical bar span by shape. Shapes not listed (HalfRound,
                        ' QuadrantArch, Circle and others) leave BarHeight at 0, so they get no
                        ' vertical bar here.
                        Select Case applylayoutProperties.GlassShape
                            Case Is = WindowTypes.Rectangle
                                ' Rectangles run the full daylight opening; blLowerRect is set
                                ' here, but the radius section below sets it again before use.
                                StartY = applylayoutProperties.DOStartY
                                EndY = applylayoutProperties.DOEndY
                                BarHeight = EndY - StartY

                                blLowerRect = True

                            Case WindowTypes.SegmentArch
                                StartY = applylayoutProperties.DOStartY

                                If Not IsNothing(applylayoutProperties.SprLineBar) Then
                                    ' Segment arches stop half a bar thickness past the springline
                                    ' bar's DrawStartY, whereas the trapezoid family below stops
                                    ' exactly at DrawStartY.
                                    EndY = applylayoutProperties.SprLineBar.DrawStartY + (applylayoutProperties.BarThickness / 2)
                                Else
                                    ' Without a springline bar the span ends at TempSide.
                                    EndY = applylayoutProperties.TempSide
                                End If
                                BarHeight = EndY - StartY

                            Case WindowTypes.SegmentTrapezoidArch, WindowTypes.SegmentRectangleArch, WindowTypes.SegmentTrapezoidEyebrowArch
                                StartY = applylayoutProperties.DOStartY
                                If Not IsNothing(applylayoutProperties.SprLineBar) Then
                                    EndY = applylayoutProperties.SprLineBar.DrawStartY
                                Else
                                    EndY = applylayoutProperties.TempSide
                                End If
                                BarHeight = EndY - StartY

                            Case WindowTypes.DoubleArch, WindowTypes.DoubleArchPVC
                                ' Double arches get a vertical bar only in a lower rectangle
                                ' pattern; with "No" BarHeight stays 0 from the per-index reset,
                                ' so no vertical bar is built even though StartY and EndY may hold
                                ' older values.
                                If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                    StartY = applylayoutProperties.DOStartY
                                    EndY = applylayoutProperties.TempSide
                                    BarHeight = EndY - StartY
                                End If
                            Case Is = WindowTypes.Qu3QuartersArch
                                StartY = applylayoutProperties.DOStartY
                                EndY = applylayoutProperties.TempSide
                                BarHeight = EndY - StartY

                        End Select
                        If BarHeight > 0 Then
                            ' The test is on the owning window's type, not on the glass shape
                            ' being laid out.
                            If Me.window.WindowType = WindowTypes.Rectangle Then
                                If oGlass.Questions("Additional Rectangle Options") IsNot Nothing Then

                                    If oGlass.Questions("Additional Rectangle Options").Visible = True Then
                                        ' With a perimeter-style rectangle option, the first and
                                        ' last X locations lose their vertical bar; -1 fails the
                                        ' positive-height test below just as 0 would.
                                        If InStr(oGlass.Questions("Additional Rectangle Options").CurrentStringValue, "Perim") > 0 Then
                                            If i = 0 Or i = UBound(applylayoutProperties.BarXLoc) Then
                                                BarHeight = -1

                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If BarHeight > 0 Then
                            'GP1196 - vertical bar continuing through the center
                            ContinueVertBarThroughCG = False
                            If aJoinery.CenterVerticalContinuous = True Then
                                'GP-1258 - center vertical bar when there is a lower rectangle
                                Select Case applylayoutProperties.GlassShape
                                    Case WindowTypes.SegmentArch, WindowTypes.DoubleArch, WindowTypes.DoubleArchPVC, WindowTypes.Qu3QuartersArch
                                        If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                            ' Center test: the location is within half a bar
                                            ' thickness of the window's middle; e.g. width 40 and
                                            ' thickness 1 accepts 19.6 (0.4 < 0.5) but not 19.4.
                                            If Math.Abs(applylayoutProperties.BarXLoc(i) - applylayoutProperties.WindowWidth / 2) < (applylayoutProperties.BarThickness / 2) Then
                                                If (applylayoutProperties.NumSpokes Mod 2) = 1 Then
                                                    Select Case applylayoutProperties.HubType
                                                        Case HubTypes.None, HubTypes.SplitHub
                                                            If aJoinery.ClosedHubType <> ClosedHubTypes.Connector Then
                                                                ContinueVertBarThroughCG = True
                                                            End If
                                                    End Select
                                                End If
                                            End If
                                        End If
                                End Select
                            End If
                            aGrilleBar = Nothing
                            ' Without a springline bar, or for a continuing center bar, the
                            ' vertical is a plain line at angle pi/2 from the start point, built
                            ' by the overload that takes no bar to stop against.
                            If (applylayoutProperties.SprLineBar Is Nothing) Or ContinueVertBarThroughCG = True Then
                                aGrilleBar = GetGrilleBarRoutines.GetLineGrilleBar(applylayoutProperties.BarXLoc(i) + window.StartX, StartY + window.StartY, (Math.PI / 2), applylayoutProperties.BarThickness, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery)
                            Else
                                ' Ladder and Prairie patterns first build the vertical against the
                                ' springline bar, then decide whether to keep it, retarget it to
                                ' ColOrig or drop it.
                                If aJoinery.PatternTypeInfo = PatternType.Prairie Or (aJoinery.PatternTypeInfo = PatternType.Ladder) Then
                                    aGrilleBar = GetGrilleBarRoutines.GetLineGrilleBar(applylayoutProperties.BarXLoc(i) + window.StartX, StartY + window.StartY, (Math.PI / 2), applylayoutProperties.BarThickness, True, applylayoutProperties.SprLineBar, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery)
                                    If Not IsNothing(ColOrig) Then

                                        ' Bars inside a ladder range are kept as built: "Left"
                                        ' ranges cover indices up to iLeftLadderBar; "Right"
                                        ' ranges cover indices up to iRightLadderBar when
                                        ' processing right to left, or from iRightLadderBar on
                                        ' otherwise. The empty Then branch is the keep case.
                                        If (InStr(applylayoutProperties.VerticalBars, "Left") > 0 And i <= applylayoutProperties.iLeftLadderBar) Or _
                                            (InStr(applylayoutProperties.VerticalBars, "Right") > 0 And ((i <= applylayoutProperties.iRightLadderBar And applylayoutProperties.RightToLeft) Or (i >= applylayoutProperties.iRightLadderBar And applylayoutProperties.RightToLeft = False))) Then
                                        Else
                                            ' Every other index is rebuilt to end at ColOrig, the
                                            ' horizontal bar with the smallest DrawStartY.
                                            aGrilleBar = GetGrilleBarRoutines.GetLineGrilleBar(applylayoutProperties.BarXLoc(i) + window.StartX, StartY + window.StartY, (Math.PI / 2), applylayoutProperties.BarThickness, True, ColOrig, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery)
                                        End If
                                    Else

                                        ' Without ColOrig the springline-ended bar is filtered by
                                        ' shape; shapes other than the two below keep it
                                        ' unchanged.
                                        Select Case applylayoutProperties.GlassShape
                                            Case Is = WindowTypes.SegmentArch
                                                ' Segment arches drop the bars strictly between the
                                                ' two ladder indices, keeping the indices at and
                                                ' beyond them.
                                                If i > applylayoutProperties.iLeftLadderBar And i < applylayoutProperties.iRightLadderBar Then
                                                    aGrilleBar = Nothing
                                                End If

                                            Case Is = WindowTypes.SegmentTrapezoidArch

                                                ' Trapezoid arches keep only the bars inside the
                                                ' ladder ranges (same range rules as above) and drop
                                                ' the rest.
                                                If (InStr(applylayoutProperties.VerticalBars, "Left") > 0 And i <= applylayoutProperties.iLeftLadderBar) Or _
                                                    (InStr(applylayoutProperties.VerticalBars, "Right") > 0 And ((i <= applylayoutProperties.iRightLadderBar And applylayoutProperties.RightToLeft) Or (i >= applylayoutProperties.iRightLadderBar And applylayoutProperties.RightToLeft = False))) Then
                                                Else
                                                    aGrilleBar = Nothing
                                                End If

                                        End Select
                                    End If
                                Else
                                    ' Non-ladder patterns always end the vertical at the
                                    ' springline bar.
                                    aGrilleBar = GetGrilleBarRoutines.GetLineGrilleBar(applylayoutProperties.BarXLoc(i) + window.StartX, StartY + window.StartY, (Math.PI / 2), applylayoutProperties.BarThickness, True, applylayoutProperties.SprLineBar, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery)
                                    ' A result with no segments means the clipped construction
                                    ' failed; the fallback builds the unclipped line and records a
                                    ' limitation message for the glass.
                                    If aGrilleBar.GrilleBarSegments.Count <= 0 Then
                                        'Ensures that the vertical bar gets a starting point
                                        aGrilleBar = GetGrilleBarRoutines.GetLineGrilleBar(applylayoutProperties.BarXLoc(i) + window.StartX, StartY + window.StartY, (Math.PI / 2), applylayoutProperties.BarThickness, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery)
                                        GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Vertical Bar could not be drawn to Springline bar")
                                    End If
                                End If
                            End If
                            If Not aGrilleBar Is Nothing Then
                                ' Draw points are overwritten in absolute coordinates by adding
                                ' the window origin; DrawEndX equals DrawStartX so the stored bar
                                ' stays exactly vertical.
                                aGrilleBar.DrawStartX = applylayoutProperties.BarXLoc(i) + window.StartX
                                aGrilleBar.DrawStartY = StartY + window.StartY
                                aGrilleBar.DrawEndX = aGrilleBar.DrawStartX
                                aGrilleBar.GrilleBarType = GrilleBarTypes.Vertical
                                If ContinueVertBarThroughCG = True And aJoinery.CenterVerticalContinuous = True Then
                                    ' A continuing center bar ends at DOStartY + DOHeight of the
                                    ' glass, i.e. the far edge of its daylight opening.
                                    aGrilleBar.DrawEndY = oGlass.DOStartY + oGlass.DOHeight
                                Else
                                    If applylayoutProperties.SprLineBar Is Nothing Then
                                        ' Without a springline bar the end is the shape's EndY
                                        ' from above; with one, it stops half a bar thickness
                                        ' short of the springline bar's DrawStartY.
                                        aGrilleBar.DrawEndY = EndY
                                    Else
                                        aGrilleBar.DrawEndY = applylayoutProperties.SprLineBar.DrawStartY - (applylayoutProperties.BarThickness / 2)
                                    End If
                                End If
                                ' EndTouch is only forced when continuous center verticals are
                                ' enabled; otherwise the value set by GetLineGrilleBar stays.
                                If aJoinery.CenterVerticalContinuous = True Then
                                    If ContinueVertBarThroughCG = True Then
                                        aGrilleBar.EndTouch = True
                                    Else
                                        aGrilleBar.EndTouch = False
                                    End If
                                End If
                                ' The same bar object goes into both the master list and the
                                ' vertical list.
                                applylayoutProperties.oGBList.Add(aGrilleBar)
                                applylayoutProperties.VerticalBarList.Add(aGrilleBar)
                            End If

                            ' Clearing the bar and the height keeps the radius section from seeing
                            ' this vertical's height as a radius bar length.
                            aGrilleBar = Nothing
                            BarHeight = 0
                        End If
                        ' The radius bar section runs for every positive X location, but only
                        ' locations flagged in foundBar get geometry.
                        If applylayoutProperties.NumRadius > 0 Then

                            If Not applylayoutProperties.SprLineBar Is Nothing And Not applylayoutProperties.OrigSprLineBar Is Nothing Then
                                ' Rebuilt with the overload that takes the glass first and placed
                                ' half a thickness on the other side of the offset line than the
                                ' per-index rebuild above; radius bars built for this index are
                                ' clipped against this bar, and it stays in SprLineBar for the
                                ' next index.
                                applylayoutProperties.SprLineBar = GetGrilleBarRoutines.GetLineGrilleBar(oGlass, oGlass.StartX + oGlass.Width / 2, applylayoutProperties.OrigSprLineBar.DrawStartY - aJoinery.SpringlineBarOffset - applylayoutProperties.BarThickness / 2, 0, applylayoutProperties.BarThickness)
                            End If
                            ' Both touch flags default to True; shape branches clear one or both
                            ' to choose which builder is used below (both True: plain radius bar;
                            ' both False: clipped to the springline bar or a full circle; mixed:
                            ' the overload that takes the bTotal flag).
                            bTotal = True
                            blLowerRect = True
                            ' When PrevRadiusBars already holds NumRadius bars, no new radius
                            ' geometry is solved; those bars are rebuilt after the loop instead.
                            If applylayoutProperties.PrevRadiusBars.Count <> applylayoutProperties.NumRadius Then
                                If foundBar(i) Then
                                    Select Case applylayoutProperties.GlassShape
                                        ' Rectangle glass gets no radius geometry here, so
                                        ' BarHeight stays at or below zero and no radius bar is
                                        ' built for it.
                                        Case Is = WindowTypes.Rectangle
                                        Case Is = WindowTypes.HalfRound
                                            ' Half rounds solve only left-half locations. The
                                            ' center sits at the glass's middle X and RPO plus the
                                            ' radius center offset; the radius is the distance
                                            ' from that center to (BarXLoc, TempStartY relative to
                                            ' the window).
                                            If applylayoutProperties.BarXLoc(i) < ((oGlass.Width / 2) + oGlass.StartX - window.StartX - applylayoutProperties.BarThickness / 2) Then
                                                BarRadius = CSng(Sqrt((((oGlass.Width / 2) + oGlass.StartX - window.StartX - applylayoutProperties.BarXLoc(i)) ^ 2) + (((applylayoutProperties.TempStartY - window.StartY - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset) ^ 2))))
                                                ' StartX is where the circle crosses the DOStartY
                                                ' line on the far side of the center (center X plus
                                                ' the horizontal leg), and EndX is its mirror across
                                                ' the window width.
                                                StartX = CSng(((oGlass.Width / 2) + oGlass.StartX - window.StartX) + (Sqrt((BarRadius ^ 2) - ((applylayoutProperties.DOStartY - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset) ^ 2))))
                                                EndX = applylayoutProperties.WindowWidth - StartX
                                                EndY = applylayoutProperties.DOStartY
                                                StartY = applylayoutProperties.DOStartY
                                                ' Arc length beyond the chord at DOStartY: (pi -
                                                ' 2*asin(d/R))*R with d the distance from the center
                                                ' to that line. Example: R = 10, d = 0 gives 10*pi =
                                                ' 31.4; d = 5 gives asin(0.5) = pi/6, so (pi -
                                                ' pi/3)*10 = 20.9.
                                                BarHeight = CSng(((3.141592653589793 - (2 * Asin((applylayoutProperties.DOStartY - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset) / BarRadius))) * BarRadius))
                                                CenterX = (oGlass.Width / 2) + oGlass.StartX - window.StartX 'QI-23086
                                                CenterY = applylayoutProperties.RPO + aJoinery.Radius_Center_Point_Offset 'QI-16774
                                            End If
                                        Case Is = WindowTypes.QuadrantArch
                                            If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then
                                                ' Left-facing quadrants put the center at the window
                                                ' width minus RPO and offset; the radius reaches to
                                                ' (BarXLoc, TempStartY). The arc starts where the
                                                ' circle crosses the DOEndX line and ends where it
                                                ' crosses the DOStartY line.
                                                BarRadius = CSng(Sqrt((((applylayoutProperties.WindowWidth - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset - applylayoutProperties.BarXLoc(i)) ^ 2)) + ((applylayoutProperties.TempStartY - window.StartY - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset_Y) ^ 2)))
                                                StartX = applylayoutProperties.DOEndX
                                                StartY = CSng(applylayoutProperties.RPO + aJoinery.Radius_Center_Point_Offset_Y + Sqrt((BarRadius ^ 2) - ((applylayoutProperties.WindowWidth - applylayoutProperties.DOEndX - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset) ^ 2)))
                                                EndX = CSng(applylayoutProperties.WindowWidth - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset - Sqrt((BarRadius ^ 2) - ((applylayoutProperties.DOStartY - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset_Y) ^ 2)))
                                                EndY = applylayoutProperties.DOStartY
                                                CenterX = applylayoutProperties.WindowWidth - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset 'QI-23086
                                                CenterY = applylayoutProperties.RPO + aJoinery.Radius_Center_Point_Offset_Y 'QI-16774
                                            Else
                                                ' Right-facing quadrants mirror this: the center is
                                                ' at RPO plus offset, the arc starts on the DOStartY
                                                ' line and ends on the DOStartX line.
                                                BarRadius = CSng(Sqrt(((applylayoutProperties.BarXLoc(i) - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset) ^ 2) + ((applylayoutProperties.TempStartY - window.StartY - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset_Y) ^ 2)))
                                                StartX = CSng(applylayoutProperties.RPO + aJoinery.Radius_Center_Point_Offset + Sqrt((BarRadius ^ 2) - ((applylayoutProperties.DOStartY - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset_Y) ^ 2)))
                                                StartY = applylayoutProperties.DOStartY
                                                EndX = applylayoutProperties.DOStartX
                                                EndY = CSng(applylayoutProperties.RPO + aJoinery.Radius_Center_Point_Offset_Y + Sqrt((BarRadius ^ 2) - ((applylayoutProperties.DOStartX - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset) ^ 2)))
                                                CenterX = applylayoutProperties.RPO + aJoinery.Radius_Center_Point_Offset 'QI-23086
                                                CenterY = applylayoutProperties.RPO + aJoinery.Radius_Center_Point_Offset_Y 'QI-16774
                                            End If

                                            ' Arc length from the chord between the two end
                                            ' points: 2*R*asin(c/(2R)). Example: R = 10 and chord
                                            ' c = 10 gives 20*asin(0.5) = 20*pi/6 = 10.47.
                                            BarHeight = CSng(BarRadius * 2 * Asin(Sqrt((StartX - EndX) ^ 2 + (StartY - EndY) ^ 2) / 2 / BarRadius))

                                        Case Is = WindowTypes.SegmentArch
                                            If applylayoutProperties.NumDivs / 2 = CInt(applylayoutProperties.NumDivs / 2) Then
                                                NextSpokeOffset = ((UBound(applylayoutProperties.BarXLoc) / 2) - i)
                                            Else
                                                NextSpokeOffset = ((UBound(applylayoutProperties.BarXLoc) + 1) / 2) - i
                                            End If
                                            ' Segment arches solve only left-of-center locations
                                            ' that are radius positions within the count; the
                                            ' radius is the horizontal distance from the location
                                            ' to the glass center, so the circle is centered on
                                            ' the springline side.
                                            If applylayoutProperties.BarXLoc(i) < (oGlass.StartX + (oGlass.Width / 2) - applylayoutProperties.BarThickness / 2) Then
                                                'GP975
                                                If foundBar(i) = True And applylayoutProperties.RadCount <= applylayoutProperties.NumRadius Then
                                                    'GP 1800
                                                    BarRadius = ((oGlass.Width / 2) - (applylayoutProperties.BarXLoc(i) - (oGlass.StartX - window.StartX)))
                                                    ' The end points lie on a line offset from the
                                                    ' center by half a bar thickness less the center
                                                    ' offset; e.g. radius 10, thickness 1, no offset
                                                    ' gives StartX = center + sqrt(100 - 0.25), about
                                                    ' center + 9.99, and EndX mirrored.
                                                    StartX = CSng(oGlass.StartX - window.StartX + (oGlass.Width / 2) + Sqrt((BarRadius ^ 2) - ((applylayoutProperties.BarThickness / 2 - aJoinery.Radius_Center_Point_Offset) ^ 2)))
                                                    EndX = applylayoutProperties.WindowWidth - StartX
                                                    EndY = applylayoutProperties.TempSide + applylayoutProperties.BarThickness / 2
                                                    StartY = EndY

                                                    ' A full half circle (pi*R) is taken as the length;
                                                    ' both touch flags are cleared so the bar is clipped
                                                    ' to the springline bar, or built as a full circle
                                                    ' when none exists.
                                                    BarHeight = CSng(3.141592653589793 * BarRadius)
                                                    'GP966
                                                    CenterX = (oGlass.Width / 2) + (oGlass.StartX - window.StartX)
                                                    CenterY = applylayoutProperties.TempSide + aJoinery.Radius_Center_Point_Offset
                                                    bTotal = False
                                                    blLowerRect = False
                                                End If
                                            End If

                                        Case Is = WindowTypes.SegmentTrapezoidArch
                                            If foundBar(i) And applylayoutProperties.RadCount <= applylayoutProperties.NumRadius Then
                                                If Not applylayoutProperties.SpecifyUpperYLocs Is Nothing Then
                                                    ' Sorts the caller's SpecifyUpperYLocs array in
                                                    ' place, so the ascending order persists on the
                                                    ' properties object.
                                                    Array.Sort(applylayoutProperties.SpecifyUpperYLocs)

                                                    ' The first radius segment of the glass outline
                                                    ' supplies the reference center, converted to
                                                    ' window-relative coordinates; later segments are
                                                    ' ignored.
                                                    For Each aSeg In applylayoutProperties.Segments
                                                        If aSeg.SegmentType = SegmentTypes.Radius Then
                                                            RadiusCtrOffsetX = (CType(aSeg, RadiusSegment).CenterX - window.StartX)
                                                            RadiusCtrOffsetY = (CType(aSeg, RadiusSegment).CenterY - window.StartY)
                                                            Exit For

                                                        End If

                                                    Next
                                                    startOffset = i

                                                    dblTempX1 = 0
                                                    ' Scans from position (upper bound - i) toward the
                                                    ' end of the sorted list and takes the first
                                                    ' positive value. Example: sorted {0, 12, 18} with i
                                                    ' = 1 starts at position 1 and yields 12; with i = 2
                                                    ' it starts at position 0, skips the 0 and yields
                                                    ' 12.
                                                    Do Until dblTempX1 > 0
                                                        If applylayoutProperties.SpecifyUpperYLocs.Length > (UBound(applylayoutProperties.SpecifyUpperYLocs) - startOffset) AndAlso ((UBound(applylayoutProperties.SpecifyUpperYLocs) - startOffset) >= 0) Then
                                                            dblTempX1 = applylayoutProperties.SpecifyUpperYLocs((UBound(applylayoutProperties.SpecifyUpperYLocs) - startOffset))
                                                        End If
                                                        startOffset = startOffset - 1
                                                    Loop
                                                    ' Sets up the chord the bar must pass through, from
                                                    ' (rectEndX, rectYSide) to (rectEndY, rectStartY):
                                                    ' left-facing runs from the bar location at the
                                                    ' springline's far edge to the division's right edge
                                                    ' at the found Y; right-facing runs from the
                                                    ' division's left edge at the found Y to the bar
                                                    ' location at the springline.
                                                    If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then 'This side
                                                        rectStartY = dblTempX1
                                                        rectYSide = applylayoutProperties.SprLineBar.DrawStartY - window.StartY + (applylayoutProperties.BarThickness / 2)
                                                        rectEndY = applylayoutProperties.DivStartX + applylayoutProperties.DivWidth
                                                        rectEndX = applylayoutProperties.BarXLoc(i)
                                                    Else 'the other side
                                                        rectStartY = applylayoutProperties.SprLineBar.DrawStartY - window.StartY + (applylayoutProperties.BarThickness / 2)
                                                        rectYSide = dblTempX1
                                                        rectEndY = applylayoutProperties.BarXLoc(i)
                                                        rectEndX = applylayoutProperties.DivStartX
                                                    End If

                                                    ' Slope of that chord; its perpendicular bisector, y
                                                    ' = -(1/m)x + midY + midX/m, holds every center of a
                                                    ' circle through both chord ends.
                                                    dblAngle = (rectStartY - rectYSide) / (rectEndY - rectEndX)

                                                    ' The center Y is the lesser of the springline's Y
                                                    ' plus the joinery Y offset and the outline's radius
                                                    ' center Y.
                                                    If applylayoutProperties.SprLineBar.DrawStartY + aJoinery.Radius_Center_Point_Offset_Y < RadiusCtrOffsetY Then
                                                        CenterY = applylayoutProperties.SprLineBar.DrawStartY + aJoinery.Radius_Center_Point_Offset_Y
                                                    Else
                                                        CenterY = RadiusCtrOffsetY
                                                    End If
                                                    ' Solves the bisector for X at the chosen center Y:
                                                    ' x = (midY + midX/m - y)*m. Example: chord
                                                    ' (0,0)-(4,2), m = 0.5, midpoint (2,1), y = -3 gives
                                                    ' x = (1 + 4 + 3)*0.5 = 4; the center (4,-3) is 5
                                                    ' from both chord ends.
                                                    CenterX = (rectYSide + (rectStartY - rectYSide) / 2 + 1 / dblAngle * (rectEndX + (rectEndY - rectEndX) / 2) - CenterY) * dblAngle
                                                    ' If that center passes the outline's center X on
                                                    ' the facing side, X is clamped to it and Y is
                                                    ' solved back from the bisector instead.
                                                    If (applylayoutProperties.GlassFacing = FacingTypes.LeftFacing And CenterX < RadiusCtrOffsetX) Or (applylayoutProperties.GlassFacing = FacingTypes.RightFacing And CenterX > RadiusCtrOffsetX) Then
                                                        CenterX = RadiusCtrOffsetX
                                                        CenterY = -(1 / dblAngle) * CenterX + (rectYSide + (rectStartY - rectYSide) / 2) + 1 / dblAngle * (rectEndX + (rectEndY - rectEndX) / 2)
                                                    End If

                                                    ' The radius is the distance from the center to the
                                                    ' chord end at the bar location; BarHeight 1 only
                                                    ' marks the bar as buildable, since the builder
                                                    ' works out its real extent.
                                                    BarRadius = CSng(Sqrt(((CenterX - rectEndX) ^ 2) + ((CenterY - rectYSide) ^ 2)))
                                                    BarHeight = 1
                                                    'the radius is solved, now the start and end points

                                                    If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then 'this side
                                                        ' Left-facing: the end lies on the springline's far
                                                        ' edge at the smaller-X intersection, and the start
                                                        ' lies on the daylight opening's right edge at the Y
                                                        ' found on the circle; only blLowerRect is cleared,
                                                        ' so the mixed-touch builder is used.
                                                        EndX = CSng(CenterX - Sqrt((BarRadius ^ 2) - ((-CenterY + (applylayoutProperties.SprLineBar.DrawStartY - window.StartY + (applylayoutProperties.BarThickness / 2))) ^ 2)))
                                                        EndY = applylayoutProperties.SprLineBar.DrawStartY + (applylayoutProperties.BarThickness / 2) - window.StartY
                                                        StartX = oGlass.DOStartX + oGlass.DOWidth - window.StartX
                                                        StartY = CSng(Sqrt((BarRadius ^ 2) - ((CenterX - StartX) ^ 2)))
                                                        StartY = StartY + CenterY
                                                        blLowerRect = False
                                                    Else
                                                        ' Right-facing: the start lies on the springline's
                                                        ' far edge at the larger-X intersection, and the end
                                                        ' lies on the daylight opening's left edge; only
                                                        ' bTotal is cleared.
                                                        StartY = applylayoutProperties.SprLineBar.DrawStartY + (applylayoutProperties.BarThickness / 2) - window.StartY
                                                        StartX = CSng(CenterX + Sqrt((BarRadius ^ 2) - ((-CenterY + (applylayoutProperties.SprLineBar.DrawStartY - window.StartY + (applylayoutProperties.BarThickness / 2))) ^ 2)))
                                                        EndX = oGlass.DOStartX - window.StartX
                                                        EndY = CSng(CenterY + Sqrt((BarRadius ^ 2) - ((EndX - CenterX) ^ 2)))
                                                        bTotal = False
                                                    End If
                                                ElseIf applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then
                                                    'gp-967: grille bars that are not specified
                                                    NextSpokeOffset = UBound(applylayoutProperties.BarXLoc) + 1 - i
                                                    ' Locations without a specified height on a
                                                    ' left-facing trapezoid use a center at the window
                                                    ' width minus RPO and offset on the TempSide line;
                                                    ' the radius is the horizontal distance from that
                                                    ' center to the location, and the arc runs from the
                                                    ' division's right edge to the TempSide line.
                                                    BarRadius = applylayoutProperties.WindowWidth - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset - applylayoutProperties.BarXLoc(i)
                                                    StartX = applylayoutProperties.DivStartX + applylayoutProperties.DivWidth
                                                    StartY = CSng(applylayoutProperties.TempSide + Sqrt((BarRadius ^ 2) - ((applylayoutProperties.WindowWidth - applylayoutProperties.DOEndX - applylayoutProperties.RPO) ^ 2)))
                                                    EndX = applylayoutProperties.WindowWidth - applylayoutProperties.RPO - BarRadius - aJoinery.Radius_Center_Point_Offset
                                                    EndY = applylayoutProperties.TempSide + aJoinery.Radius_Center_Point_Offset_Y
                                                    CenterX = applylayoutProperties.WindowWidth - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset
                                                    blLowerRect = False
                                                    CenterY = applylayoutProperties.TempSide + aJoinery.Radius_Center_Point_Offset_Y
                                                    BarHeight = CSng(BarRadius * 2 * Asin(Sqrt((StartX - EndX) ^ 2 + (StartY - EndY) ^ 2) / 2 / BarRadius))
                                                Else
                                                    NextSpokeOffset = i + 1
                                                    ' The right-facing mirror: the center is at RPO plus
                                                    ' offset, the radius is the location minus that X,
                                                    ' and the arc runs from the TempSide line to the
                                                    ' DOStartX line.
                                                    BarRadius = applylayoutProperties.BarXLoc(i) - (applylayoutProperties.RPO + aJoinery.Radius_Center_Point_Offset)
                                                    StartX = applylayoutProperties.RPO + BarRadius + aJoinery.Radius_Center_Point_Offset
                                                    StartY = applylayoutProperties.TempSide + aJoinery.Radius_Center_Point_Offset_Y
                                                    EndX = applylayoutProperties.DOStartX + aJoinery.Radius_Center_Point_Offset
                                                    EndY = CSng(applylayoutProperties.TempSide + Sqrt((BarRadius ^ 2) - ((applylayoutProperties.DOStartX - applylayoutProperties.RPO) ^ 2)))
                                                    CenterX = applylayoutProperties.RPO + aJoinery.Radius_Center_Point_Offset
                                                    bTotal = False
                                                    CenterY = applylayoutProperties.TempSide + aJoinery.Radius_Center_Point_Offset_Y
                                                    BarHeight = CSng(BarRadius * 2 * Asin(Sqrt((StartX - EndX) ^ 2 + (StartY - EndY) ^ 2) / 2 / BarRadius))
                                                End If
                                                ' Without a lower rectangle both touch flags are
                                                ' forced True whatever the facing chose, so the
                                                ' plain radius bar builder is used.
                                                If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                                                    bTotal = True
                                                    blLowerRect = True
                                                End If
                                            End If

                                        ' Double and quarter arches: elliptical bars are used only
                                        ' for DoubleArchRight and DoubleArchPVC, only left of
                                        ' center, and only when the Radius Bar Type question
                                        ' exists and says "Elliptical".
                                        Case WindowTypes.DoubleArch, WindowTypes.QuarterArch, WindowTypes.DoubleArchRight, WindowTypes.DoubleArchPVC
                                            If foundBar(i) And applylayoutProperties.RadCount <= applylayoutProperties.NumRadius Then
                                                If applylayoutProperties.BarXLoc(i) < oGlass.Width / 2 + oGlass.StartX - window.StartX - applylayoutProperties.BarThickness / 2 Then
                                                    If Not IsNothing(oGlass.Questions("Radius Bar Type")) Then
                                                        If oGlass.Questions("Radius Bar Type").CurrentStringValue = "Elliptical" Then
                                                            Select Case applylayoutProperties.GlassShape
                                                                Case WindowTypes.DoubleArchRight, WindowTypes.DoubleArchPVC
                                                                    blnDoesContainEllipticalBar = True
                                                            End Select
                                                        End If
                                                    End If
                                                End If
                                                If blnDoesContainEllipticalBar Then
                                                    EllipseHeight = 0
                                                    EllipseWidth = 0
                                                    ' Default ellipse height splits the division height
                                                    ' into NumRadius + 1 steps and takes the steps
                                                    ' remaining for this count; e.g. DivHeight 30 and
                                                    ' NumRadius 2 give 20 for RadCount 1 and 10 for
                                                    ' RadCount 2. The width is twice the distance to the
                                                    ' window's middle, e.g. 2*(20 - 12) = 16.
                                                    EllipseHeight = applylayoutProperties.DivHeight / (applylayoutProperties.NumRadius + 1) * (applylayoutProperties.NumRadius - applylayoutProperties.RadCount + 1)
                                                    EllipseWidth = 2 * (applylayoutProperties.WindowWidth / 2 - applylayoutProperties.BarXLoc(i))
                                                    If Not IsNothing(applylayoutProperties.SprLineBar) Then
                                                        ' With a springline bar the height used is the span
                                                        ' from the springline's far edge to DivStartY +
                                                        ' DivHeight, which replaces the multiplier-based
                                                        ' value; without one it is the full division height.
                                                        EllipseTempHeight = applylayoutProperties.DivHeight * applylayoutProperties.EllipseMultiplier
                                                        If Not IsNothing(applylayoutProperties.SprLineBar) Then
                                                            EllipseTempHeight = applylayoutProperties.DivStartY + applylayoutProperties.DivHeight - (applylayoutProperties.SprLineBar.DrawStartY - window.StartY) - applylayoutProperties.BarThickness / 2
                                                        End If
                                                    Else
                                                        EllipseTempHeight = applylayoutProperties.DivHeight
                                                    End If
                                                    ' Equal division spaces the elliptical bars evenly,
                                                    ' after removing a solid hub's drop (radius less its
                                                    ' offset for a true-radius hub, or its height for an
                                                    ' elliptical hub, less HeightO) from the available
                                                    ' height.
                                                    If aJoinery.EyebrowRadiusDivisionType = RadiusDivisionType.EqualDivision Then
                                                        DropOffset = 0
                                                        If aJoinery.SolidhubSettings.SolidHubEqualDO AndAlso (applylayoutProperties.HubType = HubTypes.SolidHub Or applylayoutProperties.HubType = HubTypes.SplitHubWithSolidHub) Then
                                                            If aJoinery.SolidhubSettings.SolidHubType = SolidHubTypes.TrueRadius Then
                                                                DropOffset = aJoinery.SolidhubSettings.SolidHubRadius - aJoinery.SolidhubSettings.SolidHubOffsetFromDO
                                                            ElseIf aJoinery.SolidhubSettings.SolidHubType = SolidHubTypes.Elliptical Then
                                                                DropOffset = aJoinery.SolidhubSettings.SolidHubHeight
                                                            End If
                                                            DropOffset -= applylayoutProperties.HeightO
                                                            EllipseTempHeight -= DropOffset
                                                        End If
                                                        ' NumRadius is re-read from the Number Of Radius
                                                        ' Bars question and written back to the properties
                                                        ' object, so later indices and the count checks use
                                                        ' the question's value.
                                                        applylayoutProperties.NumRadius = CInt(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue)
                                                        ' Gap between bars: (height - N*thickness)/(N+1).
                                                        ' Example: height 34, N = 2, thickness 2 gives (34 -
                                                        ' 4)/3 = 10; the ellipse height is 10 + 0 + 1 = 11,
                                                        ' plus 12 for each further step, so RadCount 1 gets
                                                        ' 23 and RadCount 2 gets 11.
                                                        YRise = EllipseTempHeight - applylayoutProperties.NumRadius * applylayoutProperties.BarThickness
                                                        YRise = YRise / (applylayoutProperties.NumRadius + 1)
                                                        EllipseHeight = YRise + DropOffset + applylayoutProperties.BarThickness / 2
                                                        For j = 1 To applylayoutProperties.NumRadius - applylayoutProperties.RadCount
                                                            EllipseHeight += YRise + applylayoutProperties.BarThickness
                                                        Next
                                                    End If
                                                    ' Specified upper Y locations override the division
                                                    ' result: the height is this count's upper Y
                                                    ' (RadCount is 1-based here) minus the last lower Y
                                                    ' location and half a thickness, or minus the
                                                    ' springline bar's DrawStartY when there are no
                                                    ' lower Y locations.
                                                    If applylayoutProperties.SpecifyUpperYLocs IsNot Nothing AndAlso UBound(applylayoutProperties.SpecifyUpperYLocs) >= 0 Then
                                                        If applylayoutProperties.BarYLoc IsNot Nothing Then
                                                            applylayoutProperties.TempHeight = applylayoutProperties.SpecifyUpperYLocs(applylayoutProperties.RadCount - 1) - applylayoutProperties.BarYLoc(UBound(applylayoutProperties.BarYLoc)) - applylayoutProperties.BarThickness / 2
                                                        Else
                                                            applylayoutProperties.TempHeight = applylayoutProperties.SpecifyUpperYLocs(applylayoutProperties.RadCount - 1) - applylayoutProperties.SprLineBar.DrawStartY
                                                        End If
                                                        EllipseHeight = applylayoutProperties.TempHeight
                                                    ElseIf (applylayoutProperties.SpecifyYLocs IsNot Nothing AndAlso UBound(applylayoutProperties.SpecifyYLocs) >= 0) And IsNothing(applylayoutProperties.SprLineBar) Then
                                                        If applylayoutProperties.BarYLoc IsNot Nothing Then
                                                            applylayoutProperties.TempHeight = applylayoutProperties.BarYLoc(applylayoutProperties.NumRadius - applylayoutProperties.RadCount) - applylayoutProperties.DivStartY
                                                        End If
                                                        EllipseHeight = applylayoutProperties.TempHeight
                                                    End If
                                                    ' When the half-width equals the height exactly, the
                                                    ' height is scaled to 90 %, so the two semi-axes
                                                    ' never match; e.g. width 16 and height 8 becomes
                                                    ' 7.2.
                                                    If EllipseWidth / 2 = EllipseHeight Then
                                                        EllipseHeight = CSng(EllipseHeight * 0.9)
                                                    End If
                                                    ' NumRadius may have just been re-read from the
                                                    ' question, so the count is checked again before
                                                    ' drawing an elliptical bar.
                                                    If applylayoutProperties.RadCount > applylayoutProperties.NumRadius Then
                                                        blnDoesContainEllipticalBar = False
                                                    End If
                                                Else
                                                    bDrawBar = True
                                                    If applylayoutProperties.BarXLoc(i) < oGlass.Width / 2 + oGlass.StartX - window.StartX - applylayoutProperties.BarThickness / 2 Then
                                                        ' With a lower rectangle, one radius bar and more
                                                        ' than four divisions wide, drawing is cleared
                                                        ' except at one index: NumWide/2 - 2 for even widths
                                                        ' (8 gives index 2) or (NumWide - 3)/2 for odd
                                                        ' widths (7 gives index 2).
                                                        If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" AndAlso (applylayoutProperties.NumRadius = 1 And applylayoutProperties.NumWide > 4) Then
                                                            bDrawBar = False
                                                            If applylayoutProperties.NumWide / 2 = CInt(applylayoutProperties.NumWide / 2) Then
                                                                If i = applylayoutProperties.NumWide / 2 - 2 Then
                                                                    bDrawBar = True
                                                                End If
                                                            ElseIf i = (applylayoutProperties.NumWide - 3) / 2 Then
                                                                bDrawBar = True
                                                            End If
                                                        End If
                                                        If applylayoutProperties.RadCount <= applylayoutProperties.NumRadius Then
                                                            bDrawBar = True
                                                        End If
                                                        If bDrawBar Then
                                                            ' Specified upper Y locations: the chord is twice
                                                            ' the distance from the location to the window's
                                                            ' middle, and the sagitta (TempHeight) is this
                                                            ' count's upper Y minus the lower reference: the
                                                            ' last lower Y location, else the springline bar,
                                                            ' and DivStartY when there is no lower rectangle.
                                                            If applylayoutProperties.SpecifyUpperYLocs IsNot Nothing AndAlso UBound(applylayoutProperties.SpecifyUpperYLocs) >= 0 Then
                                                                RectangularBarLength = 2 * (applylayoutProperties.WindowWidth / 2 - applylayoutProperties.BarXLoc(i)) 'QI-23086
                                                                If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                                                    If Not (applylayoutProperties.BarYLoc Is Nothing) Then
                                                                        applylayoutProperties.TempHeight = applylayoutProperties.SpecifyUpperYLocs(applylayoutProperties.RadCount - 1) - applylayoutProperties.BarYLoc(UBound(applylayoutProperties.BarYLoc))
                                                                    Else
                                                                        applylayoutProperties.TempHeight = applylayoutProperties.SpecifyUpperYLocs(applylayoutProperties.RadCount - 1) - applylayoutProperties.SprLineBar.DrawStartY
                                                                    End If
                                                                Else
                                                                    applylayoutProperties.TempHeight = applylayoutProperties.SpecifyUpperYLocs(applylayoutProperties.RadCount - 1) - applylayoutProperties.DivStartY
                                                                End If

                                                            ElseIf Not (applylayoutProperties.BarYLoc Is Nothing) And oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                                                                ' Specified lower Y locations without a lower
                                                                ' rectangle: the sagitta is this count's Y location
                                                                ' minus DivStartY, read only when the list has an
                                                                ' entry for RadCount.
                                                                RectangularBarLength = 2 * (applylayoutProperties.WindowWidth / 2 - applylayoutProperties.BarXLoc(i)) 'QI-23086
                                                                If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                                                ElseIf UBound(applylayoutProperties.BarYLoc) >= (applylayoutProperties.RadCount - 1) Then
                                                                    applylayoutProperties.TempHeight = applylayoutProperties.BarYLoc(applylayoutProperties.RadCount - 1) - applylayoutProperties.DivStartY
                                                                    If Me.window.WindowType = WindowTypes.Rectangle Then
                                                                        ' On rectangle windows with a non-Normal extra
                                                                        ' option and no custom specify layout, the last
                                                                        ' location gains half a thickness of height.
                                                                        If Not ((InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Or aJoinery.AlwaysUseCustomSpecify) And Not (applylayoutProperties.SpecifyXLocs Is Nothing)) Then
                                                                            If Not oGlass.Questions("Additional Rectangle Options") Is Nothing Then
                                                                                If oGlass.Questions("Additional Rectangle Options").Visible = True Then
                                                                                    If oGlass.Questions("Additional Rectangle Options").CurrentStringValue <> "Normal" Then
                                                                                        If i = UBound(applylayoutProperties.BarXLoc) Then
                                                                                            applylayoutProperties.TempHeight += applylayoutProperties.BarThickness / 2
                                                                                        End If
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            ElseIf aJoinery.EyebrowRadiusDivisionType = RadiusDivisionType.EqualDivision Then
                                                                'GP1558 - a vertical bar through a lower rectangle division is drawn to match the eyebrow radius division
                                                                RectangularBarLength = 2 * (oGlass.Width / 2 + oGlass.StartX - window.StartX - applylayoutProperties.BarXLoc(i))
                                                                If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                                                    applylayoutProperties.TempHeight = window.StartY + applylayoutProperties.DivStartY + applylayoutProperties.DivHeight - applylayoutProperties.SprLineBar.DrawStartY - (applylayoutProperties.BarThickness / 2)
                                                                Else
                                                                    applylayoutProperties.TempHeight = applylayoutProperties.DivHeight
                                                                End If

                                                                If Me.window.WindowType = WindowTypes.Rectangle Then
                                                                    If Not oGlass.Questions("Additional Rectangle Options") Is Nothing Then
                                                                        If oGlass.Questions("Additional Rectangle Options").Visible = True Then
                                                                            If oGlass.Questions("Additional Rectangle Options").CurrentStringValue <> "Normal" Then
                                                                                ' Non-Normal rectangle options remove the joinery's
                                                                                ' outside radius drop, then a thickness allowance:
                                                                                ' half a thickness for the last location only when X
                                                                                ' locations are specified, a full thickness for
                                                                                ' elliptical division, otherwise half.
                                                                                applylayoutProperties.TempHeight -= aJoinery.RectangleAppliedasSunburst_OutSideRadiusDrop
                                                                                If i = UBound(applylayoutProperties.BarXLoc) Then
                                                                                    If Not applylayoutProperties.SpecifyXLocs Is Nothing Then
                                                                                        applylayoutProperties.TempHeight -= (applylayoutProperties.BarThickness / 2)
                                                                                    End If
                                                                                ElseIf aJoinery.DivisionType = BasePatternLibrary.DivisionType.Elliptical Then
                                                                                    applylayoutProperties.TempHeight -= applylayoutProperties.BarThickness
                                                                                Else
                                                                                    applylayoutProperties.TempHeight -= (applylayoutProperties.BarThickness / 2)
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If

                                                                DropOffset = 0
                                                                ' A solid hub's drop (radius less its offset for a
                                                                ' true-radius hub, otherwise its height, less
                                                                ' HeightO) is removed from the height when equal
                                                                ' division applies to solid hubs in general, or only
                                                                ' without a lower rectangle; the drop is added back
                                                                ' to the first step below.
                                                                If aJoinery.SolidhubSettings.SolidHubEqualDO = True Or (aJoinery.SolidhubSettings.SolidHubEqualDOwithNoLowerOnly = True And oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No") Then
                                                                    If applylayoutProperties.HubType = HubTypes.SolidHub Or applylayoutProperties.HubType = HubTypes.SplitHubWithSolidHub Then
                                                                        If aJoinery.SolidhubSettings.SolidHubType = SolidHubTypes.TrueRadius Then
                                                                            DropOffset = aJoinery.SolidhubSettings.SolidHubRadius - aJoinery.SolidhubSettings.SolidHubOffsetFromDO
                                                                        Else
                                                                            DropOffset = aJoinery.SolidhubSettings.SolidHubHeight
                                                                        End If
                                                                        DropOffset -= applylayoutProperties.HeightO
                                                                        applylayoutProperties.TempHeight -= DropOffset
                                                                    End If
                                                                End If

                                                                ' The count used for spacing is one less on
                                                                ' rectangle windows with a non-Normal extra option,
                                                                ' leaving room for the perimeter radius bar.
                                                                NumOfRadiusBars = CInt(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue)
                                                                If Me.window.WindowType = WindowTypes.Rectangle Then
                                                                    If Not oGlass.Questions("Additional Rectangle Options") Is Nothing Then
                                                                        If oGlass.Questions("Additional Rectangle Options").Visible = True Then
                                                                            If oGlass.Questions("Additional Rectangle Options").CurrentStringValue <> "Normal" Then
                                                                                NumOfRadiusBars -= 1
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If

                                                                ' When the count was reduced and this is the last
                                                                ' location, the step calculation is skipped and the
                                                                ' bar keeps the full remaining height, which makes
                                                                ' it the outermost bar.
                                                                If Not (NumOfRadiusBars <> oGlass.Questions("Number Of Radius Bars").CurrentFloatValue And i = UBound(applylayoutProperties.BarXLoc)) Then
                                                                    'GP822
                                                                    If aJoinery.DivisionType = BasePatternLibrary.DivisionType.Elliptical Then
                                                                        ' Elliptical division removes all bar thicknesses
                                                                        ' before splitting, standard does not. Example
                                                                        ' standard: height 30, 2 bars gives steps of 10, so
                                                                        ' RadCount 2 gets 10 + 10 = 20. Elliptical with
                                                                        ' thickness 1: (30 - 2)/3 = 9.33; RadCount 1 gets
                                                                        ' 9.33 + 0.5 = 9.83, RadCount 2 adds 10.33 for
                                                                        ' 20.17.
                                                                        YRise = applylayoutProperties.TempHeight - (NumOfRadiusBars * applylayoutProperties.BarThickness)
                                                                    Else
                                                                        YRise = applylayoutProperties.TempHeight
                                                                    End If
                                                                    YRise = YRise / (NumOfRadiusBars + 1)
                                                                    If aJoinery.DivisionType = BasePatternLibrary.DivisionType.Elliptical Then
                                                                        applylayoutProperties.TempHeight = YRise + DropOffset + applylayoutProperties.BarThickness / 2
                                                                    Else
                                                                        applylayoutProperties.TempHeight = YRise + DropOffset
                                                                    End If
                                                                    For j = 1 To (applylayoutProperties.RadCount - 1)
                                                                        applylayoutProperties.TempHeight = applylayoutProperties.TempHeight + YRise
                                                                        If aJoinery.DivisionType = BasePatternLibrary.DivisionType.Elliptical Then
                                                                            applylayoutProperties.TempHeight = applylayoutProperties.TempHeight + applylayoutProperties.BarThickness
                                                                        End If
                                                                    Next
                                                                End If
                                                            ElseIf aJoinery.EyebrowRadiusDivisionType = RadiusDivisionType.Standard Then
                                                                ' Standard eyebrow division widens the chord by a
                                                                ' full bar thickness (half on each side) compared
                                                                ' with the other chord formulas.
                                                                RectangularBarLength = 2 * (applylayoutProperties.WindowWidth / 2 - applylayoutProperties.BarXLoc(i) + applylayoutProperties.BarThickness / 2) 'QI-23086
                                                                If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                                                    applylayoutProperties.TempHeight = window.StartY + applylayoutProperties.DivStartY + applylayoutProperties.DivHeight - applylayoutProperties.SprLineBar.DrawStartY - (applylayoutProperties.BarThickness / 2)
                                                                Else
                                                                    applylayoutProperties.TempHeight = applylayoutProperties.DivHeight

                                                                End If

                                                                ' A single radius bar with an open hub and no lower
                                                                ' rectangle just scales the daylight opening height
                                                                ' by RadMultiplier.
                                                                If oGlass.Questions("Number Of Radius Bars").CurrentFloatValue = 1 And (applylayoutProperties.HubType = HubTypes.OpenHub Or applylayoutProperties.HubType = HubTypes.SmallOpenHub) And oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                                                                    applylayoutProperties.TempHeight = (applylayoutProperties.DOEndY - applylayoutProperties.DOStartY) * applylayoutProperties.RadMultiplier
                                                                Else

                                                                    ' Otherwise YRise is the whole height left after
                                                                    ' removing the bar thicknesses; it is divided in
                                                                    ' proportion to horizontal clear widths below, not
                                                                    ' into equal steps.
                                                                    applylayoutProperties.NumRadius = CInt(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue)
                                                                    YRise = applylayoutProperties.TempHeight - (applylayoutProperties.NumRadius * applylayoutProperties.BarThickness)
                                                                    MiddleBarNum = 0
                                                                    If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                                                        ' NumWide is recomputed and written back: the Number
                                                                        ' Wide answer (plus one unless the joinery counts
                                                                        ' "wide") with a lower rectangle, 2N + 1 for open
                                                                        ' hubs, otherwise 2(N + 1); e.g. N = 2 gives 5 or 6.
                                                                        If aJoinery.WideHighReference = BasePatternLibrary.WideHighReference.Wide Then
                                                                            applylayoutProperties.NumWide = CInt(oGlass.Questions("Number Wide").CurrentFloatValue)
                                                                        Else
                                                                            applylayoutProperties.NumWide = CInt(oGlass.Questions("Number Wide").CurrentFloatValue) + 1
                                                                        End If
                                                                    ElseIf applylayoutProperties.HubType = HubTypes.OpenHub Or applylayoutProperties.HubType = HubTypes.SmallOpenHub Then
                                                                        applylayoutProperties.NumWide = CSng(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue * 2) + 1
                                                                    Else
                                                                        applylayoutProperties.NumWide = CSng(((oGlass.Questions("Number Of Radius Bars").CurrentFloatValue) + 1) * 2)
                                                                    End If
                                                                    ' For one radius bar on a wide layout, the sum below
                                                                    ' covers only this index, and SpokeOffset is the
                                                                    ' clear width of the two gaps next to the center
                                                                    ' (half the center gap plus the next gap when
                                                                    ' NumWide is odd).
                                                                    If oGlass.Questions("Number Of Radius Bars").CurrentFloatValue = 1 And applylayoutProperties.NumWide > 4 Then
                                                                        MiddleBarNum = i
                                                                        If (applylayoutProperties.NumWide / 2) = CInt(applylayoutProperties.NumWide / 2) Then
                                                                            SpokeOffset = CSng(((applylayoutProperties.BarXLoc((applylayoutProperties.NumWide / 2) - 1) - applylayoutProperties.BarXLoc((applylayoutProperties.NumWide / 2) - 2)) - applylayoutProperties.BarThickness))
                                                                            SpokeOffset = CSng((SpokeOffset + applylayoutProperties.BarXLoc((applylayoutProperties.NumWide / 2) - 2) - applylayoutProperties.BarXLoc((applylayoutProperties.NumWide / 2) - 3)) - applylayoutProperties.BarThickness)
                                                                        Else
                                                                            SpokeOffset = CSng(((applylayoutProperties.BarXLoc((applylayoutProperties.NumWide - 1) / 2) - applylayoutProperties.BarXLoc(((applylayoutProperties.NumWide - 1) / 2) - 1)) - applylayoutProperties.BarThickness) / 2)
                                                                            SpokeOffset = CSng(SpokeOffset + ((applylayoutProperties.BarXLoc(((applylayoutProperties.NumWide - 1) / 2) - 1) - applylayoutProperties.BarXLoc(((applylayoutProperties.NumWide - 1) / 2) - 2)) - applylayoutProperties.BarThickness))
                                                                        End If
                                                                    Else
                                                                        ' Otherwise SpokeOffset is half of the daylight
                                                                        ' opening width left after the NumWide - 1 bar
                                                                        ' thicknesses.
                                                                        SpokeOffset = (applylayoutProperties.DOEndX - applylayoutProperties.DOStartX) - ((applylayoutProperties.NumWide - 1) * applylayoutProperties.BarThickness)

                                                                        SpokeOffset = SpokeOffset / 2

                                                                    End If
                                                                    applylayoutProperties.TempHeight = 0
                                                                    ' Accumulates YRise scaled by each clear gap's share
                                                                    ' of SpokeOffset, plus one thickness per later bar.
                                                                    ' Example: DOStartX 0, thickness 1, SpokeOffset 10,
                                                                    ' YRise 20, locations 4.5 and 9.5: index 0 gives
                                                                    ' (4.5 - 0.5)/10 = 0.4, so 8; index 1 gives (9.5 -
                                                                    ' 4.5 - 1)/10 = 0.4, so 8 + 8 + 1 = 17.
                                                                    For j = MiddleBarNum To i

                                                                        If j = 0 Then
                                                                            TempXLoc = (applylayoutProperties.BarXLoc(j) - (applylayoutProperties.BarThickness / 2) - applylayoutProperties.DOStartX) / SpokeOffset
                                                                        Else
                                                                            TempXLoc = (applylayoutProperties.BarXLoc(j) - applylayoutProperties.BarXLoc(j - 1) - applylayoutProperties.BarThickness) / SpokeOffset
                                                                        End If
                                                                        If j = MiddleBarNum Then
                                                                            applylayoutProperties.TempHeight = CSng(YRise * TempXLoc)
                                                                        Else
                                                                            applylayoutProperties.TempHeight = applylayoutProperties.TempHeight + CSng(YRise * TempXLoc) + applylayoutProperties.BarThickness
                                                                        End If

                                                                    Next

                                                                    ' The accumulated value is converted into a sagitta
                                                                    ' by subtracting it from the available height (from
                                                                    ' the springline's far edge with a lower rectangle,
                                                                    ' or the whole opening without).
                                                                    If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                                                        applylayoutProperties.TempHeight = window.StartY + applylayoutProperties.DOEndY - applylayoutProperties.SprLineBar.DrawStartY - (applylayoutProperties.BarThickness / 2) - applylayoutProperties.TempHeight
                                                                    Else
                                                                        applylayoutProperties.TempHeight = applylayoutProperties.DOEndY - applylayoutProperties.DOStartY - applylayoutProperties.TempHeight
                                                                    End If
                                                                End If
                                                            Else

                                                                ' Remaining division types derive the sagitta from a
                                                                ' reference circle of radius IRadius; a zero joinery
                                                                ' minimum rise is replaced by 3.
                                                                RectangularBarLength = 2 * (applylayoutProperties.WindowWidth / 2 - applylayoutProperties.BarXLoc(i)) 'QI-23086
                                                                MinEyebrowRadiusDrop = aJoinery.MinEyebrowRadiusRise
                                                                If MinEyebrowRadiusDrop = 0 Then
                                                                    'GP2014 sphere height
                                                                    MinEyebrowRadiusDrop = 3
                                                                End If
                                                                ' Builds a circle through the chord ends with the
                                                                ' center offset by IRadius less the span from
                                                                ' TempStartY to DOEndY, then takes its sagitta R -
                                                                ' sqrt(R^2 - (L/2)^2); e.g. L = 16 and R = 10 give
                                                                ' 10 - 6 = 4. Values below the minimum rise are
                                                                ' raised to it.
                                                                BarRadius = CSng(Sqrt(((RectangularBarLength / 2) ^ 2) + ((applylayoutProperties.IRadius - ((applylayoutProperties.DOEndY) - (applylayoutProperties.TempStartY - window.StartY))) ^ 2)))
                                                                applylayoutProperties.TempHeight = CSng(BarRadius - Sqrt((BarRadius ^ 2) - ((RectangularBarLength / 2) ^ 2)))

                                                                If applylayoutProperties.TempHeight < MinEyebrowRadiusDrop Then
                                                                    applylayoutProperties.TempHeight = MinEyebrowRadiusDrop
                                                                End If
                                                                numrads = 0
                                                                maxRadBarHeight = 0
                                                                ' Counts radius-ellipse bars already in the master
                                                                ' list and finds how far the largest reaches past
                                                                ' TempStartY (measured from the springline instead
                                                                ' when there is a lower rectangle).
                                                                For Each aGrilleBar In applylayoutProperties.oGBList
                                                                    If aGrilleBar.GrilleBarType = GrilleBarTypes.Top_Radius_Ellipse Then
                                                                        numrads += 1
                                                                        If maxRadBarHeight < aGrilleBar.CenterY + aGrilleBar.Radius - applylayoutProperties.TempStartY Then
                                                                            maxRadBarHeight = aGrilleBar.CenterY + aGrilleBar.Radius - applylayoutProperties.TempStartY
                                                                            If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                                                                'GI-0682 RA#447 ENG-4219
                                                                                maxRadBarHeight = maxRadBarHeight - applylayoutProperties.SprLineBar.DrawStartY + applylayoutProperties.TempStartY
                                                                            End If
                                                                        End If
                                                                    End If

                                                                Next
                                                                ' Remaining radius bars share the height beyond the
                                                                ' existing ones: remaining/(N - existing + 1) +
                                                                ' reach; e.g. remaining 30, N = 3, one existing bar
                                                                ' gives 30/3 + reach.
                                                                If numrads > 0 Then
                                                                    If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                                                        applylayoutProperties.TempHeight = oGlass.Height - applylayoutProperties.SprLineBar.DrawStartY - maxRadBarHeight - (applylayoutProperties.TempStartY - window.StartY)
                                                                    Else
                                                                        applylayoutProperties.TempHeight = oGlass.Height - maxRadBarHeight - (applylayoutProperties.TempStartY - window.StartY)
                                                                    End If
                                                                    applylayoutProperties.TempHeight = applylayoutProperties.TempHeight / (oGlass.Questions("Number Of Radius Bars").CurrentFloatValue - numrads + 1) + maxRadBarHeight
                                                                End If
                                                            End If
                                                        End If
                                                        If bDrawBar Then
                                                            ' Finds the smallest DOStartY among exterior and
                                                            ' interior grilles that are drawn and the spacer
                                                            ' glass when internal grilles are cut to length,
                                                            ' starting from 999 so any real value replaces it.
                                                            dHeightForPosInEyebrowDO = 999

                                                            'GP1087
                                                            If Not IsNothing(aJoinery.ExteriorGrilles.Glass) Then
                                                                If aJoinery.ExteriorGrilles.DrawGrilleBars Then
                                                                    If aJoinery.ExteriorGrilles.Glass.DOStartY < dHeightForPosInEyebrowDO Then
                                                                        dHeightForPosInEyebrowDO = aJoinery.ExteriorGrilles.Glass.DOStartY
                                                                    End If
                                                                End If
                                                            End If
                                                            If Not IsNothing(aJoinery.InteriorGrilles.Glass) Then
                                                                If aJoinery.InteriorGrilles.DrawGrilleBars Then
                                                                    If aJoinery.InteriorGrilles.Glass.DOStartY < dHeightForPosInEyebrowDO Then
                                                                        dHeightForPosInEyebrowDO = aJoinery.InteriorGrilles.Glass.DOStartY
                                                                    End If
                                                                End If
                                                            End If
                                                            If Not IsNothing(applylayoutProperties.oSpacerGlass) Then
                                                                If aJoinery.InternalGrilles.DrawToCutLength Then
                                                                    If applylayoutProperties.oSpacerGlass.DOStartY < dHeightForPosInEyebrowDO Then
                                                                        dHeightForPosInEyebrowDO = applylayoutProperties.oSpacerGlass.DOStartY
                                                                    End If
                                                                End If
                                                            End If

                                                            ' If none of those set a value, the division start
                                                            ' is used directly; otherwise the found value is
                                                            ' turned into an offset from DivStartY in window
                                                            ' terms.
                                                            If applylayoutProperties.DivStartY < dHeightForPosInEyebrowDO And dHeightForPosInEyebrowDO = 999 Then
                                                                dHeightForPosInEyebrowDO = applylayoutProperties.DivStartY
                                                            Else
                                                                dHeightForPosInEyebrowDO = dHeightForPosInEyebrowDO - applylayoutProperties.DivStartY
                                                                dHeightForPosInEyebrowDO = dHeightForPosInEyebrowDO - window.StartY
                                                            End If

                                                            'GP890
                                                            If applylayoutProperties.TempHeight - dHeightForPosInEyebrowDO > RectangularBarLength / 2 And oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                                                                applylayoutProperties.TempHeight = RectangularBarLength / 2
                                                                applylayoutProperties.TempHeight = applylayoutProperties.TempHeight + dHeightForPosInEyebrowDO
                                                            ElseIf applylayoutProperties.TempHeight - Grilleapp.BarThickness / 2 > RectangularBarLength / 2 And oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                                                applylayoutProperties.TempHeight = RectangularBarLength / 2 + Grilleapp.BarThickness / 2
                                                            End If

                                                            ' Radius from chord L and sagitta h: R = (L^2 +
                                                            ' 4h^2)/(8h). Example: L = 16, h = 4 gives (256 +
                                                            ' 64)/32 = 10; h = 8 gives 8, an exact half circle.
                                                            BarRadius = CSng(((RectangularBarLength) ^ 2 + ((4 * (applylayoutProperties.TempHeight) ^ 2))) / (8 * applylayoutProperties.TempHeight))

                                                            If aJoinery.EyebrowRadiusDivisionType = RadiusDivisionType.Standard Then
                                                                ' Standard eyebrow division centers the bar's radius
                                                                ' by removing half a bar thickness.
                                                                BarRadius = BarRadius - (applylayoutProperties.BarThickness / 2)
                                                            End If

                                                            If Me.window.WindowType = WindowTypes.Rectangle Then
                                                                If Not ((InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Or aJoinery.AlwaysUseCustomSpecify) And Not (applylayoutProperties.SpecifyXLocs Is Nothing)) Then
                                                                    If oGlass.Questions("Additional Rectangle Options") IsNot Nothing Then
                                                                        If oGlass.Questions("Additional Rectangle Options").Visible = True Then
                                                                            If oGlass.Questions("Additional Rectangle Options").CurrentStringValue <> "Normal" Then
                                                                                ' The last location of a non-Normal rectangle option
                                                                                ' without custom specify loses another half
                                                                                ' thickness of radius, and its sagitta is capped at
                                                                                ' half the chord.
                                                                                If i = UBound(applylayoutProperties.BarXLoc) Then

                                                                                    BarRadius = BarRadius - (applylayoutProperties.BarThickness / 2)

                                                                                    If RectangularBarLength / 2 <= applylayoutProperties.TempHeight Then
                                                                                        applylayoutProperties.TempHeight = RectangularBarLength / 2
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                            If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                                                ' With a lower rectangle YA is the distance from the
                                                                ' center to the chord (R - h). The end points lie on
                                                                ' the line half a thickness past the chord, at the
                                                                ' window's middle plus or minus sqrt(R^2 - (YA +
                                                                ' t/2)^2). Example: R = 10, h = 4, t = 0 gives YA =
                                                                ' 6, half-width 8 and length (pi - 2*asin(0.6))*10 =
                                                                ' 18.55. Both touch flags cleared, so the bar is
                                                                ' clipped to the springline bar.
                                                                applylayoutProperties.YA = BarRadius - applylayoutProperties.TempHeight
                                                                StartX = CSng((applylayoutProperties.WindowWidth) / 2 + Sqrt((BarRadius ^ 2) - ((applylayoutProperties.YA + (applylayoutProperties.BarThickness / 2)) ^ 2)))
                                                                EndX = applylayoutProperties.WindowWidth - StartX
                                                                EndY = applylayoutProperties.TempSide + (applylayoutProperties.BarThickness / 2)
                                                                StartY = EndY
                                                                BarHeight = CSng(((3.141592653589793 - (2 * Asin((applylayoutProperties.YA + (applylayoutProperties.BarThickness / 2)) / BarRadius))) * BarRadius))
                                                                CenterX = (applylayoutProperties.WindowWidth / 2) 'QI-23086
                                                                CenterY = applylayoutProperties.TempSide - applylayoutProperties.YA 'QI-16774
                                                                bTotal = False
                                                                blLowerRect = False

                                                            Else
                                                                'GP790
                                                                applylayoutProperties.YA = BarRadius - applylayoutProperties.TempHeight - applylayoutProperties.TempStartY + applylayoutProperties.DOStartY
                                                                applylayoutProperties.YA += window.StartY
                                                                If applylayoutProperties.YA < 0 Then applylayoutProperties.YA = 0
                                                                StartX = CSng(oGlass.Width / 2 + oGlass.StartX - window.StartX + Sqrt((BarRadius ^ 2) - ((applylayoutProperties.YA) ^ 2)))
                                                                EndX = applylayoutProperties.WindowWidth - StartX
                                                                EndY = applylayoutProperties.DOStartY
                                                                StartY = applylayoutProperties.DOStartY
                                                                BarHeight = CSng(((3.141592653589793 - (2 * Asin(applylayoutProperties.YA / BarRadius))) * BarRadius))
                                                                CenterX = (oGlass.Width / 2) + oGlass.StartX - window.StartX
                                                                CenterY = applylayoutProperties.DOStartY - applylayoutProperties.YA
                                                                bTotal = True
                                                                blLowerRect = True
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            ' Small open hubs override the geometry for locations
                                            ' that match one of the hub's X positions within
                                            ' 0.0078125 and sit left of center, using the same
                                            ' center and radius rule as half rounds.
                                            If applylayoutProperties.HubType = HubTypes.SmallOpenHub Then
                                                XLocationArray = GetSmallOpenHubXLocs(aJoinery, oGlass)
                                                If Not XLocationArray Is Nothing Then
                                                    For Each BarXLocation In XLocationArray
                                                        If Math.Abs(BarXLocation - applylayoutProperties.BarXLoc(i)) < 0.0078125 AndAlso applylayoutProperties.BarXLoc(i) < ((oGlass.Width / 2) + oGlass.StartX - window.StartX - applylayoutProperties.BarThickness / 2) Then
                                                            'GP966
                                                            BarRadius = CSng(Sqrt((((oGlass.Width / 2) + oGlass.StartX - window.StartX - applylayoutProperties.BarXLoc(i)) ^ 2) + (((applylayoutProperties.TempStartY - window.StartY - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset) ^ 2))))
                                                            StartX = CSng(((oGlass.Width / 2) + oGlass.StartX - window.StartX) + (Sqrt((BarRadius ^ 2) - ((applylayoutProperties.DOStartY - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset) ^ 2))))
                                                            EndX = applylayoutProperties.WindowWidth - StartX
                                                            EndY = applylayoutProperties.DOStartY
                                                            StartY = applylayoutProperties.DOStartY
                                                            BarHeight = CSng(((3.141592653589793 - (2 * Asin((applylayoutProperties.DOStartY - applylayoutProperties.RPO - aJoinery.Radius_Center_Point_Offset) / BarRadius))) * BarRadius))
                                                            CenterX = (oGlass.Width / 2) + oGlass.StartX - window.StartX 'QI-23086
                                                            CenterY = applylayoutProperties.RPO + aJoinery.Radius_Center_Point_Offset 'QI-16774
                                                        End If
                                                    Next
                                                End If
                                            End If

                                        ' Rectangle-arch, eyebrow, quadrant-ellipse and
                                        ' trapezoid-eyebrow glass: the elliptical flag depends
                                        ' only on the Radius Bar Type question here, though only
                                        ' the quadrant ellipse and trapezoid eyebrow get
                                        ' elliptical geometry below.
                                        Case WindowTypes.SegmentRectangleArch, WindowTypes.EyebrowArch, WindowTypes.QuadrantEllipse, WindowTypes.SegmentTrapezoidEyebrowArch
                                            If foundBar(i) And applylayoutProperties.RadCount <= applylayoutProperties.NumRadius Then
                                                If Not IsNothing(oGlass.Questions("Radius Bar Type")) Then
                                                    If oGlass.Questions("Radius Bar Type").CurrentStringValue = "Elliptical" Then
                                                        blnDoesContainEllipticalBar = True
                                                    End If
                                                End If

                                                bTotal = True
                                                blLowerRect = True
                                                ' With a springline bar the bar starts on the
                                                ' springline line; left-facing clears blLowerRect
                                                ' and right-facing clears bTotal, so one end is
                                                ' clipped to the springline bar. Without one it
                                                ' starts at DivStartY with both ends touching.
                                                If Not (applylayoutProperties.SprLineBar Is Nothing) Then
                                                    StartY = applylayoutProperties.SprLineBar.DrawStartY - window.StartY
                                                    If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then
                                                        blLowerRect = False
                                                    ElseIf applylayoutProperties.GlassFacing = FacingTypes.RightFacing Then
                                                        bTotal = False
                                                    End If
                                                Else
                                                    StartY = applylayoutProperties.DivStartY
                                                End If

                                                lyLocArray = Nothing
                                                ' Rectangle arches prefer non-empty upper Y
                                                ' locations, then the lower ones only without a
                                                ' lower rectangle; other shapes use the specified Y
                                                ' locations. The chosen array is sorted in place, so
                                                ' the caller's array is reordered too.
                                                If applylayoutProperties.GlassShape = WindowTypes.SegmentRectangleArch Then
                                                    If applylayoutProperties.SpecifyUpperYLocs IsNot Nothing AndAlso applylayoutProperties.SpecifyUpperYLocs.Length > 0 Then
                                                        lyLocArray = applylayoutProperties.SpecifyUpperYLocs
                                                    ElseIf applylayoutProperties.SpecifyYLocs IsNot Nothing AndAlso oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                                                        lyLocArray = applylayoutProperties.SpecifyYLocs
                                                    End If
                                                Else
                                                    lyLocArray = applylayoutProperties.SpecifyYLocs
                                                End If
                                                If lyLocArray IsNot Nothing Then
                                                    Array.Sort(lyLocArray)
                                                End If

                                                If blnDoesContainEllipticalBar Then
                                                    Select Case applylayoutProperties.GlassShape
                                                        Case WindowTypes.QuadrantEllipse, WindowTypes.SegmentTrapezoidEyebrowArch
                                                            ' For the quadrant ellipse the local name is pointed
                                                            ' at BarYLoc itself, so the loop below writes
                                                            ' computed positions into BarYLoc and takes its
                                                            ' length from it.
                                                            ReDim tempBarYLoc(applylayoutProperties.NumRadius - 1)
                                                            If applylayoutProperties.GlassShape = WindowTypes.QuadrantEllipse Then
                                                                tempBarYLoc = applylayoutProperties.BarYLoc
                                                            End If

                                                            ' The base line and height come from the
                                                            ' springline's far edge with a lower rectangle (the
                                                            ' start moves half a thickness too), or from the
                                                            ' whole division without.
                                                            If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                                                If Not IsNothing(applylayoutProperties.SprLineBar) Then
                                                                    StartY = StartY + (applylayoutProperties.BarThickness / 2)
                                                                    applylayoutProperties.TempHeight = window.StartY + applylayoutProperties.DivStartY + applylayoutProperties.DivHeight - applylayoutProperties.SprLineBar.DrawStartY - (applylayoutProperties.BarThickness / 2)
                                                                    rectXSide = applylayoutProperties.SprLineBar.DrawStartY - window.StartY
                                                                End If

                                                            Else
                                                                applylayoutProperties.TempHeight = applylayoutProperties.DivHeight
                                                                rectXSide = applylayoutProperties.DivStartY

                                                            End If
                                                            ' A solid hub's drop shortens the height and moves
                                                            ' the base line by the same amount, so the first bar
                                                            ' sits beyond the hub.
                                                            DropOffset = 0
                                                            If aJoinery.SolidhubSettings.SolidHubEqualDO = True Or (aJoinery.SolidhubSettings.SolidHubEqualDOwithNoLowerOnly = True And oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No") Then
                                                                If applylayoutProperties.HubType = HubTypes.SolidHub Or applylayoutProperties.HubType = HubTypes.SplitHubWithSolidHub Then
                                                                    If aJoinery.SolidhubSettings.SolidHubType = SolidHubTypes.TrueRadius Then
                                                                        DropOffset = aJoinery.SolidhubSettings.SolidHubRadius - aJoinery.SolidhubSettings.SolidHubOffsetFromDO
                                                                    Else
                                                                        DropOffset = aJoinery.SolidhubSettings.SolidHubHeight
                                                                    End If
                                                                    DropOffset -= applylayoutProperties.HeightO
                                                                    applylayoutProperties.TempHeight -= DropOffset
                                                                    rectXSide += DropOffset

                                                                End If
                                                            End If
                                                            applylayoutProperties.NumRadius = CInt(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue)

                                                            YRise = applylayoutProperties.TempHeight - (applylayoutProperties.NumRadius * applylayoutProperties.BarThickness)
                                                            YRise = YRise / (applylayoutProperties.NumRadius + 1)
                                                            ' Equal positions: the first is base + gap + t/2
                                                            ' (another t/2 with a springline bar), then each
                                                            ' adds gap + t. Example: base 0, height 34, two
                                                            ' bars, t = 2 gives gap 10 and positions 11 and 23.
                                                            tempBarYLoc(0) = rectXSide + YRise + (applylayoutProperties.BarThickness / 2)
                                                            If Not IsNothing(applylayoutProperties.SprLineBar) Then tempBarYLoc(0) += applylayoutProperties.BarThickness / 2
                                                            For j = 1 To UBound(tempBarYLoc)

                                                                tempBarYLoc(j) = tempBarYLoc(j - 1) + YRise + applylayoutProperties.BarThickness
                                                            Next
                                                            ' Left-facing bars pair index i with the mirrored Y
                                                            ' position and measure width to the division's right
                                                            ' edge; right-facing use position i and measure from
                                                            ' the division's left edge. Heights are taken
                                                            ' relative to StartY.
                                                            If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then

                                                                EllipseWidth = (applylayoutProperties.DivStartX + applylayoutProperties.DivWidth) - applylayoutProperties.BarXLoc(i)
                                                                EllipseHeight = tempBarYLoc(UBound(tempBarYLoc) - i) - StartY
                                                            Else
                                                                EllipseWidth = applylayoutProperties.BarXLoc(i) - applylayoutProperties.DivStartX
                                                                EllipseHeight = tempBarYLoc(i) - StartY
                                                            End If
                                                    End Select
                                                ElseIf lyLocArray IsNot Nothing Then
                                                    ' Missing specified Y locations fall back to
                                                    ' BarYLoc, and sorting then reorders BarYLoc through
                                                    ' the shared reference.
                                                    If applylayoutProperties.SpecifyYLocs Is Nothing Then
                                                        applylayoutProperties.SpecifyYLocs = applylayoutProperties.BarYLoc
                                                    End If

                                                    Array.Sort(applylayoutProperties.SpecifyYLocs)
                                                    ' The outline's radius segment supplies the
                                                    ' reference center; for left-facing quadrant
                                                    ' ellipses the loop does not stop early, so the last
                                                    ' radius segment wins.
                                                    For Each aSeg In applylayoutProperties.Segments
                                                        If aSeg.SegmentType = SegmentTypes.Radius Then
                                                            SegCenterX = (CType(aSeg, RadiusSegment).CenterX - window.StartX)
                                                            SegCenterY = (CType(aSeg, RadiusSegment).CenterY - window.StartY)
                                                            If Not (applylayoutProperties.GlassShape = WindowTypes.QuadrantEllipse And applylayoutProperties.GlassFacing = FacingTypes.LeftFacing) Then
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next
                                                    ' Same search as for trapezoid arches: the first
                                                    ' positive value from position (upper bound - i)
                                                    ' toward the end of the sorted list.
                                                    startOffset = i
                                                    dblTempX1 = 0
                                                    Do Until dblTempX1 > 0

                                                        If lyLocArray.Length > (UBound(lyLocArray) - startOffset) AndAlso (UBound(lyLocArray) - startOffset) >= 0 Then
                                                            dblTempX1 = lyLocArray((UBound(lyLocArray) - startOffset))

                                                        End If
                                                        startOffset = startOffset - 1
                                                    Loop

                                                    ' Chord from (rectEndX, rectYSide) to (rectEndY,
                                                    ' rectStartY), with StartY standing in for the
                                                    ' springline line; the facing decides which end is
                                                    ' the bar location.
                                                    If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then 'This side
                                                        rectStartY = dblTempX1
                                                        rectYSide = StartY
                                                        rectEndY = applylayoutProperties.DivStartX + applylayoutProperties.DivWidth
                                                        rectEndX = applylayoutProperties.BarXLoc(i)
                                                    Else 'the other side
                                                        rectStartY = StartY
                                                        rectYSide = dblTempX1
                                                        rectEndY = applylayoutProperties.BarXLoc(i)
                                                        rectEndX = applylayoutProperties.DivStartX
                                                    End If

                                                    dblAngle = (rectStartY - rectYSide) / (rectEndY - rectEndX)

                                                    ' The center first keeps the outline center's X and
                                                    ' takes Y from the perpendicular bisector; if that Y
                                                    ' is positive, the outline's Y is used instead and X
                                                    ' is solved from the bisector.
                                                    CenterX = SegCenterX
                                                    CenterY = -(1 / dblAngle) * CenterX + (rectYSide + (rectStartY - rectYSide) / 2) + 1 / dblAngle * (rectEndX + (rectEndY - rectEndX) / 2)
                                                    If CenterY > 0 Then
                                                        CenterY = SegCenterY
                                                        CenterX = (rectYSide + (rectStartY - rectYSide) / 2 + 1 / dblAngle * (rectEndX + (rectEndY - rectEndX) / 2) - CenterY) / (1 / dblAngle)
                                                    End If
                                                    BarRadius = CSng(Sqrt(((CenterX - rectEndX) ^ 2) + ((CenterY - rectYSide) ^ 2)))
                                                ElseIf applylayoutProperties.HubType = HubTypes.SmallOpenHub Then
                                                    ' Small open hubs use the joinery hub radius as is,
                                                    ' with the center at the joinery offsets from the
                                                    ' window edge on the facing side.
                                                    BarRadius = aJoinery.SmallOpenHubSettings.HubRadius
                                                    If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then
                                                        CenterX = applylayoutProperties.WindowWidth - aJoinery.Radius_Center_Point_Offset
                                                    Else
                                                        CenterX = aJoinery.Radius_Center_Point_Offset
                                                    End If
                                                    CenterY = aJoinery.Radius_Center_Point_Offset_Y
                                                ElseIf aJoinery.EyebrowRadiusDivisionType = RadiusDivisionType.EqualDivision Then
                                                    ' Equal division builds evenly spaced Y positions in
                                                    ' the same way as the elliptical case, measured from
                                                    ' the springline line or the division start and
                                                    ' moved past any solid hub drop.
                                                    If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                                        applylayoutProperties.TempHeight = window.StartY + applylayoutProperties.DivStartY + applylayoutProperties.DivHeight - applylayoutProperties.SprLineBar.DrawStartY - (applylayoutProperties.BarThickness / 2)
                                                        baseYLoc = applylayoutProperties.SprLineBar.DrawStartY - window.StartY
                                                    Else
                                                        applylayoutProperties.TempHeight = applylayoutProperties.DivHeight
                                                        baseYLoc = applylayoutProperties.DivStartY
                                                    End If
                                                    DropOffset = 0
                                                    If aJoinery.SolidhubSettings.SolidHubEqualDO = True Or (aJoinery.SolidhubSettings.SolidHubEqualDOwithNoLowerOnly = True And oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No") Then
                                                        If applylayoutProperties.HubType = HubTypes.SolidHub Or applylayoutProperties.HubType = HubTypes.SplitHubWithSolidHub Then
                                                            If aJoinery.SolidhubSettings.SolidHubType = SolidHubTypes.TrueRadius Then
                                                                DropOffset = aJoinery.SolidhubSettings.SolidHubRadius - aJoinery.SolidhubSettings.SolidHubOffsetFromDO
                                                            Else
                                                                DropOffset = aJoinery.SolidhubSettings.SolidHubHeight
                                                            End If
                                                            DropOffset -= applylayoutProperties.HeightO
                                                            applylayoutProperties.TempHeight -= DropOffset
                                                            baseYLoc += DropOffset
                                                        End If
                                                    End If
                                                    applylayoutProperties.NumRadius = CInt(oGlass.Questions("Number Of Radius Bars").CurrentFloatValue)
                                                    YRise = applylayoutProperties.TempHeight - (applylayoutProperties.NumRadius * applylayoutProperties.BarThickness)
                                                    YRise = YRise / (applylayoutProperties.NumRadius + 1)
                                                    ReDim tempYLocs(applylayoutProperties.NumRadius - 1)
                                                    tempYLocs(0) = baseYLoc + YRise + (applylayoutProperties.BarThickness / 2)
                                                    If Not IsNothing(applylayoutProperties.SprLineBar) Then tempYLocs(0) += applylayoutProperties.BarThickness / 2
                                                    For j = 1 To UBound(tempYLocs)
                                                        tempYLocs(j) = tempYLocs(j - 1) + YRise + applylayoutProperties.BarThickness
                                                    Next
                                                    ' Hub center from the outline's radius segment; for
                                                    ' left-facing trapezoid eyebrows and quadrant
                                                    ' ellipses the last radius segment wins.
                                                    For Each aSeg In applylayoutProperties.Segments
                                                        If aSeg.SegmentType = SegmentTypes.Radius Then
                                                            HubCenterX = (CType(aSeg, RadiusSegment).CenterX - window.StartX)
                                                            HubCenterY = (CType(aSeg, RadiusSegment).CenterY - window.StartY)
                                                            If Not ((applylayoutProperties.GlassShape = WindowTypes.SegmentTrapezoidEyebrowArch Or applylayoutProperties.GlassShape = WindowTypes.QuadrantEllipse) And applylayoutProperties.GlassFacing = FacingTypes.LeftFacing) Then
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next
                                                    ' Position NumRadius - RadCount picks from the far
                                                    ' end, so RadCount 1 uses the last (largest) Y
                                                    ' position.
                                                    If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then
                                                        rectStartY = tempYLocs(applylayoutProperties.NumRadius - applylayoutProperties.RadCount)
                                                        rectYSide = StartY
                                                        rectEndY = applylayoutProperties.DivStartX + applylayoutProperties.DivWidth
                                                        rectEndX = applylayoutProperties.BarXLoc(i)
                                                    Else
                                                        rectStartY = StartY
                                                        rectYSide = tempYLocs(applylayoutProperties.NumRadius - applylayoutProperties.RadCount)
                                                        rectEndY = applylayoutProperties.BarXLoc(i)
                                                        rectEndX = applylayoutProperties.DivStartX
                                                    End If
                                                    dblAngle = (rectStartY - rectYSide) / (rectEndY - rectEndX)
                                                    CenterX = HubCenterX
                                                    CenterY = -(1 / dblAngle) * CenterX + (rectYSide + (rectStartY - rectYSide) / 2) + 1 / dblAngle * (rectEndX + (rectEndY - rectEndX) / 2)
                                                    ' A bisector point beyond StartY is replaced by the
                                                    ' hub center's Y, capped at DivStartY, with X solved
                                                    ' from the bisector.
                                                    If CenterY > StartY Then
                                                        CenterY = HubCenterY
                                                        If CenterY > applylayoutProperties.DivStartY Then
                                                            CenterY = applylayoutProperties.DivStartY
                                                        End If
                                                        CenterX = (rectYSide + (rectStartY - rectYSide) / 2 + 1 / dblAngle * (rectEndX + (rectEndY - rectEndX) / 2) - CenterY) / (1 / dblAngle)
                                                    End If
                                                    BarRadius = CSng(Sqrt(((CenterX - rectEndX) ^ 2) + ((CenterY - rectYSide) ^ 2)))
                                                Else
                                                    ' Default case: the bar starts at its X location and
                                                    ' the center is the outline's, moved inward by the
                                                    ' joinery X offset (toward smaller X for
                                                    ' left-facing) and by the Y offset.
                                                    StartX = applylayoutProperties.BarXLoc(i)
                                                    For Each aSeg In applylayoutProperties.Segments
                                                        If aSeg.SegmentType = SegmentTypes.Radius Then
                                                            oRSeg = CType(aSeg, RadiusSegment)
                                                            CenterX = oRSeg.CenterX - window.StartX
                                                            CenterY = oRSeg.CenterY - window.StartY
                                                            If Not (applylayoutProperties.GlassShape = WindowTypes.QuadrantEllipse And applylayoutProperties.GlassFacing = FacingTypes.LeftFacing) Then
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next
                                                    If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then
                                                        CenterX -= aJoinery.Radius_Center_Point_Offset
                                                    Else
                                                        CenterX += aJoinery.Radius_Center_Point_Offset
                                                    End If
                                                    CenterY += aJoinery.Radius_Center_Point_Offset_Y
                                                    BarRadius = CSng(Sqrt(((StartX - CenterX) ^ 2) + ((StartY - CenterY) ^ 2)))
                                                    ' If the start lies before the center in Y, the
                                                    ' center moves by sqrt(R^2 - dx^2), which lands it
                                                    ' on StartY, and the radius becomes the horizontal
                                                    ' distance. Example: center (10, 8), start (4, 5): R
                                                    ' = 6.71, the center moves to (10, 5) and R becomes
                                                    ' 6.
                                                    If StartY < CenterY Then
                                                        CenterY -= CSng(Sqrt((BarRadius ^ 2) - ((StartX - CenterX) ^ 2)))
                                                        BarRadius = CSng(Sqrt(((StartX - CenterX) ^ 2) + ((StartY - CenterY) ^ 2)))
                                                    End If
                                                End If

                                                BarHeight = 1
                                                If Not blnDoesContainEllipticalBar Then
                                                    ' EndX has to be computed before StartY is
                                                    ' overwritten: it is the smaller-X crossing on the
                                                    ' current StartY line, after which the start moves
                                                    ' to the daylight opening's right edge with its Y
                                                    ' taken from the circle.
                                                    If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then 'this side
                                                        EndX = CSng(CenterX - Sqrt((BarRadius ^ 2) - ((-CenterY + StartY) ^ 2)))
                                                        If Not applylayoutProperties.SprLineBar Is Nothing Then
                                                            EndY = applylayoutProperties.SprLineBar.DrawStartY - window.StartY
                                                        Else
                                                            EndY = oGlass.DOStartY - window.StartY
                                                        End If
                                                        StartX = oGlass.DOStartX + oGlass.DOWidth - window.StartX
                                                        StartY = CSng(Sqrt((BarRadius ^ 2) - ((CenterX - StartX) ^ 2)))
                                                        StartY = StartY + CenterY
                                                    Else 'other side
                                                        ' Right-facing bars start on the DOStartY line when
                                                        ' no springline bar exists, reach the larger-X
                                                        ' crossing there, and end on the daylight opening's
                                                        ' left edge with Y taken from the circle.
                                                        If applylayoutProperties.SprLineBar Is Nothing Then
                                                            StartY = oGlass.DOStartY - window.StartY
                                                        End If
                                                        StartX = CSng(CenterX + Sqrt((BarRadius ^ 2) - ((-CenterY + StartY) ^ 2)))
                                                        EndX = oGlass.DOStartX - window.StartX
                                                        EndY = CSng(CenterY + Sqrt((BarRadius ^ 2) - ((EndX - CenterX) ^ 2)))
                                                    End If
                                                End If
                                            End If

                                        Case WindowTypes.Circle, WindowTypes.Octagon, WindowTypes.Ellipse
                                            If Not IsNothing(oGlass.Questions("Radius Bar Type")) Then
                                                If oGlass.Questions("Radius Bar Type").CurrentStringValue = "Elliptical" AndAlso applylayoutProperties.GlassShape = WindowTypes.Ellipse Then
                                                    blnDoesContainEllipticalBar = True
                                                End If
                                            End If

                                            ' The usable diameter is the smaller of window width
                                            ' and height, except for elliptical bars on ellipse
                                            ' glass; any specified X layout forces the window
                                            ' width.
                                            If Not blnDoesContainEllipticalBar Or applylayoutProperties.GlassShape = WindowTypes.Circle Then
                                                If applylayoutProperties.WindowWidth > window.Height Then
                                                    TempXLoc = window.Height
                                                Else
                                                    TempXLoc = applylayoutProperties.WindowWidth
                                                End If
                                            Else
                                                TempXLoc = applylayoutProperties.WindowWidth
                                            End If
                                            If Not applylayoutProperties.SpecifyXLocs Is Nothing Or aJoinery.AlwaysUseCustomSpecify Then
                                                TempXLoc = applylayoutProperties.WindowWidth
                                            End If

                                            ' Elliptical bars are kept only for locations left of
                                            ' the usable middle by more than half a thickness.
                                            If blnDoesContainEllipticalBar Then
                                                blnDoesContainEllipticalBar = False
                                                If applylayoutProperties.BarXLoc(i) < TempXLoc / 2 - applylayoutProperties.BarThickness / 2 Then blnDoesContainEllipticalBar = True
                                            End If

                                            If blnDoesContainEllipticalBar Then
                                                ' Ellipse height is the span between this index's
                                                ' lower Y location and its mirror, or, without Y
                                                ' locations, the glass height split into NumRadius +
                                                ' 1 steps, taking the steps left for this count; the
                                                ' width is the span to the mirrored X location.
                                                If applylayoutProperties.BarYLoc IsNot Nothing Then
                                                    'QI-23083
                                                    EllipseHeight = applylayoutProperties.BarYLoc(UBound(applylayoutProperties.BarYLoc) - i) - applylayoutProperties.BarYLoc(i)
                                                Else
                                                    EllipseHeight = CSng(oGlass.Height / (applylayoutProperties.NumRadius + 1)) * (applylayoutProperties.NumRadius - applylayoutProperties.RadCount + 1)
                                                End If

                                                EllipseWidth = applylayoutProperties.BarXLoc(UBound(applylayoutProperties.BarXLoc) - i) - applylayoutProperties.BarXLoc(i)

                                                CenterX = (oGlass.DOStartX + oGlass.DOWidth / 2) 'QI-23086
                                                CenterY = (oGlass.DOStartY + oGlass.DOHeight / 2) 'QI-16774

                                            ElseIf applylayoutProperties.BarXLoc(i) < ((TempXLoc / 2) - applylayoutProperties.BarThickness) Then
                                                BarRadius = (TempXLoc / 2) - applylayoutProperties.BarXLoc(i)
                                                CenterX = (oGlass.DOStartX + oGlass.DOWidth / 2) 'QI-23086
                                                CenterY = (oGlass.DOStartY + oGlass.DOHeight / 2) 'QI-16774
                                                StartX = CenterX + BarRadius
                                                EndX = StartX
                                                EndY = CenterY
                                                StartY = EndY
                                                BarHeight = CSng(6.283185307179586 * BarRadius)
                                                bTotal = False
                                                blLowerRect = False
                                            End If

                                    End Select
                                End If
                            End If

                            ' A bar is built when a positive length was found or an elliptical bar
                            ' is pending; foundImposs collects any reason to reject the result.
                            If BarHeight > 0 Or blnDoesContainEllipticalBar Then
                                foundImposs = False

                                If blnDoesContainEllipticalBar Then
                                    Select Case applylayoutProperties.GlassShape
                                        Case WindowTypes.DoubleArchRight

                                            ' Double arch right: the ellipse's top is moved by the
                                            ' joinery center drop, and its height grows by the
                                            ' same amount so the far end stays put; this first bar
                                            ' goes straight into the master list.
                                            aGrilleBar = DrawEllipticalBar(oGlass, applylayoutProperties.BarXLoc(i) + window.StartX, applylayoutProperties.DivStartY + window.StartY - aJoinery.EllipseCenterYDropDistance, EllipseWidth,
                                                            EllipseHeight + aJoinery.EllipseCenterYDropDistance, applylayoutProperties.BarThickness, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery, _
                                                                         applylayoutProperties.RadCount, Nothing)
                                            applylayoutProperties.oGBList.Add(aGrilleBar)
                                            BarRadius = aGrilleBar.Radius
                                            ' When internal grilles are drawn to cut length, a
                                            ' second ellipse with the internal bar thickness is
                                            ' built on the spacer glass; its segments are copied
                                            ' to GrilleBarSegmentsInternal.
                                            If (aJoinery.InternalGrilles.BarThickness > 0 And aJoinery.InternalGrilles.DrawToCutLength = True) Then
                                                ellipseStartX = applylayoutProperties.BarXLoc(i) + window.StartX

                                                ellipseStartY = applylayoutProperties.DivStartY + window.StartY

                                                ellipseWidthInt = EllipseWidth
                                                ellipseHeightInt = EllipseHeight

                                                ' The rotated ply curve method starts the internal
                                                ' ellipse where the first bar's first radius
                                                ' segment, less half a thickness, meets the line at
                                                ' the glass start plus the coping offset, widening
                                                ' the ellipse to stay symmetric about the window's
                                                ' middle.
                                                If aJoinery.EllipticalCalculationMethod = SunburstBasePattern.EllipticalCalculationOptions.RotatedPlyCurve Then
                                                    internalRadius = CType(aGrilleBar.GrilleBarSegments(0), RadiusSegment).Radius - (applylayoutProperties.BarThickness / 2)
                                                    internalCenterX = CType(aGrilleBar.GrilleBarSegments(0), RadiusSegment).CenterX
                                                    internalCenterY = CType(aGrilleBar.GrilleBarSegments(0), RadiusSegment).CenterY
                                                    ellipseStartY = oGlass.StartY + aJoinery.InternalGrilles.CopingOffset
                                                    ellipseStartX = CSng(internalCenterX - Sqrt((internalRadius ^ 2) - ((ellipseStartY - internalCenterY) ^ 2)))
                                                    ellipseWidthInt = 2 * ((window.StartX + applylayoutProperties.WindowWidth / 2) - ellipseStartX)
                                                    ellipseHeightInt += (applylayoutProperties.DivStartY + window.StartY - ellipseStartY)
                                                End If
                                                aGrilleBar = DrawEllipticalBar(applylayoutProperties.oSpacerGlass, ellipseStartX, ellipseStartY, ellipseWidthInt _
                                                                   , ellipseHeightInt, aJoinery.InternalGrilles.BarThickness, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery, _
                                                                   applylayoutProperties.RadCount, Nothing)
                                                aGrilleBar.GrilleBarSegmentsInternal = aGrilleBar.GrilleBarSegments

                                            End If

                                            ' With surround glass, the ellipse is built again
                                            ' without the center drop; the bar added at the end of
                                            ' this block is whichever was built last.
                                            If Not applylayoutProperties.oSurroundGlass Is Nothing Then
                                                aGrilleBar = DrawEllipticalBar(oGlass, applylayoutProperties.BarXLoc(i) + window.StartX, applylayoutProperties.DivStartY + window.StartY, EllipseWidth,
                                                           EllipseHeight, applylayoutProperties.BarThickness, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery, _
                                                                        applylayoutProperties.RadCount, Nothing)
                                            End If

                                        Case WindowTypes.DoubleArchPVC

                                            ' PVC double arches start at the springline's far edge
                                            ' and pass the springline bar for clipping; without
                                            ' one they start at the division start.
                                            If Not IsNothing(applylayoutProperties.SprLineBar) Then
                                                aGrilleBar = DrawEllipticalBar(oGlass, applylayoutProperties.BarXLoc(i) + window.StartX, applylayoutProperties.SprLineBar.DrawStartY + (applylayoutProperties.BarThickness / 2), _
                                                                                      EllipseWidth, EllipseHeight, applylayoutProperties.BarThickness, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery, applylayoutProperties.RadCount, applylayoutProperties.SprLineBar)
                                            Else
                                                aGrilleBar = DrawEllipticalBar(oGlass, applylayoutProperties.BarXLoc(i) + window.StartX, applylayoutProperties.DivStartY + window.StartY, _
                                                              EllipseWidth, EllipseHeight, applylayoutProperties.BarThickness, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery, applylayoutProperties.RadCount, applylayoutProperties.SprLineBar)
                                            End If

                                            applylayoutProperties.oGBList.Add(aGrilleBar)
                                            BarRadius = aGrilleBar.Radius

                                        Case WindowTypes.Ellipse 'GP1387
                                            ' Static oval bars are optional; the one whose BarNum
                                            ' equals RadCount is used, and the last match wins if
                                            ' several share a number.
                                            Dim oval_Bar As StaticOvalBars = Nothing
                                            'CL-8271
                                            If aJoinery.UseStaticOvalBars AndAlso (IsNothing(aJoinery.StaticOvalBars) = False) AndAlso (aJoinery.StaticOvalBars.Length > 0) Then
                                                For nStaticIndex As Integer = 0 To UBound(aJoinery.StaticOvalBars)
                                                    If aJoinery.StaticOvalBars(nStaticIndex).BarNum = applylayoutProperties.RadCount Then
                                                        oval_Bar = aJoinery.StaticOvalBars(nStaticIndex)
                                                    End If
                                                Next
                                            End If
                                            aGrilleBar = DrawOval(oGlass, CenterX + window.StartX, CenterY, EllipseWidth, EllipseHeight, applylayoutProperties.BarThickness, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, _
                                                aJoinery, aJoinery.UseStaticOvalBars, oval_Bar)
                                            ' A Nothing result is not added here and is reported
                                            ' as impossible below.
                                            If IsNothing(aGrilleBar) = False Then
                                                applylayoutProperties.oGBList.Add(aGrilleBar)
                                                BarRadius = aGrilleBar.Radius
                                            End If

                                        Case WindowTypes.QuadrantEllipse, WindowTypes.SegmentTrapezoidEyebrowArch
                                            ' Quarter ellipses are anchored at the division edge
                                            ' on the facing side (right edge less the width for
                                            ' left-facing) and use the application's bar
                                            ' thickness; a radius segment with a negative radius
                                            ' marks the geometry impossible.
                                            If applylayoutProperties.GlassFacing = FacingTypes.LeftFacing Then
                                                aGrilleBar = DrawQuarterEllipticalBar(oGlass, window.StartX + applylayoutProperties.DivStartX + applylayoutProperties.DivWidth - EllipseWidth, CSng(window.StartY + StartY), EllipseWidth, EllipseHeight, Grilleapp.BarThickness _
                                                    , applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery)
                                            Else
                                                aGrilleBar = DrawQuarterEllipticalBar(oGlass, window.StartX + applylayoutProperties.DivStartX, CSng(window.StartY + StartY), EllipseWidth, EllipseHeight, Grilleapp.BarThickness, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery)
                                            End If

                                            BarRadius = aGrilleBar.Radius

                                            For Each oiSeg In aGrilleBar.GrilleBarSegments
                                                Select Case oiSeg.SegmentType
                                                    Case SegmentTypes.Radius
                                                        If (CType(oiSeg, RadiusSegment).Radius < 0) Then
                                                            foundImposs = True
                                                        End If
                                                End Select
                                            Next
                                    End Select
                                    ' Valid elliptical bars go into the master list, and the entry
                                    ' just added is also appended to the radius list.
                                    If IsNothing(aGrilleBar) Then foundImposs = True
                                    If Not foundImposs Then
                                        applylayoutProperties.oGBList.Add(aGrilleBar)
                                        applylayoutProperties.RadiusBarList.Add(applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1))
                                    Else
                                        GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Invalid elliptical bar parameters")
                                    End If
                                Else
                                    ' The mid-arc angle is taken from the start point, snapping
                                    ' values near 2*pi to 0; when the end point has positive
                                    ' coordinates, it becomes the halfway angle between start and
                                    ' end, e.g. start 0 and end pi give pi/2. The builders receive
                                    ' this angle.
                                    MiddleAng = SharedLibrary.DrawingHelpers.GetAngle(CenterX, CenterY, StartX, StartY)
                                    If Math.Abs(MiddleAng - 6.283185307179586) < 0.008726646259971648 Then
                                        MiddleAng = 0
                                    End If
                                    If EndX > 0 And EndY > 0 Then
                                        EndAng = CSng(SharedLibrary.DrawingHelpers.GetAngle(CenterX, CenterY, EndX, EndY))
                                        MiddleAng = MiddleAng + ((EndAng - MiddleAng) / 2)
                                    End If
                                    If bTotal And blLowerRect Then
                                        ' Both ends touching: the plain radius builder is used,
                                        ' and any radius segment whose end angle, rounded to three
                                        ' places, lies beyond plus or minus 3.159 makes the bar
                                        ' impossible.
                                        aGrilleBar = GetGrilleBarRoutines.GetRadiusGrilleBar(CenterX + window.StartX, CenterY + window.StartY, BarRadius, MiddleAng, applylayoutProperties.BarThickness, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery)
                                        For Each oiSeg In aGrilleBar.GrilleBarSegments
                                            If oiSeg.SegmentType = SegmentTypes.Radius Then
                                                oRadSeg = CType(oiSeg, RadiusSegment)
                                                If Math.Round(oRadSeg.EndAngle, 3) > Math.Round(3.159045946109736, 3) Or Math.Round(oRadSeg.EndAngle, 3) < Math.Round(-3.159045946109736, 3) Then
                                                    foundImposs = True
                                                End If
                                            End If
                                        Next
                                    ElseIf Not bTotal And Not blLowerRect Then
                                        ' Neither end touching: with a springline bar the arc is
                                        ' clipped to it at both ends, rebuilding a centered line
                                        ' of bar thickness when the springline's thickness is 0;
                                        ' without one the bar is a full circle.
                                        If Not applylayoutProperties.SprLineBar Is Nothing Then
                                            sprBar = applylayoutProperties.SprLineBar
                                            If applylayoutProperties.SprBarThickness = 0 Then
                                                sprBar = GetGrilleBarRoutines.GetLineGrilleBar(applylayoutProperties.WindowWidth / 2, applylayoutProperties.SprLineBar.DrawStartY - applylayoutProperties.BarThickness / 2, 0, applylayoutProperties.BarThickness, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery)
                                            End If
                                            aGrilleBar = GetGrilleBarRoutines.GetRadiusGrilleBar(CenterX + window.StartX, CenterY + window.StartY, BarRadius, MiddleAng, applylayoutProperties.BarThickness, sprBar, sprBar, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery)
                                        Else
                                            aGrilleBar = GetGrilleBarRoutines.GetFullCircleGrilleBar(CenterX + window.StartX, CenterY + window.StartY, BarRadius, applylayoutProperties.BarThickness, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery)
                                        End If
                                    Else
                                        ' Mixed touch: the overload that takes bTotal clips only
                                        ' one end to the springline bar.
                                        aGrilleBar = GetGrilleBarRoutines.GetRadiusGrilleBar(CenterX + window.StartX, CenterY + window.StartY, BarRadius, CSng(MiddleAng), applylayoutProperties.BarThickness, bTotal, applylayoutProperties.SprLineBar, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery)
                                    End If
                                    If Not foundImposs Then
                                        ' An arc bar needs at least two radius segments; fewer
                                        ' marks the geometry impossible.
                                        radSegCount = 0
                                        For Each oiSeg In aGrilleBar.GrilleBarSegments
                                            If oiSeg.SegmentType = SegmentTypes.Radius Then
                                                radSegCount += 1
                                            End If
                                        Next
                                        If radSegCount < 2 Then
                                            foundImposs = True
                                        End If
                                    End If
                                    If Not foundImposs Then
                                        ' Stored draw points, center, radius and touch flags are
                                        ' written in absolute coordinates onto the entry just
                                        ' added, and the same object goes into the radius list.
                                        applylayoutProperties.oGBList.Add(aGrilleBar)
                                        applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1).DrawStartX = StartX + window.StartX
                                        applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1).DrawStartY = StartY + window.StartY
                                        applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1).DrawEndX = EndX + window.StartX
                                        applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1).DrawEndY = EndY + window.StartY
                                        applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1).CenterX = CenterX + window.StartX
                                        applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1).CenterY = CenterY + window.StartY
                                        applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1).StartTouch = bTotal
                                        applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1).EndTouch = blLowerRect
                                        applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1).Radius = BarRadius
                                        applylayoutProperties.RadiusBarList.Add(applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1))
                                        BarHeight = 0
                                    Else
                                        GrillePatternHelperFunctions.AddPatternLimitation(oGlass, "Invalid radius bar parameters")
                                    End If
                                End If
                                ' RadCount advances for every attempted radius bar, including
                                ' rejected ones, so later specified heights still line up with the
                                ' intended bar number.
                                applylayoutProperties.RadCount += 1
                                ' Chooses the inner reference bar (ISRadiusBar, radius in iRad)
                                ' from the entry just added: rectangle arches and eyebrows take
                                ' the latest; trapezoid eyebrows take the latest when Normal or
                                ' left-facing elliptical, and right-facing elliptical keep the
                                ' first one.
                                If applylayoutProperties.RadiusBarList.Count > 0 And Not foundImposs Then
                                    Select Case applylayoutProperties.GlassShape
                                        Case WindowTypes.SegmentRectangleArch, WindowTypes.EyebrowArch
                                            applylayoutProperties.ISRadiusBar = applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1)
                                            applylayoutProperties.iRad = applylayoutProperties.ISRadiusBar.Radius
                                        Case WindowTypes.SegmentTrapezoidEyebrowArch
                                            sQuestion = oGlass.Questions("Radius Bar Type")
                                            If Not IsNothing(sQuestion) Then
                                                Select Case sQuestion.CurrentStringValue
                                                    Case "Normal"
                                                        applylayoutProperties.ISRadiusBar = applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1)
                                                        applylayoutProperties.iRad = applylayoutProperties.ISRadiusBar.Radius
                                                    Case "Elliptical"
                                                        Select Case applylayoutProperties.GlassFacing
                                                            Case FacingTypes.LeftFacing
                                                                applylayoutProperties.ISRadiusBar = applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1)
                                                                applylayoutProperties.iRad = applylayoutProperties.ISRadiusBar.Radius
                                                            Case FacingTypes.RightFacing
                                                                If IsNothing(applylayoutProperties.ISRadiusBar) Then
                                                                    applylayoutProperties.ISRadiusBar = applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1)
                                                                    applylayoutProperties.iRad = applylayoutProperties.ISRadiusBar.Radius
                                                                End If
                                                        End Select
                                                End Select
                                            End If
                                        Case Else
                                            ' Other shapes keep the smallest radius so far (iRad 0
                                            ' means unset); an elliptical bar, outside
                                            ' quadrant-ellipse windows, always takes over.
                                            If BarRadius < applylayoutProperties.iRad Or applylayoutProperties.iRad = 0 Then
                                                applylayoutProperties.iRad = BarRadius 'GP895
                                                applylayoutProperties.ISRadiusBar = applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1)
                                            End If
                                            If blnDoesContainEllipticalBar And Not (window.WindowType = WindowTypes.QuadrantEllipse) Then
                                                applylayoutProperties.iRad = BarRadius
                                                applylayoutProperties.ISRadiusBar = applylayoutProperties.oGBList(applylayoutProperties.oGBList.Count - 1)
                                            End If
                                    End Select
                                End If
                                ' Rectangle glass laid out with another shape and the
                                ' spokes-to-perimeter option tracks, as OSRadiusBar, the radius
                                ' bar with the largest CenterY + Radius, keeping any earlier
                                ' choice unless a bar reaches further.
                                If (oGlass.GlassShape = WindowTypes.Rectangle And Not (applylayoutProperties.GlassShape = WindowTypes.Rectangle)) AndAlso oGlass.Questions("Additional Rectangle Options") IsNot Nothing AndAlso oGlass.Questions("Additional Rectangle Options").CurrentStringValue = "w/ Spokes Ending at a Perimeter Radius Bar" AndAlso applylayoutProperties.RadiusBarList.Count > 0 Then
                                    For Each aGrilleBar In applylayoutProperties.RadiusBarList
                                        If applylayoutProperties.OSRadiusBar Is Nothing Then
                                            applylayoutProperties.OSRadiusBar = aGrilleBar
                                        ElseIf applylayoutProperties.OSRadiusBar.CenterY + applylayoutProperties.OSRadiusBar.Radius < aGrilleBar.CenterY + aGrilleBar.Radius Then
                                            applylayoutProperties.OSRadiusBar = aGrilleBar
                                        End If
                                    Next
                                End If
                                blnDoesContainEllipticalBar = False
                            End If
                        End If
                    End If
                Next

                ' Rebuilds radius bars from an earlier pass using their stored center, radius,
                ' draw points and touch flags; the mid-arc angle is derived the same way as for
                ' new bars.
                If applylayoutProperties.PrevRadiusBars.Count = applylayoutProperties.NumRadius Then
                    For Each aGrilleBar In applylayoutProperties.PrevRadiusBars
                        MiddleAng = SharedLibrary.DrawingHelpers.GetAngle(aGrilleBar.CenterX, aGrilleBar.CenterY, aGrilleBar.DrawStartX, aGrilleBar.DrawStartY)

                        If aGrilleBar.DrawEndX > 0 And aGrilleBar.DrawEndY > 0 Then

                            EndAng = CSng(SharedLibrary.DrawingHelpers.GetAngle(aGrilleBar.CenterX, aGrilleBar.CenterY, aGrilleBar.DrawEndX, aGrilleBar.DrawEndY))
                            MiddleAng = MiddleAng + ((EndAng - MiddleAng) / 2)

                        End If
                        ' Bars touching at both ends use the plain builder; others are rebuilt
                        ' only when a springline bar exists, passing their StartTouch flag.
                        ' RadCount advances for each stored bar either way.
                        If aGrilleBar.StartTouch And aGrilleBar.EndTouch Then
                            applylayoutProperties.oGBList.Add(GetGrilleBarRoutines.GetRadiusGrilleBar(aGrilleBar.CenterX, aGrilleBar.CenterY, aGrilleBar.Radius, MiddleAng, applylayoutProperties.BarThickness, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery))
                            applylayoutProperties.RadiusBarList.Add(applylayoutProperties.oGBList((applylayoutProperties.oGBList.Count - 1)))
                        ElseIf Not IsNothing(applylayoutProperties.SprLineBar) Then
                            applylayoutProperties.oGBList.Add(GetGrilleBarRoutines.GetRadiusGrilleBar(aGrilleBar.CenterX, aGrilleBar.CenterY, aGrilleBar.Radius, CSng(MiddleAng), applylayoutProperties.BarThickness, aGrilleBar.StartTouch, applylayoutProperties.SprLineBar, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, aJoinery))
                            applylayoutProperties.RadiusBarList.Add(applylayoutProperties.oGBList((applylayoutProperties.oGBList.Count - 1)))
                        End If

                        applylayoutProperties.RadCount = applylayoutProperties.RadCount + 1
                        ' Rectangle arches and eyebrows take each rebuilt bar as the reference;
                        ' other shapes keep the smallest radius.
                        Select Case applylayoutProperties.GlassShape
                            Case WindowTypes.SegmentRectangleArch, WindowTypes.EyebrowArch, WindowTypes.SegmentTrapezoidEyebrowArch
                                applylayoutProperties.iRad = aGrilleBar.Radius
                                applylayoutProperties.ISRadiusBar = applylayoutProperties.oGBList((applylayoutProperties.oGBList.Count - 1))
                            Case Else
                                If aGrilleBar.Radius < applylayoutProperties.iRad Or applylayoutProperties.iRad = 0 Then
                                    applylayoutProperties.iRad = aGrilleBar.Radius 'GP895
                                    applylayoutProperties.ISRadiusBar = applylayoutProperties.oGBList((applylayoutProperties.oGBList.Count - 1))
                                End If
                        End Select
                        If blnDoesContainEllipticalBar And Not (window.WindowType = WindowTypes.QuadrantEllipse) Then
                            applylayoutProperties.iRad = BarRadius
                            applylayoutProperties.ISRadiusBar = applylayoutProperties.oGBList((applylayoutProperties.oGBList.Count - 1))
                        End If
                        blnDoesContainEllipticalBar = False

                    Next
                End If
                ' The reference bar is re-picked as the first radius or radius-ellipse bar in the
                ' master list whose radius exactly equals iRad, so an earlier bar of equal radius
                ' wins over one chosen above.
                If applylayoutProperties.iRad > 0 Then
                    For Each aGrilleBar In applylayoutProperties.oGBList
                        If (aGrilleBar.GrilleBarType = GrilleBarTypes.Top_Radius_Ellipse Or aGrilleBar.GrilleBarType = GrilleBarTypes.Top_Radius) AndAlso aGrilleBar.Radius = applylayoutProperties.iRad Then
                            applylayoutProperties.ISRadiusBar = aGrilleBar
                            Exit For
                        End If
                    Next
                End If

                If Not IsNothing(applylayoutProperties.ISRadiusBar) Then

                    ' One hub point per spoke; only quarter arches and double arch right fill it
                    ' below, and other shapes get the array with unfilled entries.
                    ReDim applylayoutProperties.hubPoints(applylayoutProperties.NumSpokes - 1)

                    prevCl_Segments = New SegmentList
                    Adist = 0.0
                    iSpokeCount = 0
                    Select Case applylayoutProperties.GlassShape

                        Case WindowTypes.QuarterArch, WindowTypes.DoubleArchRight
                            Dim sectionsegments As New SegmentList
                            Dim contentsegments As New SegmentList
                            Dim translatedsegments As New SegmentList
                            firstl_segment = Nothing
                            lastl_segment = Nothing
                            'Moving the ISRadiusBar segments to the radius segments
                            l_Segments = applylayoutProperties.ISRadiusBar.GrilleBarSegments
                            ' Splits the reference bar's segments: radius segments before the
                            ' first non-radius segment, radius segments after it, and the first
                            ' two non-radius segments, which are taken as lines.
                            For Each aSeg In l_Segments
                                If aSeg.SegmentType = SegmentTypes.Radius And Not foundSLine Then
                                    prevCl_Segments.Add(aSeg)
                                ElseIf aSeg.SegmentType = SegmentTypes.Radius And foundSLine Then
                                    sectionsegments.Add(aSeg)
                                Else
                                    foundSLine = True
                                    If IsNothing(firstl_segment) Then
                                        firstl_segment = CType(aSeg, LineSegment)
                                    ElseIf IsNothing(lastl_segment) Then
                                        lastl_segment = CType(aSeg, LineSegment)
                                    End If
                                End If
                            Next
                            If Not IsNothing(firstl_segment) AndAlso Not IsNothing(lastl_segment) Then
                                ' Orders the two lines by StartX using clones, so the first line
                                ' is the one with the smaller StartX.
                                If firstl_segment.StartX > lastl_segment.StartX Then
                                    temp_firstl_segment = CType(firstl_segment.CloneMe(), LineSegment)
                                    firstl_segment = CType(lastl_segment.CloneMe(), LineSegment)
                                    lastl_segment = temp_firstl_segment

                                End If
                            End If
                            ' Pairs concentric arcs from both groups; the larger radius of each
                            ' pair goes into translatedsegments and becomes the hub path, and
                            ' pairs of equal radius are skipped.
                            For Each aSeg In prevCl_Segments
                                aRS = CType(aSeg, RadiusSegment)

                                For Each RSSeg In sectionsegments
                                    lRS = CType(RSSeg, RadiusSegment)
                                    If Not IsNothing(aRS) And Not IsNothing(lRS) Then
                                        If aRS.CenterX = lRS.CenterX And aRS.CenterY = lRS.CenterY Then

                                            If aRS.Radius > lRS.Radius Then
                                                contentsegments.Add(lRS)

                                                translatedsegments.Add(aRS)
                                            ElseIf aRS.Radius < lRS.Radius Then
                                                contentsegments.Add(aRS)

                                                translatedsegments.Add(lRS)
                                            End If

                                        End If
                                    End If
                                Next
                            Next

                            Adist = 0.0
                            iSpokeCount = 0

                            l_Segments = translatedsegments
                            If Not IsNothing(l_Segments) Then
                                For Each oiSeg In l_Segments
                                    If oiSeg.SegmentType = SegmentTypes.Radius Then
                                        aRS = CType(oiSeg, RadiusSegment)
                                        ' Arcs sweeping within 0.0078125 of pi get their center
                                        ' moved by 0.00001 in Y before the comp segment
                                        ' calculation.
                                        If Math.Abs(Math.Abs(aRS.EndAngle - aRS.StartAngle) - 3.141592653589793) < 0.0078125 Then
                                            aRS.CenterY = aRS.CenterY - 0.00001F
                                        End If
                                    End If
                                Next

                                ' Closes the path with a chord from the last line's larger X end
                                ' to the first line's smaller X end, both at the lines' StartY.
                                If Not IsNothing(firstl_segment) Then
                                    If firstl_segment.StartX < firstl_segment.EndX Then
                                        firstLineX = firstl_segment.StartX
                                    Else
                                        firstLineX = firstl_segment.EndX
                                    End If
                                    firstLineY = firstl_segment.StartY

                                End If
                                If Not IsNothing(lastl_segment) Then
                                    If lastl_segment.StartX > lastl_segment.EndX Then
                                        lastLineX = lastl_segment.StartX
                                    Else
                                        lastLineX = lastl_segment.EndX

                                    End If
                                    lastLineY = lastl_segment.StartY
                                End If

                                tsecseg = New LineSegment(lastLineX, lastLineY, firstLineX, firstLineY)
                                ' The chord is offset by the joinery's inside hub offset when the
                                ' first line's Y plus that offset passes the first arc's center Y.
                                If aJoinery.Arrayed_From_Inside_Hub_DLO_Offset <> 0 Then
                                    If firstLineY + aJoinery.Arrayed_From_Inside_Hub_DLO_Offset > CType(l_Segments(0), RadiusSegment).CenterY Then
                                        tsecseg = DrawSurroundRoutines.OffsetLine(tsecseg, aJoinery.Arrayed_From_Inside_Hub_DLO_Offset)
                                    End If
                                End If
                                l_Segments.Add(tsecseg)

                                ' More than three segments are treated as a double arch right
                                ' outline when building comp segments; otherwise as a quarter
                                ' arch.
                                actualRadGBTempPattern = WeltaRia.WindowTypes.QuarterArch
                                If l_Segments.Count > 3 Then
                                    actualRadGBTempPattern = WeltaRia.WindowTypes.DoubleArchRight
                                End If
                                colCS = DrawSurroundRoutines.GetCompSegments(l_Segments, actualRadGBTempPattern, FacingTypes.NoFace)
                                colCS = DrawSurroundRoutines.CalcCompLengths(colCS, aCalcSet)
                                ' Path length sums every comp segment except the last: straight
                                ' lengths for lines and |sweep * offset radius| for arcs.
                                For i = 0 To UBound(colCS) - 1
                                    If colCS(i).Seg.SegmentType = SegmentTypes.Line Then
                                        Adist = Adist + Math.Sqrt(((colCS(i).StartPoint.X - colCS(i).EndPoint.X) ^ 2 + ((colCS(i).StartPoint.Y - colCS(i).EndPoint.Y) ^ 2)))

                                    ElseIf colCS(i).Seg.SegmentType = SegmentTypes.Radius Then
                                        Adist = Adist + Math.Abs(colCS(i).RadiusSweepAngle * colCS(i).OSRadius)

                                    End If
                                Next
                                ' Spokes split the path into NumSpokes + 1 equal parts; e.g.
                                ' length 40 and 3 spokes give 10, placing points at 10, 20 and 30.
                                evenlysplit = CSng(Adist / (applylayoutProperties.NumSpokes + 1))

                                SpokeDist = 0.0
                                iSpokeCount = 0
                                ' Each spoke's distance is walked over the arc segments only; each
                                ' arc's length is subtracted until one contains the rest, and a
                                ' spoke that fits no arc keeps an unfilled hub point.
                                For iSpokeCount = 0 To applylayoutProperties.NumSpokes - 1
                                    Bdist = Bdist + evenlysplit
                                    SpokeDist = Bdist
                                    For j = 0 To UBound(colCS)
                                        If colCS(j).Seg.SegmentType <> SegmentTypes.Line AndAlso colCS(j).Seg.SegmentType = SegmentTypes.Radius Then
                                            tRS = CType(colCS(j).Seg, RadiusSegment)
                                            LLen = Math.Abs(colCS(j).RadiusSweepAngle * colCS(j).OSRadius)
                                            If LLen >= SpokeDist Then
                                                angTempSweepLine = (SpokeDist / (colCS(j).OSRadius))
                                                angTempA2 = colCS(j).RadiusStartAngle
                                                angTempSweep = colCS(j).RadiusSweepAngle

                                                ' The angle is measured back from the arc's end:
                                                ' start + sweep - distance/radius. Example: radius
                                                ' 10, start 0, sweep pi, distance 10 gives angle pi
                                                ' - 1, and the point is the center plus 10 times its
                                                ' cosine and sine.
                                                angEndCount = angTempA2 + angTempSweep - angTempSweepLine

                                                EndX = CSng(tRS.CenterX + (colCS(j).OSRadius * Cos(angEndCount)))
                                                EndY = CSng(tRS.CenterY + (colCS(j).OSRadius * Sin(angEndCount)))
                                                applylayoutProperties.hubPoints(iSpokeCount) = New WeltaRia.Point(EndX, EndY)

                                                Exit For
                                            End If
                                            SpokeDist = SpokeDist - LLen

                                        End If
                                    Next
                                Next

                            End If

                    End Select

                    If Not applylayoutProperties.hubPoints Is Nothing Then
                        Select Case applylayoutProperties.GlassShape
                            ' Quarter arches reverse the hub point order, so index 0 refers to the
                            ' other end of the arc.
                            Case WindowTypes.QuarterArch
                                Array.Reverse(applylayoutProperties.hubPoints)
                        End Select
                    End If

                End If
            End If
        End If

    End Sub
#End Region

End Class
