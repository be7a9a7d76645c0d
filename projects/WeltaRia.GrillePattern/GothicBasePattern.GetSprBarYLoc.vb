' Computes gothic grille geometry for a glass lite. It finds the height of the springline bar that
' splits the arched head from a lower rectangle, places the base points of gothic support bars,
' and detects bars that duplicate ones already placed. It also checks corner arcs against the
' daylight-opening edges and limits which bar counts a user may pick. GetGlassShape resolves the
' effective shape and facing that the geometry and visibility code branches on. Both
' ValidateCornerGothic overloads work together: the glass-level one hands the edge test to the
' single-glass one, using a radius reduced by half a bar thickness.
Imports ZALDETIA.DataStore
Imports TormeVex
Imports ZALDETIA.ProductLibrary
Imports ZALDETIA.CustomDrawing
Imports System.Drawing
Imports System.Math
Imports ZALDETIA.ProductPublishingLibrary
Imports SharedLibrary.Arc
Imports WeltaRia
Partial Public MustInherit Class GothicBasePattern
    Inherits PatternLibrary

    ''' <summary>
    ''' Returns a lower-rectangle height measured from window.StartY. It finds the springline bar
    ''' cut location for the glass shape and turns that into a height. For gothic, oval and
    ''' quatrefoil shapes it then checks whether numhigh bar spaces above the springline would
    ''' outgrow the spacing below it. If they would, it spreads the LowerRect allowance again and
    ''' keeps the smaller height.
    ''' </summary>
    Private Function GetSprBarYLoc(ByVal oGlass As WeltaRia.Glass, ByVal oWindow As AWindow, ByRef joineryI As JoineryInfoGothic, ByVal numhigh As Single) As Single

        'Expected Input Units are US Decimal Feet
        'Expected Output should be in US Decimal Feet
        Dim miteredbars As Single
        Dim allowance As Single
        Dim Shape As WindowTypes
        Dim Facing As FacingTypes
        Dim HeightOffset As Single
        Dim SubWide As Single
        Dim UpperLeg As LineSegment
        Dim SubWidth As Single
        Dim LowerRect As Single
        Dim DOHeight As Single
        Dim DOStartX As Single
        Dim YLocation As Single
        Dim LightSpeedOffset As Single
        Dim EyeBrowAdjust As Single
        Dim BarsHigh As Single
        Dim LowerRectHeight As Single
        Dim OutToOutHeight As Single
        Dim OutToOutWidth As Single

        Dim GrilleSprBarCutLoc As Single
        Dim SpringBarRadius As Single
        Dim YofPreviousBar As Single
        Dim DOSegments As SegmentList
        Dim FirstLowerLeg As LineSegment = Nothing
        Dim LowerRectBarSpacing As Single
        UpperLeg = Nothing

        ' Shape comes back already resolved, so a standard glass takes the window type. It drives
        ' the eyebrow and spacing branches further down, while the segment and cut-location
        ' branches test oGlass.GlassShape directly.
        GetGlassShape(oGlass, Shape, Facing)
        HeightOffset = joineryI.LightSpeedHeightOffset
        SubWidth = joineryI.LightSpeedWidthOffset
        ' This is the absolute Y of the daylight-opening top, not a height, because the
        ' head-thickness radius below is measured against it.
        DOHeight = oGlass.DOStartY + oGlass.DOHeight
        ' SubWide, DOStartX, allowance and LowerRect get their values only from these two calls
        ' and are read throughout the rest of the method.
        GetDOWidth(oGlass, oWindow, DOStartX, SubWide, joineryI)
        GetDOHeight(oGlass, oWindow, allowance, LowerRect, joineryI)


        ' Default spring radius taken from the head thickness. For example, a head thickness of
        ' 2.0, window height 5.0 and opening top at 4.8 give 1.8. Any arc found in the segment
        ' scan replaces this value.
        If Not window.Dimensions.FindByType(MeasurementTypes.knHeadThickness) Is Nothing Then
            SpringBarRadius = window.Dimensions.FindByType(MeasurementTypes.knHeadThickness).Value - window.Height + DOHeight
        End If
        ' The sill-thickness height matters only to the quatrefoil cut location; every shape
        ' overwrites LowerRectHeight after the cut location is known.
        If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" AndAlso Not IsNothing(window.Dimensions.FindByType(MeasurementTypes.knSillThickness)) Then
            LowerRectHeight = window.Dimensions.FindByType(MeasurementTypes.knSillThickness).Value
        End If
        BarsHigh = numhigh

        ' Only these two shapes scan segments for an arc radius and vertical legs; every other
        ' shape keeps the head-thickness radius.
        Select Case oGlass.GlassShape
            Case WindowTypes.knGothicWithBottomRadius : GoTo ArcCheck
            Case WindowTypes.knVerticalOvalComponent : GoTo ArcCheck
            Case Else : GoTo LowerLegCheck
        End Select

ArcCheck:
        DOSegments = oGlass.DOSegments
        ' When divisions start parallel to the glass, the glass outline is scanned instead of the
        ' daylight opening.
        If joineryI.DivisionStartPoint = DivisionStartPointEnum.knParallelToGlass Then
            DOSegments = oGlass.GlassSegments
        End If
        Select Case oGlass.GlassShape
            ' For a bottom-radius gothic, a temporary cut-length structure is built with coping
            ' offsets equal to the light-speed offsets. When the helper produces a glass, its
            ' opening segments replace the ones scanned, so radius and legs come from the offset
            ' shape.
            Case WindowTypes.knGothicWithBottomRadius
                Dim cutLength As New BaseGrilleStructure
                cutLength.DrawToCutLength = True
                cutLength.DrawGrilleBars = True
                cutLength.BarThickness = 0.5
                cutLength.CopingStartPoint = DivisionStartPointEnum.knParallelToGlass
                cutLength.CopingOffsetHead = joineryI.LightSpeedHeightOffset
                cutLength.CopingOffsetSill = joineryI.LightSpeedHeightOffset
                cutLength.CopingOffsetSide = joineryI.LightSpeedWidthOffset
                GrillePatternHelperFunctions.GetCutLengthGlass(oGlass, cutLength)
                If Not IsNothing(cutLength.Glass) Then
                    DOSegments = cutLength.Glass.DOSegments
                End If
        End Select
        ' Each arc overwrites SpringBarRadius, so the last arc in the list wins. Line segments
        ' whose angle rounds to π/2 or 3π/2 count as vertical legs whichever way they run.
        ' Rounding to 4 and then 3 places absorbs float noise: an angle of 1.57079 becomes 1.5708,
        ' then 1.571, which matches π/2.
        For Each seg As ISegment In DOSegments
            If seg.SegmentType = SegmentTypes.knArcSegment Then
                SpringBarRadius = CType(seg, RadiusSegment).Radius
            ElseIf seg.SegmentType = SegmentTypes.knLineSegment Then
                UpperLeg = seg
                If Round(Round(SharedLibrary.DrawingHelpers.GetAngle(UpperLeg), 4), 3) = Round(Round(Math.PI / 2, 4), 3) Or Round(Round(SharedLibrary.DrawingHelpers.GetAngle(UpperLeg), 4), 3) = Round(Round(3 * Math.PI / 2, 4), 3) Then
                    If IsNothing(FirstLowerLeg) Then
                        FirstLowerLeg = UpperLeg
                    End If
                    ' When several vertical legs exist, the shortest one is kept as the lower leg.
                    If UpperLeg.Length < FirstLowerLeg.Length Then
                        FirstLowerLeg = UpperLeg
                    End If
                End If
            End If
        Next
        If SpringBarRadius = 0 And oGlass.GlassShape = WindowTypes.knRectangular Then
            SpringBarRadius = SubWide / 2 + HeightOffset
        End If

LowerLegCheck:

        ' Out-to-out height and width feed only the vertical oval formula. Both stay zero when no
        ' out-to-out height is recorded.
        If Not oWindow.Dimensions.FindByType(MeasurementTypes.knHeightOutToOut) Is Nothing Then
            OutToOutHeight = oWindow.Dimensions.FindByType(MeasurementTypes.knHeightOutToOut).Value
            OutToOutWidth = oWindow.Dimensions.FindByType(MeasurementTypes.knWidthOutToOut).Value
        ElseIf Not oWindow.Dimensions.FindByType(MeasurementTypes.knHeightOutToOut) Is Nothing Then
            OutToOutHeight = oWindow.Dimensions.FindByType(MeasurementTypes.knHeightOutToOut).Value
            OutToOutWidth = oWindow.Dimensions.FindByType(MeasurementTypes.knWidthOutToOut).Value
        End If
        Select Case oGlass.GlassShape
            Case WindowTypes.knGothicWithBottomRadius
                ' The arc at inset radius R−h, cut at half width w/2, rises Sqrt((R−h)²−(w/2)²)
                ' above its centre; the rest of the expression shifts that by the lower allowance
                ' and one bar. Example: R=2, h=0, w=2, allowance+LowerRect=1.5 and bar 0.05 give
                ' 1.732−0.5−0.05=1.182. If w/2 exceeds R−h, Sqrt returns NaN.
                GrilleSprBarCutLoc = Sqrt((SpringBarRadius - HeightOffset) ^ 2 - (SubWide / 2) ^ 2) - ((SpringBarRadius - HeightOffset) - (allowance + LowerRect)) - Grilleapp.BarThickness
                ' A vertical leg found in the scan takes priority: the bar sits one thickness
                ' below the leg's end point.
                If Not IsNothing(FirstLowerLeg) Then
                    GrilleSprBarCutLoc = FirstLowerLeg.EndY - Grilleapp.BarThickness
                End If
            Case WindowTypes.knQuatrefoil
                GrilleSprBarCutLoc = window.StartY + LowerRectHeight

            Case WindowTypes.knVerticalOvalComponent
                ' The oval arc is evaluated at a horizontal offset of window width plus out-to-out
                ' height less the opening's inset. The result is reduced by the out-to-out width
                ' and one bar, then placed from window.StartY. An offset larger than the radius
                ' makes Sqrt return NaN.
                GrilleSprBarCutLoc = window.StartY + CSng(Sqrt((SpringBarRadius - HeightOffset) ^ 2 - (window.Width + OutToOutHeight - (DOStartX - window.StartX)) ^ 2) - OutToOutWidth) - Grilleapp.BarThickness
            Case WindowTypes.knRectangular
                ' Shapes not listed here leave the cut location at zero.
                GrilleSprBarCutLoc = allowance + LowerRect + window.StartY

        End Select

        ' The cut location is converted to a height from window.StartY. Trefoil and quatrefoil use
        ' it as is; other shapes add half a bar to reach the bar centre. For example, a cut at 1.2
        ' with bar 0.05 and StartY 0.1 gives 1.125.
        Select Case oGlass.GlassShape
            Case WindowTypes.knQuatrefoil, WindowTypes.knTrefoil
                LowerRectHeight = GrilleSprBarCutLoc - window.StartY
            Case Else
                LowerRectHeight = GrilleSprBarCutLoc + Grilleapp.BarThickness / 2 - window.StartY
        End Select

        ' Height of each space above the springline: the cut location, less one bar between each
        ' pair of spaces, divided by BarsHigh. For example, 1.2 with three spaces and bar 0.05
        ' gives 1.1/3 ≈ 0.367. A numhigh of zero gives Infinity for these Single values, not an
        ' exception.
        YLocation = ((GrilleSprBarCutLoc - LightSpeedOffset) - (BarsHigh - 1) * Grilleapp.BarThickness) / BarsHigh

        ' The multiplier is set only for these shapes; any other shape leaves it at zero, so the
        ' comparison below cannot trigger for them.
        Select Case Shape
            Case WindowTypes.knGothicWithBottomRadius, WindowTypes.knVerticalOvalComponent
                EyeBrowAdjust = joineryI.EyebrowMultiplier
            Case WindowTypes.knQuatrefoil, WindowTypes.knTrefoil
                EyeBrowAdjust = joineryI.EyebrowMultiplier
        End Select
        Select Case Shape
            Case WindowTypes.knGothicWithBottomRadius, WindowTypes.knVerticalOvalComponent, WindowTypes.knQuatrefoil
                ' Space available below the springline for each gap between mitered bars, measured
                ' up to the top of the lower-rectangle zone.
                LowerRectBarSpacing = ((window.StartY + allowance + LowerRect) - GrilleSprBarCutLoc - Grilleapp.BarThickness - Grilleapp.BarThickness * miteredbars) / (miteredbars + 1)
                ' If the scaled upper spacing would exceed the lower one, the LowerRect height is
                ' shared again across weighted spaces. YofPreviousBar is then the centre of the
                ' top bar from window.StartY, and the smaller of the two heights is kept.
                If YLocation * EyeBrowAdjust > LowerRectBarSpacing Then
                    GrilleSprBarCutLoc = allowance + LowerRect
                    YLocation = ((LowerRect - ((BarsHigh + miteredbars) * Grilleapp.BarThickness)) / (BarsHigh + (miteredbars + 1) * EyeBrowAdjust))
                    YofPreviousBar = allowance + (YLocation * BarsHigh) + (Grilleapp.BarThickness * (BarsHigh - 1)) + (Grilleapp.BarThickness / 2) - window.StartY
                    If YofPreviousBar < LowerRectHeight Then
                        LowerRectHeight = YofPreviousBar
                    End If

                End If
        End Select
        Return LowerRectHeight
    End Function
    ''' <summary>
    ''' Computes Basex and BaseTop.X relative to the window, then shifts both to absolute X by
    ''' adding window.StartX. A Basex of zero or less means "compute it here"; a positive value
    ''' passed in is kept and treated as window-relative.
    ''' </summary>
    Private Sub GetGothicPoints(ByVal oglass As Glass, ByVal BarXLoc() As Single, ByVal Cross As Boolean, ByRef Basex As Single, ByRef BaseTop As PointF, ByVal DistanceBetweenBaseX As Single, ByVal LeftArc As RadiusSegment, ByVal RightArc As RadiusSegment)
        Dim barthick As Single
        Dim ArcSeg As RadiusSegment
        barthick = Grilleapp.BarThickness
        Dim ArcLength As Single
        Dim TotalSpaces As Integer
        If Cross = True Then
            ArcSeg = RightArc
            ArcLength = 2
            If UBound(BarXLoc) + 1 >= 5 Then
                ArcLength = ArcLength + 1
            End If
            ' Facing lites anchor the cross bar on the opening edge away from the curve: the right
            ' edge when left-facing, the left edge when right-facing. BaseTop is then one spacing
            ' plus one bar inward.
            If window.Facing = FacingTypes.knLeftFacing Then
                If Basex <= 0 Then
                    Basex = oglass.DOStartX + oglass.DOWidth - window.StartX
                End If
                BaseTop.X = Basex - (DistanceBetweenBaseX) - barthick
            ElseIf window.Facing = FacingTypes.knRightFacing Then
                If Basex <= 0 Then
                    Basex = oglass.DOStartX - window.StartX
                End If
                BaseTop.X = Basex + (DistanceBetweenBaseX) + barthick

            Else
                If Basex <= 0 Then
                    ' A centred lite anchors on the bar just left of centre. Four bars (UBound 3)
                    ' give index 1, and five bars (UBound 4) also give index 1. A single bar gives
                    ' an index below zero, so it uses bar 0 and halves the spacing.
                    If UBound(BarXLoc) Mod 2 = 1 Then
                        Basex = BarXLoc((UBound(BarXLoc) - 1) / 2)

                    Else
                        If CInt(UBound(BarXLoc) / 2 - 1) < 0 Then
                            Basex = BarXLoc(0)
                            DistanceBetweenBaseX = DistanceBetweenBaseX / 2
                        Else
                            Basex = BarXLoc((UBound(BarXLoc) / 2) - 1)
                        End If
                    End If
                End If
                BaseTop.X = Basex + (DistanceBetweenBaseX) + barthick
            End If
        Else
            ' Side Support Bars.
            ArcSeg = LeftArc
            ' With one bar, BaseTop lies beyond the bar by half its distance from the opening's
            ' left edge. For example, a bar at 1.0 with the edge at 0.2 gives 1.4.
            If UBound(BarXLoc) = 0 Then
                If Basex <= 0 Then
                    Basex = BarXLoc(0)
                End If
                BaseTop.X = BarXLoc(0) + ((BarXLoc(0) - (oglass.DOStartX - window.StartX)) / 2) 'Location in or out
            Else
                If Basex <= 0 Then
                    ' With several bars, the base is the last bar in the left half: four bars give
                    ' index 1. BaseTop sits midway between that bar and the next one.
                    TotalSpaces = Floor((UBound(BarXLoc) + 1) / 2) - 1
                    Basex = BarXLoc(TotalSpaces)
                End If
                BaseTop.X = BarXLoc(TotalSpaces) + ((BarXLoc(TotalSpaces + 1) - BarXLoc(TotalSpaces)) / 2) 'Location in or out
            End If
        End If
        Basex = Basex + window.StartX
        BaseTop.X = BaseTop.X + window.StartX
    End Sub
    ''' <summary>
    ''' Reports whether any bar in the list starts within 1/128 foot of CheckValue on the chosen
    ''' axis. For example, 1.0 against a bar at 1.005 differs by 0.005 and counts as a duplicate. A
    ''' Nothing or empty list gives False. The axis is matched without regard to case; any other
    ''' axis string leaves both values at zero, so a non-empty list then reports a duplicate.
    ''' </summary>
    Private Function CheckforDuplicate(ByVal PrevGBlist As GrilleBarList, ByVal CheckValue As Single, ByVal CheckAxis As String) As Boolean
        'Expected Input Units are US Decimal Feet
        Dim oGB As GrilleBar
        Dim CheckAgainst As Single
        Dim BarValue As Single
        If IsNothing(PrevGBlist) Then Return False
        CheckforDuplicate = False

        For Each oGB In PrevGBlist
            Select Case UCase(CheckAxis)
                Case "X"
                    CheckAgainst = CheckValue
                    BarValue = oGB.DrawStartX
                Case "Y"
                    CheckAgainst = CheckValue
                    BarValue = oGB.DrawStartY
            End Select
            If Abs(CheckAgainst - BarValue) < 1 / 128 Then
                CheckforDuplicate = True
                Exit For
            End If
        Next
    End Function
    Public Overrides Sub GetGlassShape(ByVal SourceGlass As Glass, ByRef Shape As WindowTypes, ByRef Facing As FacingTypes)
        ' The base class runs first and its values are then overridden here. For a Nothing glass,
        ' whatever the base set is returned unchanged.
        MyBase.GetGlassShape(SourceGlass, Shape, Facing)
        If SourceGlass Is Nothing Then Exit Sub
        If SourceGlass.GlassShape = WindowTypes.knStandard Then
            Shape = window.WindowType
        Else
            Shape = SourceGlass.GlassShape
        End If
        If Shape = WindowTypes.knRectangular Then
            ' A rectangular lite can be narrowed by its "Rectangle Shape Type" answer, whose float
            ' value is used directly as the shape.
            If Not SourceGlass.Questions("Rectangle Shape Type") Is Nothing AndAlso Not SourceGlass.Questions("Rectangle Shape Type").CurrentAnswer Is Nothing Then
                If SourceGlass.Questions("Rectangle Shape Type").CurrentAnswer.BackendName <> "Unanswered" Then
                    Shape = SourceGlass.Questions("Rectangle Shape Type").CurrentAnswer.FloatValue
                End If
            End If
        End If
        Select Case Shape
            Case WindowTypes.knDiamond, WindowTypes.knTrapezoid, WindowTypes.knTriangle, WindowTypes.knQuarterCircle, _
            WindowTypes.knQuarterEllipse, WindowTypes.knBotRndOne45Corner, WindowTypes.knGothicNoCurvatureDirection, _
            WindowTypes.knVerticalOvalComponent, WindowTypes.knBotRndOneSquareCorner, WindowTypes.knVerticalOvalComponent2, _
            WindowTypes.knTrefoil, WindowTypes.knHexagon1, WindowTypes.knHexagon2, WindowTypes.knPentagon1, WindowTypes.knBeehive
                ' Asymmetric shapes in an outside-facing window take their facing from their side
                ' of the window centre. With StartX 0 and width 6, a glass starting at 2 is
                ' left-facing. Every other shape is treated as outside-facing.
                If window.Facing = FacingTypes.knOutsideFacing Then
                    If SourceGlass.StartX < window.StartX + (window.Width / 2) Then
                        Facing = FacingTypes.knLeftFacing
                    Else
                        Facing = FacingTypes.knRightFacing
                    End If
                Else
                    Facing = window.Facing
                End If
            Case Else
                Facing = FacingTypes.knOutsideFacing
        End Select
    End Sub
    ''' <summary>
    ''' Only the spacer glass is tested; with no spacer the corner is valid. The radius is reduced
    ''' by half the internal grille bar thickness when that is positive, and otherwise by half the
    ''' general bar thickness.
    ''' </summary>
    Private Function ValidateCornerGothic(ByVal barCenterX As Single, ByVal BarCenterY As Single, ByVal BarRadius As Single, ByVal CheckStart As Boolean, ByVal oGlass As Glass, ByVal oSpacerGlass As Glass, ByVal oSurroundGlass As Glass, ByRef JoineryI As JoineryInfoGothic) As Boolean
        Dim startGap As Single
        Dim validGlass As Boolean
        startGap = Grilleapp.BarThickness / 2
        validGlass = True
        If validGlass AndAlso Not IsNothing(oSpacerGlass) Then
            If JoineryI.InternalGrilles.BarThickness > 0 Then
                startGap = JoineryI.InternalGrilles.BarThickness / 2
            End If
            validGlass = ValidateCornerGothic(barCenterX, BarCenterY, BarRadius - startGap, CheckStart, oSpacerGlass)
        End If
        Return validGlass
    End Function
    ''' <summary>
    ''' A full circle (0 to 2π) of BarRadius around the bar centre is intersected with the vertical
    ''' daylight-opening edge: the left edge when CheckStart is set, the right edge otherwise. The
    ''' result depends on both connection points the helper returns. A Nothing glass gives False.
    ''' </summary>
    Private Function ValidateCornerGothic(ByVal barCenterX As Single, ByVal BarCenterY As Single, ByVal BarRadius As Single, ByVal CheckStart As Boolean, ByVal oGlass As Glass) As Boolean
        'Expected Input Units are US Decimal Feet
        Dim Pnt1 As Point = Nothing
        Dim Pnt2 As Point = Nothing
        Dim ValidGlass As Boolean
        Dim lineseg As LineSegment
        If Not IsNothing(oGlass) Then
            If CheckStart Then
                lineseg = New LineSegment(oGlass.DOStartX, oGlass.DOStartY, oGlass.DOStartX, oGlass.DOStartY + oGlass.DOHeight)
                Dim arcseg As New RadiusSegment(BarRadius, barCenterX, BarCenterY, 0, Math.PI * 2)

                DrawSurroundRoutines.GetLineRadiusConnectionPoints(lineseg, arcseg, Pnt1, Pnt2)
                If Not IsNothing(Pnt1) And Not IsNothing(Pnt2) Then
                    ValidGlass = True
                End If

            Else
                lineseg = New LineSegment(oGlass.DOStartX + oGlass.DOWidth, oGlass.DOStartY, oGlass.DOStartX + oGlass.DOWidth, oGlass.DOStartY + oGlass.DOHeight)
                Dim arcseg As New RadiusSegment(BarRadius, barCenterX, BarCenterY, 0, Math.PI * 2)
                DrawSurroundRoutines.GetLineRadiusConnectionPoints(lineseg, arcseg, Pnt1, Pnt2)
                If Not IsNothing(Pnt1) And Not IsNothing(Pnt2) Then
                    ValidGlass = True
                End If
            End If
        End If
        Return ValidGlass
    End Function
    Private Sub GetCSNumDLO(ByVal oGlass As Glass, ByRef numWide As Integer, ByRef NumHigh As Integer, ByVal joinery As BasePatternLibrary.JoineryInfo)
        Dim lowerRectQ As Question = oGlass.Questions("Lower Rectangle Pattern")
        Dim PhantomSpringBar As Boolean
        ' A visible lower-rectangle question whose answer contains "Phantom" counts as a
        ' springline bar even though the answer is not "Yes".
        If Not IsNothing(lowerRectQ) AndAlso lowerRectQ.Visible = True AndAlso InStr(lowerRectQ.CurrentStringValue, "Phantom") > 0 Then
            PhantomSpringBar = True
        End If
        numWide = oGlass.Questions("Number Wide").CurrentFloatValue
        NumHigh = oGlass.Questions("Number High").CurrentFloatValue
        ' Counting from the outside reference adds one division across the width.
        If joinery.WideHighReference = BasePatternLibrary.WideHighReference.knOutside Then
            numWide = numWide + 1
        End If

        ' VB evaluates And before Or, so this reads as (visible "Yes") Or phantom. For example,
        ' Number High 2 with a visible "Yes" becomes 3.
        If Not oGlass.Questions("Lower Rectangle Pattern") Is Nothing AndAlso (oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" And oGlass.Questions("Lower Rectangle Pattern").Visible = True Or PhantomSpringBar) Then
            NumHigh = NumHigh + 1
        End If

    End Sub
    ''' <summary>
    ''' Updates answer visibility in a fixed order. Lower-rectangle answers are set first, then
    ''' validated and locked. Number Wide is then capped and given a minimum, Number High is capped
    ''' by shape, and the "0" answers are hidden last. Each step reads the visibility left by the
    ''' one before it.
    ''' </summary>
    Private Sub SetAnswerVisibility(ByVal oglass As Glass)
        Dim shape As WindowTypes
        Dim facing As FacingTypes
        Dim MinNumWide As Integer
        Dim maxvalue As Single
        Dim q As Question
        Dim ans As Answer
        Dim numwidehightmp As Single
        Dim segment As ISegment
        GetGlassShape(oglass, shape, facing)
        Dim JoineryI As JoineryInfoGothic
        Dim MaxDLO As Single
        Dim MinDistance As Single

        MinDistance = Grilleapp.MinDistance

        JoineryI = GetJoineryTypeForPatternGothic(oglass)
        Select Case shape
            ' Bottom-round shapes cannot hold a lower rectangle, so "Yes" is hidden and "No" is
            ' forced.
            Case WindowTypes.knBotRndTwoOpposingCorners, WindowTypes.knBotRndOne45Corner, WindowTypes.knBotRndOne45Corner2Lites, _
            WindowTypes.knBotRndOneSquareCorner, WindowTypes.knBotRndOneSquareCorner2Lites, WindowTypes.knBotRndTwo45Corners, _
            WindowTypes.knVerticalOvalComponent2, WindowTypes.knBotRndTwoSquareCorners, WindowTypes.knBotRndTwo45Corners2Lites
                'because a lower rectangle is not possible, we are altering the answer visibility since it is a turned on question
                oglass.Questions("Lower Rectangle Pattern").Answers("Yes").Visible = False
                oglass.Questions("Lower Rectangle Pattern").SetCurrentAnswerAndAnsweredBy( _
                oglass.Questions("Lower Rectangle Pattern").Answers("No"), AnsweredBy.Frontend)
            Case Else
                ' The phantom springline answer is hidden first and shown again only when the
                ' joinery allows it.
                If Not IsNothing(oglass.Questions("Lower Rectangle Pattern").Answers("No - With Phantom Springline")) Then
                    oglass.Questions("Lower Rectangle Pattern").Answers("No - With Phantom Springline").Visible = False
                    If JoineryI.PhantomSpringlineBarValid Then
                        oglass.Questions("Lower Rectangle Pattern").Answers("No - With Phantom Springline").Visible = True
                    End If
                End If
                If oglass.Questions("Lower Rectangle Pattern").Answers("Yes").Visible Then
                    Select Case oglass.GlassShape
                        Case WindowTypes.knDualOpposing2, WindowTypes.knGothicNoCurvatureDirection, WindowTypes.knGothicWithBottomRadius, WindowTypes.knVerticalOvalComponent, _
                        WindowTypes.knQuatrefoil, WindowTypes.knTrefoil, WindowTypes.knPentagon2
                            Dim numlegs As Integer
                            Dim uplegs As Integer
                            Dim legtop As LineSegment
                            uplegs = 0
                            numlegs = 0
                            ' Vertical opening legs (run under 0.00001) are counted. Any leg
                            ' shorter than the joinery minimum hides "Yes" at once. For example, a
                            ' leg of 0.3 against a minimum of 0.5 does so.
                            For Each segment In oglass.DOSegments
                                If segment.SegmentType = SegmentTypes.knLineSegment Then
                                    legtop = segment
                                    If Abs(legtop.StartX - legtop.EndX) < 0.00001 Then
                                        numlegs = numlegs + 1
                                        numwidehightmp = Sqrt(Pow(legtop.StartX - legtop.EndX, 2) + Pow(legtop.StartY - legtop.EndY, 2))
                                        If numwidehightmp < JoineryI.LowerRectangleMinimumDLOLegHeight Then
                                            oglass.Questions("Lower Rectangle Pattern").Answers("Yes").Visible = False
                                            GoTo SkipLowerRectangleCheck
                                        End If
                                    End If
                                End If
                            Next
SkipLowerRectangleCheck:
                            ' "Yes" stays visible only when exactly two vertical legs were
                            ' counted.
                            If oglass.Questions("Lower Rectangle Pattern").Answers("Yes").Visible = True Then
                                If numlegs = 2 Then
                                ElseIf oglass.DOSegments.Count >= uplegs Then
                                    oglass.Questions("Lower Rectangle Pattern").Answers("Yes").Visible = False
                                End If
                            End If
                    End Select
                End If
                ' A ladder-bar springline overrides the checks above and forces a lower rectangle.
                If Not IsNothing(oglass.Questions("Springline Type")) AndAlso oglass.Questions("Springline Type").CurrentStringValue = "Ladder Bar" Then
                    oglass.Questions("Lower Rectangle Pattern").Answers("Yes").Visible = True
                    oglass.Questions("Lower Rectangle Pattern").Answers("No").Visible = False
                End If
        End Select
        GrillePatternHelperFunctions.ValidateCurrentAnswer(oglass.Questions("Lower Rectangle Pattern"))
        ' With a single answer left, the question is locked so the user cannot change it.
        If oglass.Questions("Lower Rectangle Pattern").VisibleAnswerCount = 1 Then oglass.Questions("Lower Rectangle Pattern").Locked = True

        q = oglass.Questions("Number Wide")
        If q.Visible Then
            ' Answers above the count that fits the opening width at the minimum spacing are
            ' hidden. A current answer that becomes hidden moves to the largest allowed count. A
            ' non-positive maximum leaves every answer as it is.
            MaxDLO = GetMaxNum(oglass.DOWidth, MinDistance)
            If MaxDLO > 0 Then
                For Each ans In q.Answers
                    If ans.FloatValue > MaxDLO Then
                        ans.Visible = False
                        If q.CurrentFloatValue = ans.FloatValue Then q.SetCurrentAnswerAndAnsweredBy(q.Answers(CStr(MaxDLO)), AnsweredBy.Frontend)
                    Else
                        ans.Visible = True
                    End If
                Next
            End If
        End If
        'Determines the high and wide reference points before the max DLO's are made available to the customer
        If JoineryI.WideHighReference = BasePatternLibrary.WideHighReference.knFrame Then
            MinNumWide = 2
        ElseIf JoineryI.WideHighReference = BasePatternLibrary.WideHighReference.knOutside Then
            MinNumWide = 1
        End If
        ' Counts below the reference minimum are hidden: 2 for frame, 1 for outside, none
        ' otherwise. This runs whether or not the question is visible.
        For Each ans In q.Answers
            If ans.BackendName <> "Unanswered" Then
                If ans.FloatValue < MinNumWide Then ans.Visible = False
            End If
        Next

        q = oglass.Questions("Number High")
        If q.Visible Then
            ' The usable height comes from the sill thickness for most arched shapes. A
            ' bottom-radius gothic without one falls back to the opening top less half the glass
            ' width: DOStartY 0.1, DOHeight 4 and Width 2 with StartY 0 give 3.1. Unlisted shapes
            ' leave it at zero, so no cap applies.
            Select Case shape
                Case WindowTypes.knQuatrefoil
                    maxvalue = window.Dimensions.FindByType(MeasurementTypes.knSillThickness).Value
                    'Get max number high accounting for beed that exists at the head
                Case WindowTypes.knGothicWithBottomRadius
                    If Not IsNothing(window.Dimensions.FindByType(MeasurementTypes.knSillThickness)) Then
                        maxvalue = window.Dimensions.FindByType(MeasurementTypes.knSillThickness).Value
                    Else : maxvalue = oglass.DOStartY + (oglass.DOHeight - oglass.Width / 2) - window.StartY
                    End If
                Case WindowTypes.knPentagon2
                    maxvalue = window.Dimensions.FindByType(MeasurementTypes.knSillThickness).Value
                Case WindowTypes.knDualOpposing2
                    maxvalue = (oglass.StartY + (oglass.Height - (oglass.Width / 2))) - window.StartY
                Case WindowTypes.knTrefoil
                    maxvalue = window.Dimensions.FindByType(MeasurementTypes.knSillThickness).Value
                Case WindowTypes.knVerticalOvalComponent
                    maxvalue = window.Dimensions.FindByType(MeasurementTypes.knSillThickness).Value
                Case WindowTypes.knGothicNoCurvatureDirection
                    maxvalue = window.Dimensions.FindByType(MeasurementTypes.knSillThickness).Value
            End Select
            If maxvalue > 0 Then
                ' The height is trimmed by the opening's offset from the window, half a bar and
                ' the head light-speed offset before the count limit is found.
                maxvalue = maxvalue - (oglass.DOStartY - window.StartY) - Grilleapp.BarThickness / 2 - Grilleapp.LightSpeedOffsetHead 'and only for vertical

                MaxDLO = GetMaxNum(maxvalue, MinDistance)
                If MaxDLO > 0 Then
                    For Each ans In q.Answers
                        If ans.BackendName <> "Unanswered" Then
                            If ans.FloatValue > MaxDLO Then
                                ans.Visible = False
                            Else
                                ans.Visible = True
                            End If
                        End If
                    Next
                End If
            End If
        End If
        q = oglass.Questions("Number Wide")
        ' A count of zero is never offered; revalidating moves any current "0" answer to a visible
        ' one.
        If Not IsNothing(q) Then q.Answers("0").Visible = False : GrillePatternHelperFunctions.ValidateCurrentAnswer(q)
        q = oglass.Questions("Number High")
        If Not IsNothing(q) Then q.Answers("0").Visible = False : GrillePatternHelperFunctions.ValidateCurrentAnswer(q)
    End Sub
End Class
