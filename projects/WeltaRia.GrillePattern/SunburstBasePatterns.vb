' Builds grille bar geometry for sunburst-style glass. ApplySpringlineBars adds one horizontal
' springline bar to the layout's bar list. When the "Ladder Bar" springline type is chosen, it
' adds up to two shorter pieces instead, each ending at a vertical ladder bar placed beside a
' matched vertical line bar. GetScallopBarList turns consecutive scallop end points into arc bars.
' ValidateDistanceToScallop uses spoke angles and the chords between neighbouring end points to
' cap the "Distance to Scallop" question. DrawEllipticalBar builds an arc bar from one major
' radius and two minor corner radii, using one of three calculation methods, then fills segment
' lists for up to four bar layers.
Imports TormeVex
Imports ZALDETIA.Controls.RenderControl.Primes

Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

#Region "Bars"


    ''' <summary>
    ''' Nothing is added unless applylayoutProperties.SprLineBar is set. The bar to add is either
    ''' the stored original springline bar or a new horizontal line at the springline Y. For Prairie
    ''' and Ladder patterns it is dropped unless Horizontalbars mentions "Top". A "Ladder Bar"
    ''' answer can replace it with shortened pieces. The result is appended to
    ''' applylayoutProperties.oGBList.
    ''' </summary>
    Public Overridable Sub ApplySpringlineBars(ByVal oGlass As Glass, ByRef applylayoutProperties As ApplyLayoutPropertiesSunburst)
        Dim iG As Integer
        Dim SpokeGrilleBar As GrilleBar
        Dim AllSpokes As GrilleBarList
        Dim Para As JoineryInfoSunburst = Nothing

        ' The joinery info supplies the pattern type checked below and is passed on to every bar
        ' builder call.
        Para = GetJoineryTypeForPatternSunburst(oGlass)

        Dim SpokeBars As New GrilleBarList
        Dim SpringlineGrilleBar As GrilleBar

        If Not IsNothing(applylayoutProperties.SprLineBar) Then
            If Not IsNothing(applylayoutProperties.OrigSprLineBar) Then
                SpringlineGrilleBar = applylayoutProperties.OrigSprLineBar
            Else
                ' Angle 0 gives a horizontal line centred on half the window width, shifted by
                ' window.StartX into drawing coordinates.
                SpringlineGrilleBar = GetGrilleBarRoutines.GetLineGrilleBar(applylayoutProperties.WindowWidth / 2 + window.StartX, applylayoutProperties.SprLineBar.DrawStartY, 0, applylayoutProperties.BarThickness, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, Para)
            End If
            ' The pattern-type check runs after the bar is chosen, so a stored original bar is
            ' also discarded when "Top" is absent.
            If Para.PatternTypeInfo = PatternType.Prairie Or Para.PatternTypeInfo = PatternType.Ladder Then
                'horizontal bar top
                If InStr(applylayoutProperties.Horizontalbars, "Top") = 0 Then
                    SpringlineGrilleBar = Nothing
                End If
            End If

            If Not IsNothing(SpringlineGrilleBar) Then
                ' The question must exist. For Prairie and Ladder patterns it applies even when
                ' hidden; for other patterns it applies only when visible, because Or binds
                ' tighter than OrElse.
                If Not IsNothing(oGlass.Questions("Springline Type")) AndAlso (Para.PatternTypeInfo = PatternType.Prairie Or Para.PatternTypeInfo = PatternType.Ladder OrElse oGlass.Questions("Springline Type").Visible) Then
                    'logic for Ladder Bar option
                    If oGlass.Questions("Springline Type").CurrentStringValue = "Ladder Bar" Then
                        Dim LeftBar As GrilleBar = Nothing, LeftLadderBar As GrilleBar = Nothing, RightBar As GrilleBar = Nothing, RightLadderBar As GrilleBar = Nothing
                        ' Earlier vertical bars are used only to decide how many times each
                        ' candidate is tested. A line bar is tested once for every spoke that is a
                        ' different object from it, so a bar that is the only spoke is never
                        ' matched here.
                        AllSpokes = GetPreviousVerticalGrilleBars(oGlass, Para)
                        iG = 1
                        For Each GB As GrilleBar In applylayoutProperties.oGBList
                            If GB.GrilleBarType = GrilleBarTypes.Line Then
                                If AllSpokes.Count > 0 Then
                                    For Each CheckBar As GrilleBar In AllSpokes
                                        If Not (GB Is CheckBar) Then
                                            ' Left is matched first. Because of the ElseIf, a bar
                                            ' is tested against the right position only after the
                                            ' left bar is found or when "Left" is not requested.
                                            If IsNothing(LeftBar) And InStr(applylayoutProperties.VerticalBars, "Left") > 0 Then
                                                ' Both the bar's X relative to window.StartX and the
                                                ' configured ladder position are rounded to whole
                                                ' units, so 12.4 and 11.6 both become 12 and match.
                                                If GeneralMath.Round(GB.DrawStartX - window.StartX, 0, GeneralMath.RoundDirection.Nearest) = GeneralMath.Round(applylayoutProperties.BarXLoc(applylayoutProperties.iLeftLadderBar), 0, GeneralMath.RoundDirection.Nearest) Then
                                                    LeftBar = GB
                                                    iG = 1
                                                End If
                                            ElseIf InStr(applylayoutProperties.VerticalBars, "Right") > 0 AndAlso ((GeneralMath.Round(GB.DrawStartX - window.StartX, 0, GeneralMath.RoundDirection.Nearest) = GeneralMath.Round(applylayoutProperties.BarXLoc(applylayoutProperties.iRightLadderBar), 0, GeneralMath.RoundDirection.Nearest) And Not applylayoutProperties.RightToLeft) Or (GeneralMath.Round(GB.DrawStartX - window.StartX, 0, GeneralMath.RoundDirection.Nearest) = GeneralMath.Round(applylayoutProperties.BarXLoc(applylayoutProperties.iRightLadderBar), 0, GeneralMath.RoundDirection.Nearest) And applylayoutProperties.RightToLeft)) Then
                                                ' Both halves of the RightToLeft test compare the
                                                ' same rounded values, so the match depends only on
                                                ' "Right" being requested and the bar sitting at
                                                ' BarXLoc(iRightLadderBar). A later match overwrites
                                                ' an earlier one.
                                                RightBar = GB
                                            End If
                                        End If
                                    Next
                                Else
                                    ' With no earlier vertical bars, every line bar in oGBList is
                                    ' tested directly with the same left/right rules.
                                    If IsNothing(LeftBar) And InStr(applylayoutProperties.VerticalBars, "Left") > 0 Then
                                        If GeneralMath.Round(GB.DrawStartX - window.StartX, 0, GeneralMath.RoundDirection.Nearest) = GeneralMath.Round(applylayoutProperties.BarXLoc(applylayoutProperties.iLeftLadderBar), 0, GeneralMath.RoundDirection.Nearest) Then
                                            LeftBar = GB
                                            iG = 1
                                        End If
                                    ElseIf InStr(applylayoutProperties.VerticalBars, "Right") > 0 AndAlso ((GeneralMath.Round(GB.DrawStartX - window.StartX, 0, GeneralMath.RoundDirection.Nearest) = GeneralMath.Round(applylayoutProperties.BarXLoc(applylayoutProperties.iRightLadderBar), 0, GeneralMath.RoundDirection.Nearest) And Not applylayoutProperties.RightToLeft) Or (GeneralMath.Round(GB.DrawStartX - window.StartX, 0, GeneralMath.RoundDirection.Nearest) = GeneralMath.Round(applylayoutProperties.BarXLoc(applylayoutProperties.iRightLadderBar), 0, GeneralMath.RoundDirection.Nearest) And applylayoutProperties.RightToLeft)) Then
                                        RightBar = GB
                                    End If
                                End If
                            End If
                        Next

                        If Not IsNothing(LeftBar) Then
                            ' The ladder bar is vertical (angle PI/2) and sits one bar thickness
                            ' to the right of the matched bar. The springline piece starts at the
                            ' glass's DO left edge and is built with True and this ladder bar.
                            LeftLadderBar = GetGrilleBarRoutines.GetLineGrilleBar(oGlass, LeftBar.DrawStartX + applylayoutProperties.BarThickness, LeftBar.DrawStartY, CType(Math.PI / 2, Single), applylayoutProperties.BarThickness)
                            SpokeGrilleBar = GetGrilleBarRoutines.GetLineGrilleBar(oGlass.DOStartX, applylayoutProperties.SprLineBar.DrawStartY, 0, applylayoutProperties.BarThickness, True, LeftLadderBar, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, Para)
                            If Not IsNothing(SpokeGrilleBar) Then
                                SpokeBars.Add(SpokeGrilleBar)
                            End If
                        End If
                        If Not IsNothing(RightBar) Then
                            ' This ladder bar sits one thickness to the left of the matched right
                            ' bar. The piece starts at the ladder bar's X and is built with False,
                            ' mirroring the left case.
                            RightLadderBar = GetGrilleBarRoutines.GetLineGrilleBar(oGlass, RightBar.DrawStartX - applylayoutProperties.BarThickness, RightBar.DrawStartY, CType(Math.PI / 2, Single), applylayoutProperties.BarThickness)
                            SpokeGrilleBar = GetGrilleBarRoutines.GetLineGrilleBar(RightLadderBar.DrawStartX, applylayoutProperties.SprLineBar.DrawStartY, 0, applylayoutProperties.BarThickness, False, RightLadderBar, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, Para)
                            If Not IsNothing(SpokeGrilleBar) Then
                                SpokeBars.Add(SpokeGrilleBar)
                            End If
                        End If
                    End If
                End If
                'end logic for Ladder Bar

                If SpokeBars.Count = 0 Then
                    ' Either the full springline bar or the shortened pieces are added, never
                    ' both, so a ladder answer with no matched bars falls back to the full bar.
                    applylayoutProperties.oGBList.Add(SpringlineGrilleBar)
                Else
                    applylayoutProperties.oGBList.AddRange(SpokeBars)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' N end points give N-1 chords, each a candidate scallop arc. ScallopO is the arc rise
    ''' (sagitta). When it is 0, it is taken as one seventh of the first chord, and being ByRef that
    ''' value is reused for later chords and handed back to the caller. DrawScallops needs an entry
    ''' for every chord and only picks which chords get a bar. Bar thickness comes from
    ''' Grilleapp.BarThickness, not from a parameter.
    ''' </summary>
    Private Function GetScallopBarList(ByVal ScallopEndX() As Single, ByVal ScallopEndY() As Single, ByRef ScallopO As Single, ByVal DrawScallops() As Boolean, ByVal oGlass As Glass, ByVal oSurroundGlass As Glass, ByVal oSpacerGlass As Glass, ByVal JoineryType As BasePatternLibrary.JoineryInfo) As GrilleBarList
        Dim iC As Integer
        Dim ScallopLength As Double
        Dim ScallopRadius As Single
        Dim ScallopList As New GrilleBarList

        For iC = 0 To UBound(ScallopEndX) - 1
            ' Chord length between consecutive end points, in double precision.
            ScallopLength = Math.Sqrt((ScallopEndX(iC) - ScallopEndX(iC + 1)) ^ 2 + (ScallopEndY(iC) - ScallopEndY(iC + 1)) ^ 2)
            If ScallopO = 0 Then ScallopO = CType(ScallopLength / 7.0, Single)
            ScallopRadius = CType((ScallopO ^ 2 + (ScallopLength / 2.0) ^ 2) / (2 * ScallopO), Single)
            If DrawScallops(iC) Then ScallopList.Add(GetGrilleBarRoutines.GetScallopGrilleBar(ScallopEndX(iC), ScallopEndY(iC), ScallopEndX(iC + 1), ScallopEndY(iC + 1), ScallopRadius, Grilleapp.BarThickness, oGlass, oSurroundGlass, oSpacerGlass, JoineryType))
        Next iC

        Return ScallopList
    End Function

    ''' <summary>
    ''' For each scallop end point, a line through it perpendicular to its spoke direction is
    ''' intersected with the perpendicular bisector of the chord to each neighbour. The distance
    ''' from that intersection to the end point, minus its distance to the chord midpoint, is a
    ''' candidate offset. The smallest candidate, if positive, caps the "Distance to Scallop"
    ''' question and is shown in its display name.
    ''' </summary>
    Private Sub ValidateDistanceToScallop(ByVal oGlass As Glass, ByVal SpokeBarList As GrilleBarList, ByVal ScallopEndX() As Single, ByVal ScallopEndY() As Single)
        'Scallop Offset
        Dim MinimumOffset As Single

        Dim GlassShape As WindowTypes, FacingType As FacingTypes
        ' The first and last end points have no spoke to read, so they use these fixed angles: 0
        ' and PI by default, widened or halved per shape below.
        Dim LowRadian As Double = 0, UpperRadian As Double = Math.PI
        Dim NewOffset As Single
        Dim iTemp As Integer
        Dim iSpoke As Integer

        ' GetGlassShape fills FacingType ByRef. The Select switches on oGlass.GlassShape, and
        ' FacingType decides which end becomes PI/2.
        GetGlassShape(oGlass, GlassShape, FacingType)
        Select Case oGlass.GlassShape
            Case WindowTypes.Eyebrow_Tall_Left, WindowTypes.Eyebrow_Tall_Right
                UpperRadian = Math.PI * 2
            Case WindowTypes.Sunburst, WindowTypes.Sunburst_45Right, WindowTypes.Bullseye, WindowTypes.Sunburst_Left, WindowTypes.Lancet_Split, WindowTypes.Springline_Curved_Left
                If FacingType = FacingTypes.BarrelLeft Then LowRadian = Math.PI / 2 Else UpperRadian = Math.PI / 2
        End Select

        ' The X and Y arrays must have the same upper bound; otherwise the question is left
        ' untouched.
        If UBound(ScallopEndX) = UBound(ScallopEndY) Then
            For iC As Integer = 0 To UBound(ScallopEndX)
                Dim dX, dY As Double, AngleRadian As Double = 0
                If iC = 0 Then
                    AngleRadian = LowRadian
                ElseIf iC = UBound(ScallopEndX) Then
                    AngleRadian = UpperRadian
                Else
                    ' Interior points take the direction of the nearest spoke. True means the
                    ' nearest end was a start point, so the angle is measured from the spoke's end
                    ' to its start; otherwise the bar-based GetAngle overload is used.
                    If GetClosestSpoke(SpokeBarList, New Point(ScallopEndX(iC), ScallopEndY(iC)), iSpoke) Then
                        AngleRadian = SharedLibrary.DrawingHelpers.GetAngle(CType(SpokeBarList.Item(iSpoke).DrawEndX, Double), CType(SpokeBarList.Item(iSpoke).DrawEndY, Double), CType(SpokeBarList.Item(iSpoke).DrawStartX, Double), CType(SpokeBarList.Item(iSpoke).DrawStartY, Double))
                    Else
                        AngleRadian = SharedLibrary.DrawingHelpers.GetAngle(SpokeBarList.Item(iSpoke))
                    End If
                End If

                ' Slope perpendicular to the spoke direction. At angle 0, Tan is 0 and the
                ' division gives infinity in double arithmetic, which the branches below handle.
                Dim SegmentSlope As Double = (-1) / Math.Tan(AngleRadian)
                ' Intercept b of y = m·x + b through the end point.
                Dim SegmentAxis As Double = ScallopEndY(iC) - SegmentSlope * ScallopEndX(iC)
                For LeftRight As Integer = 0 To 1
                    iTemp = -1
                    ' Pass 0 looks at the previous point and pass 1 at the next. The first and
                    ' last points each have only one neighbour, and iTemp stays -1 for the missing
                    ' side.
                    If LeftRight = 0 And Not iC = 0 Then
                        iTemp = iC - 1
                    ElseIf LeftRight = 1 And Not iC = UBound(ScallopEndX) Then
                        iTemp = iC + 1
                    End If
                    If iTemp >= 0 Then
                        Dim NextScallop As Point
                        ' Midpoint of the chord from this end point to the neighbour.
                        NextScallop = New Point(ScallopEndX(iC) + (ScallopEndX(iTemp) - ScallopEndX(iC)) / 2, ScallopEndY(iC) + (ScallopEndY(iTemp) - ScallopEndY(iC)) / 2)

                        Dim PslopeRadian As Double = SharedLibrary.DrawingHelpers.GetAngle(CType(ScallopEndX(iC), Double), CType(ScallopEndY(iC), Double), CType(ScallopEndX(iTemp), Double), CType(ScallopEndY(iTemp), Double))
                        ' The chord's perpendicular bisector runs through the midpoint with this
                        ' negative-reciprocal slope.
                        Dim PerpSlope As Double = (-1) / Math.Tan(PslopeRadian)
                        Dim PerpAxis As Double = NextScallop.Y - PerpSlope * NextScallop.X
                        ' A vertical line has no usable intercept, so x is fixed from the point
                        ' that line passes through and y is read off the other line.
                        If Double.IsInfinity(SegmentSlope) Then
                            dX = ScallopEndX(iC)
                            dY = PerpSlope * dX + PerpAxis
                        ElseIf Double.IsInfinity(PerpSlope) Then
                            dX = NextScallop.X
                            dY = SegmentSlope * dX + SegmentAxis
                        Else
                            ' Intersection of y = m1·x + b1 and y = m2·x + b2. For example, m1 =
                            ' 1, b1 = 0 and m2 = -1, b2 = 4 give x = (0 - 4) / (-2) = 2 and y =
                            ' (0·(-1) - 1·4) / (-2) = 2.
                            dX = (SegmentAxis - PerpAxis) / (PerpSlope - SegmentSlope)
                            dY = (SegmentAxis * PerpSlope - SegmentSlope * PerpAxis) / (PerpSlope - SegmentSlope)
                        End If
                        NewOffset = CalculateLength(Convert.ToSingle(dX), Convert.ToSingle(dY), ScallopEndX(iC), ScallopEndY(iC)) - CalculateLength(Convert.ToSingle(dX), Convert.ToSingle(dY), NextScallop.X, NextScallop.Y)
                        If MinimumOffset = 0 Then
                            MinimumOffset = NewOffset
                        ElseIf MinimumOffset > NewOffset Then
                            MinimumOffset = NewOffset
                        End If
                    End If
                Next LeftRight
            Next iC
            If MinimumOffset > 0 Then
                ' CInt rounds to the nearest 1/32. For example, 0.51 × 32 = 16.32 becomes 16, and
                ' 16 / 32 = 0.5.
                MinimumOffset = CInt(MinimumOffset * 32) / 32.0F
                ' The value is only lowered, never raised, and AnsweredBy.Program marks it as set
                ' by the program.
                If MinimumOffset < oGlass.Questions("Distance to Scallop").CurrentFloatValue Then
                    oGlass.Questions("Distance to Scallop").SetCurrentFloatValueAndAnsweredBy(MinimumOffset, AnsweredBy.Program)
                End If
                ' The label shows the allowed range with the rounded limit, for example "Distance
                ' to Scallop (0 to 0.5)".
                oGlass.Questions("Distance to Scallop").DisplayName = "Distance to Scallop (0 to " & MinimumOffset & ")"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks both ends of every spoke against the point. iRValue gets the index of the spoke that
    ''' owns the nearest end, and the return value is True when that nearest end is the start point.
    ''' Only strictly smaller distances replace the best, so ties keep the earlier spoke. For an
    ''' empty list, iRValue is unchanged and False is returned.
    ''' </summary>
    Private Function GetClosestSpoke(ByVal oSpokeList As GrilleBarList, ByVal oEndPoint As Point, ByRef iRValue As Integer) As Boolean
        Dim [iS] As Integer
        Dim iNewDistance As Single
        Dim GetEndX As Boolean = False
        ' -1 means no distance has been recorded yet; real distances are never negative.
        Dim iShortestDistance As Single = -1
        For [iS] = 0 To oSpokeList.Count - 1
            iNewDistance = CalculateLength(oSpokeList([iS]).DrawEndX, oSpokeList([iS]).DrawEndY, oEndPoint.X, oEndPoint.Y)
            If iShortestDistance = -1 Then
                iShortestDistance = iNewDistance
                iRValue = [iS]
                GetEndX = False
            ElseIf iNewDistance < iShortestDistance Then
                iShortestDistance = iNewDistance
                iRValue = [iS]
                GetEndX = False
            End If
            iNewDistance = CalculateLength(oSpokeList([iS]).DrawStartX, oSpokeList([iS]).DrawStartY, oEndPoint.X, oEndPoint.Y)
            If iShortestDistance = -1 Then
                iShortestDistance = iNewDistance
                GetEndX = True
            ElseIf iNewDistance < iShortestDistance Then
                iShortestDistance = iNewDistance
                iRValue = [iS]
                GetEndX = True
            End If
        Next
        Return GetEndX
    End Function

    ''' <summary>
    ''' Euclidean distance between two points, computed in double and narrowed to Single.
    ''' </summary>
    Private Function CalculateLength(ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single) As Single
        CalculateLength = CType(Math.Sqrt((x1 - x2) ^ 2 + (y1 - y2) ^ 2), Single)
    End Function

    ''' <summary>
    ''' Builds an arc bar whose top is one major-radius arc joined to a minor-radius corner arc at
    ''' each end. The centres and radii come from JoineryType.EllipticalCalculationMethod:
    ''' Proportion_from_Frame, Standard or RotatedPlyCurve. A four-pass loop then builds the segment
    ''' lists for the main, surround, internal and exterior layers from that same geometry.
    ''' </summary>
    Private Function DrawEllipticalBar(ByVal oGlass As Glass, ByVal DrawStartx As Single, ByVal DrawStarty As Single, ByVal BarWidth As Single, ByVal BarHeight As Single, ByVal Barthickness As Single, ByVal oSurroundGlass As Glass, ByVal oSpacerGlass As Glass, ByRef JoineryType As JoineryInfoSunburst, ByVal RadiusBarID As Integer, Optional ByVal SprLineBar As GrilleBar = Nothing) As GrilleBar
        Dim Hypotenuse As Single
        Dim HypotenuseAngleEllipse As Single
        Dim HypLeg As Single = 0 'the BarHeight subtracted from the radius of the Barwidth lift
        Dim X1 As Double
        Dim Y1 As Double
        Dim MinorRadius As Single
        Dim MajorRadius As Single
        Dim MajorRadiusAngle As Single
        Dim offset As Single
        Dim MajorRadiusCenterX As Double
        Dim MajorRadiusCenterY As Double
        Dim LeftX As Single
        Dim LeftY As Single
        Dim RightX As Single
        Dim RightY As Single
        Dim H As Double
        Dim RadiusArc1 As Double
        Dim BarRiseAtCenter As Single
        Dim NewGrilleBar As GrilleBar
        Dim EllipticalRatio As Single
        Dim RadiusLine As LineSegment
        Dim X2Line As LineSegment
        Dim CurrentBarThickness As Single
        Dim CurrentDrawStartY As Single
        Dim BarSegments As SegmentList
        Dim arc1 As DrawArc
        Dim arc2 As DrawArc
        Dim d1, d2 As Double
        Dim oSegment As ISegment
        Dim oEllipseBarOverrides As EllipticalBarOverrideSettings

        oEllipseBarOverrides = New EllipticalBarOverrideSettings

        ' Per-bar overrides are keyed by RadiusBarID. Static radii from them replace computed ones
        ' only when positive, and only in the proportion and rotated-ply methods.
        If JoineryType.EllipseBarOverrideSettings.ContainsKey(RadiusBarID) = True Then
            oEllipseBarOverrides = JoineryType.EllipseBarOverrideSettings(RadiusBarID)
        End If

        If JoineryType.EllipticalCalculationMethod = EllipticalCalculationOptions.Proportion_from_Frame Then 'proportional ellipse
            Dim orgDOWidth As Single
            Dim newDOWidth As Single
            Dim ProportionRatio As Single

            GetDOWidth(oGlass, window, newDOWidth, orgDOWidth, JoineryType)
            ' The frame's radii are scaled by how this bar's width compares to the original DO
            ' width. For example, a width of 30 against 60 gives 0.5, so a frame minor radius of
            ' 10 with offset 2 becomes 4.
            ProportionRatio = BarWidth / orgDOWidth

            MinorRadius = ProportionRatio * (window.Dimensions.Item("Frame Minor Radius").Value - JoineryType.EllipticalCalculation_Proportion_Offset)
            MajorRadius = ProportionRatio * (window.Dimensions.Item("Frame Major Radius").Value - JoineryType.EllipticalCalculation_Proportion_Offset)

            If oEllipseBarOverrides.StaticMajorRadius > 0 Then MajorRadius = oEllipseBarOverrides.StaticMajorRadius
            If oEllipseBarOverrides.StaticMinorRadius > 0 Then MinorRadius = oEllipseBarOverrides.StaticMinorRadius

            ' Minor centres sit one minor radius in from each end of the bar, at DrawStarty.
            LeftX = DrawStartx + MinorRadius
            LeftY = DrawStarty
            RightX = DrawStartx + BarWidth - MinorRadius
            RightY = DrawStarty

            MajorRadiusCenterX = DrawStartx + (BarWidth / 2)
            ' The major centre lies on the bar's centre line at distance R - r from each minor
            ' centre, so the arcs meet tangentially. For example, R = 20, r = 4 and a half width
            ' of 15 give dx = 11 and dy = √(256 - 121) ≈ 11.62. R - r must be at least dx, or Sqrt
            ' gets a negative argument.
            MajorRadiusCenterY = RightY - Math.Sqrt((MajorRadius - MinorRadius) ^ 2 - (RightX - MajorRadiusCenterX) ^ 2)
            ' Angle from the major centre to the right minor centre; with the numbers above,
            ' Acos(11 / 16) ≈ 0.81 rad.
            MajorRadiusAngle = CType(Math.Acos((RightX - MajorRadiusCenterX) / (MajorRadius - MinorRadius)), Single)

            NewGrilleBar = New GrilleBar
            NewGrilleBar.CenterX = CType(MajorRadiusCenterX, Single)
            NewGrilleBar.CenterY = CType(MajorRadiusCenterY, Single)

            ' The bar spans its full width around the major centre, and its ends sit at the glass
            ' DO top.
            NewGrilleBar.DrawEndX = CType(MajorRadiusCenterX + BarWidth / 2, Single)
            NewGrilleBar.DrawStartX = CType(MajorRadiusCenterX - BarWidth / 2, Single)
            NewGrilleBar.DrawStartY = oGlass.DOStartY
            NewGrilleBar.DrawEndY = oGlass.DOStartY
            NewGrilleBar.StartTouch = True
            NewGrilleBar.EndTouch = True

            NewGrilleBar.Radius = MajorRadius
            NewGrilleBar.GrilleBarType = GrilleBarTypes.Arc

        ElseIf JoineryType.EllipticalCalculationMethod = EllipticalCalculationOptions.Standard Then
            Dim HalfHypotenuse As Single
            Dim FaceRadian As Single
            Dim LengthRadian As Single
            Dim BendAngle As Single

            'calculations using the radius and arc steps are done here
            MinorRadius = BarWidth / 2

            'find the angle of the major arc from the rise of the ellipse
            MajorRadiusAngle = CType(Math.PI / 2 - Math.Atan((BarHeight / (BarWidth / 2))), Single)
            ' Example with width W = 40 and height H = 10: MajorRadiusAngle = PI/2 - Atan(0.5) ≈
            ' 1.107, HypotenuseAngleEllipse ≈ 0.464 and HypLeg = 20 - 10 = 10.
            Hypotenuse = CType(Math.Sqrt(MinorRadius ^ 2 + BarHeight ^ 2), Single)
            HypotenuseAngleEllipse = CType(Math.Abs(MajorRadiusAngle - Math.PI / 2), Single)

            HypLeg = BarWidth / 2 - BarHeight

            BarRiseAtCenter = Math.Abs(CType(Math.Sin(HypotenuseAngleEllipse - Math.PI / 2) * HypLeg, Single))
            If HypLeg < 0 Then
                BarRiseAtCenter = BarWidth / 2 + BarRiseAtCenter
            Else
                BarRiseAtCenter = BarWidth / 2 - BarRiseAtCenter
            End If

            Hypotenuse = CType(BarRiseAtCenter / Math.Cos(HypotenuseAngleEllipse), Single)

            'Calculate the Rise Angle in the rise triangle and the radian extension of the cutout with this calculation
            HalfHypotenuse = Hypotenuse / 2
            ' With half hypotenuse ≈ 6.18, FaceRadian ≈ 2.76 and LengthRadian ≈ 40 - 5.53 = 34.47.
            ' These give the point the radius line passes through.
            FaceRadian = CType(Math.Sin(HypotenuseAngleEllipse) * HalfHypotenuse, Single)
            LengthRadian = CType(BarWidth - Math.Cos(HypotenuseAngleEllipse) * HalfHypotenuse, Single)

            RadiusLine = GetLine(LengthRadian, FaceRadian, MajorRadiusAngle)
            X2Line = GetLine(0, 0, 0)
            ' The X of the connection point is the right minor centre measured from the bar start.
            ' Its mirror, BarWidth - X1, serves as both the left centre offset and the new minor
            ' radius.
            DrawSurroundRoutines.GetConnectionPoint(RadiusLine, X2Line, X1, Y1)
            RightX = CType(X1, Single)
            LeftX = CType(BarWidth - X1, Single)
            MinorRadius = LeftX
            LeftX = LeftX + DrawStartx
            RightX = RightX + DrawStartx

            BendAngle = CType(Math.Atan((BarHeight - MinorRadius) / ((BarWidth / 2) - MinorRadius)) * 2, Single)
            ' Major radius from the minor radius and the bend angle between the corner centres: R
            ' = r + (W/2 - r) / Sin(2·Atan((H - r) / (W/2 - r))). It needs H and W/2 to differ
            ' from r.
            MajorRadius = CType(MinorRadius + ((BarWidth / 2) - MinorRadius) / Math.Sin(Math.Atan((BarHeight - MinorRadius) / ((BarWidth / 2) - MinorRadius)) * 2), Single)

            ' The major centre is where lines from the two minor centres, at mirrored angles PI -
            ' a and a, meet. Only its Y is then shifted by DrawStarty, because the lines were
            ' built at Y = 0.
            RadiusLine = GetLine(LeftX, 0, CType(Math.PI - MajorRadiusAngle, Single))
            X2Line = GetLine(RightX, 0, MajorRadiusAngle)
            DrawSurroundRoutines.GetConnectionPoint(RadiusLine, X2Line, MajorRadiusCenterX, MajorRadiusCenterY)
            MajorRadiusCenterY = MajorRadiusCenterY + DrawStarty
            offset = 0
            LeftY = DrawStarty
            RightY = DrawStarty

            'add the middle bar
            NewGrilleBar = New GrilleBar
            NewGrilleBar.CenterX = CType(MajorRadiusCenterX, Single)
            NewGrilleBar.CenterY = CType(MajorRadiusCenterY, Single)

            NewGrilleBar.DrawEndX = CType(MajorRadiusCenterX + BarWidth / 2, Single)
            NewGrilleBar.DrawStartX = CType(MajorRadiusCenterX - BarWidth / 2, Single)

            ' With a positive top-of-shape-to-DO distance, the bar ends follow DrawStarty;
            ' otherwise they sit at the glass DO top.
            Dim mr As WeltaRia.Dimension = window.Dimensions.FindByType(MeasurementTypes.Distance_from_top_of_shape_to_DO)
            If Not mr Is Nothing AndAlso mr.Value > 0 Then
                NewGrilleBar.DrawStartY = DrawStarty
                NewGrilleBar.DrawEndY = DrawStarty
            Else
                NewGrilleBar.DrawStartY = oGlass.DOStartY
                NewGrilleBar.DrawEndY = oGlass.DOStartY
            End If
            NewGrilleBar.StartTouch = True
            NewGrilleBar.EndTouch = True

            NewGrilleBar.Radius = MajorRadius
            NewGrilleBar.GrilleBarType = GrilleBarTypes.Arc

        ElseIf JoineryType.EllipticalCalculationMethod = EllipticalCalculationOptions.RotatedPlyCurve Then
            Dim HalfHypotenuse As Double

            ' Ratio of this bar's width to the full DO width, used to scale the ply-curve
            ' extension.
            EllipticalRatio = BarWidth / oGlass.DOWidth

            'First, get the PlyRadius and PlyCenterY from the DO
            Dim oCurSeg As RadiusSegment = Nothing
            ' The first arc segment of the glass DO provides the ply centre. Later arc segments
            ' are ignored.
            For Each oSegment In oGlass.DOSegments
                If oSegment.SegmentType = SegmentTypes.Arc Then
                    oCurSeg = CType(oSegment, RadiusSegment)
                    Exit For
                End If
            Next

            'we need to figure out how much to extend the DO radius down to connect up with our bar intersection point on the DO arc
            Dim PlyCurveAdjuster As Single = DrawStarty - oCurSeg.CenterY

            ' A DrawStarty above the ply centre gives no extension.
            If PlyCurveAdjuster < 0 Then PlyCurveAdjuster = 0
            'now scale it appropriately (the DO radius is based on the FrameWidth not the BarWidth)
            PlyCurveAdjuster = PlyCurveAdjuster * EllipticalRatio

            ' Distance from a bar end to the top middle of the rise, with the rise extended by the
            ' scaled ply adjustment.
            HalfHypotenuse = Math.Sqrt((BarWidth / 2) ^ 2 + (BarHeight + PlyCurveAdjuster) ^ 2)
            Dim BarSpannedByRadian As Double = (HalfHypotenuse - BarWidth / 2 + BarHeight + PlyCurveAdjuster) * HalfHypotenuse

            ' Example with W = 40, H = 10 and no adjustment: HalfHypotenuse ≈ 22.36,
            ' BarSpannedByRadian ≈ 12.36 × 22.36 ≈ 276.4, r ≈ 6.91, and then R ≈ (40 × 3.09 + 100)
            ' / 6.18 ≈ 36.18.
            MinorRadius = CType(BarSpannedByRadian / BarWidth, Single)
            MajorRadius = CType(((BarWidth * (BarWidth / 4 - MinorRadius)) + (BarHeight + PlyCurveAdjuster) ^ 2) / (2 * (BarHeight + PlyCurveAdjuster - MinorRadius)), Single)

            If oEllipseBarOverrides.StaticMajorRadius > 0 Then MajorRadius = oEllipseBarOverrides.StaticMajorRadius
            If oEllipseBarOverrides.StaticMinorRadius > 0 Then MinorRadius = oEllipseBarOverrides.StaticMinorRadius

            ' Twice the angle at the major centre subtended by the offset of a minor centre. X1 is
            ' the distance between the major and minor centres (R - r), and Y1 is the distance
            ' from the major centre to a bar end.
            Dim InsideBarAngle As Double = Math.Atan2(BarWidth / 2 - MinorRadius, MajorRadius - BarHeight + PlyCurveAdjuster) * 2
            X1 = MajorRadius - MinorRadius
            Y1 = Math.Sqrt((BarWidth / 2) ^ 2 + (MajorRadius - BarHeight) ^ 2)

            ' The correction H uses the law of cosines on the triangle of major centre, minor
            ' centre and bar end. It only applies when the ply extension is positive, so without
            ' it the major arc spans the whole InsideBarAngle.
            If PlyCurveAdjuster > 0 Then
                H = CType(InsideBarAngle / 2 - Math.Asin(BarWidth / (2 * Y1)) + Math.Acos((Y1 ^ 2 + X1 ^ 2 - CType(MinorRadius ^ 2, Double)) / (2 * Y1 * X1)), Double)
            Else
                H = 0
            End If

            RadiusArc1 = InsideBarAngle - 2 * H

            'Save the angle from the rotation start of the bar to the beginning of the second radius
            MajorRadiusAngle = CType((Math.PI - RadiusArc1) / 2, Single)
            'find the center X coordinate of the bar spring line that is both on the arc on the right and the left
            MajorRadiusCenterX = oGlass.DOStartX + oGlass.DOWidth / 2
            ' The major centre is centred on the DO and sits one major radius below the bar's top
            ' point (DrawStarty + BarHeight - R); in the example, 10 - 36.18 ≈ -26.18 relative to
            ' DrawStarty.
            MajorRadiusCenterY = DrawStarty + BarHeight - MajorRadius

            Dim arcPoints As System.Drawing.PointF
            Dim barPoints As System.Drawing.PointF
            Dim MinorCenterX As Single
            Dim MinorCenterY As Single

            ' Circle arc1 has radius r around the bar's left end, and circle arc2 has radius R - r
            ' around the major centre. Their intersections are the candidate left minor centres.
            arc1 = New DrawArc(oGlass.DOStartX + oGlass.DOWidth / 2 - BarWidth / 2, DrawStarty, MinorRadius, 0, 359.99F, 0, System.Drawing.Color.Black, 0)
            arc2 = New DrawArc(CType(MajorRadiusCenterX, Single), CType(MajorRadiusCenterY, Single), CType(X1, Single), 0, 359.99F, 0, System.Drawing.Color.Black, 0)

            PrimeHelper.DoTheyIntersect(arc1, arc2, barPoints, arcPoints, CType(HalfHypotenuse, Single))

            d1 = Geometry.Distance(barPoints, New System.Drawing.PointF(oGlass.DOStartX + oGlass.DOWidth / 2, DrawStarty))
            d2 = Geometry.Distance(arcPoints, New System.Drawing.PointF(oGlass.DOStartX + oGlass.DOWidth / 2, DrawStarty))

            ' Of the two intersection points, the one nearer the DO centre at DrawStarty becomes
            ' the left minor centre.
            If d1 < d2 Then
                MinorCenterX = barPoints.X
                MinorCenterY = barPoints.Y
            Else
                MinorCenterX = arcPoints.X
                MinorCenterY = arcPoints.Y
            End If

            LeftX = MinorCenterX
            LeftY = MinorCenterY
            ' The right centre mirrors the left about the DO centre. For example, DOStartX = 0,
            ' DOWidth = 60 and LeftX = 12 give RightX = 48.
            RightX = oGlass.DOStartX + oGlass.DOWidth - (LeftX - oGlass.DOStartX)
            RightY = LeftY

            NewGrilleBar = New GrilleBar
            NewGrilleBar.CenterX = CType(MajorRadiusCenterX, Single)

            NewGrilleBar.CenterY = CType(MajorRadiusCenterY, Single)

            Dim ylen, xlen As Single
            ' The bar ends sit at the springline bar's Y when one is given, otherwise at the DO
            ' top.
            If SprLineBar Is Nothing Then
                ylen = oGlass.DOStartY
            Else
                ylen = SprLineBar.DrawStartY
            End If

            ' Half-chord of the minor circle at that Y. It pushes each end outward from its minor
            ' centre to where the circle crosses ylen; for example, r = 6.91 and dy = 3 give about
            ' 6.22.
            xlen = CType(Math.Sqrt(MinorRadius ^ 2 - (ylen - MinorCenterY) ^ 2), Single)
            NewGrilleBar.DrawStartX = LeftX - xlen
            NewGrilleBar.DrawStartY = ylen

            NewGrilleBar.DrawEndY = ylen
            NewGrilleBar.DrawEndX = RightX + xlen

            NewGrilleBar.StartTouch = True
            NewGrilleBar.EndTouch = True

            NewGrilleBar.Radius = MajorRadius
            NewGrilleBar.GrilleBarType = GrilleBarTypes.Arc
        End If

        ' Pass 0 builds the main bar. Pass 1 runs only with surround glass and writes to the same
        ' list, so its segments replace pass 0's. Pass 2 fills the internal list, using the spacer
        ' glass when present or otherwise only a positive internal thickness. Pass 3 fills the
        ' air-space list for drawn exterior grilles with a positive thickness. Leave skips a pass.
        For I As Integer = 0 To 3
            Dim Leave As Boolean = False
            Select Case I
                Case 0
                    If SprLineBar Is Nothing Then
                        CurrentDrawStartY = oGlass.DOStartY
                    Else
                        CurrentDrawStartY = DrawStarty
                    End If
                    CurrentBarThickness = Barthickness
                Case 1
                    If Not oSurroundGlass Is Nothing Then
                        CurrentDrawStartY = DrawStarty
                        CurrentBarThickness = Barthickness
                    Else
                        Leave = True
                    End If
                Case 2
                    If Not oSpacerGlass Is Nothing Then
                        If Not SprLineBar Is Nothing Then
                            CurrentDrawStartY = DrawStarty
                        Else
                            CurrentDrawStartY = oSpacerGlass.DOStartY
                        End If

                        ' With spacer glass, a zero main thickness forces a zero internal
                        ' thickness too; otherwise the internal grille thickness is used.
                        If Barthickness > 0 Then
                            CurrentBarThickness = CType(JoineryType.InternalGrilles.BarThickness, Single)
                        Else
                            CurrentBarThickness = 0
                        End If
                    Else
                        If JoineryType.InternalGrilles.BarThickness > 0 Then
                            CurrentBarThickness = CType(JoineryType.InternalGrilles.BarThickness, Single)
                            CurrentDrawStartY = DrawStarty
                        Else
                            Leave = True
                        End If
                    End If
                Case 3
                    ' Exterior bars start at the exterior glass's DO top unless a springline bar
                    ' fixes the start at DrawStarty.
                    If JoineryType.ExteriorGrilles.DrawGrilleBars And JoineryType.ExteriorGrilles.BarThickness > 0 Then
                        If Not JoineryType.ExteriorGrilles.Glass Is Nothing Then
                            If Not SprLineBar Is Nothing Then
                                CurrentDrawStartY = DrawStarty
                            Else
                                CurrentDrawStartY = JoineryType.ExteriorGrilles.Glass.DOStartY
                            End If

                            CurrentBarThickness = CType(JoineryType.ExteriorGrilles.BarThickness, Single)
                        Else
                            CurrentBarThickness = CType(JoineryType.ExteriorGrilles.BarThickness, Single)
                            CurrentDrawStartY = DrawStarty
                        End If
                    Else
                        Leave = True
                    End If
            End Select
            If Not Leave Then
                '---------------------------------------------'
                'elliptic bar with calculated radius'
                '---------------------------------------------'
                BarSegments = New SegmentList
                ' Every pass reuses the same centres, radii and angle; only the start Y and the
                ' thickness change between layers.
                BarSegments = DrawEllipticalBarSegments(CurrentDrawStartY, New System.Drawing.PointF(CType(MajorRadiusCenterX, Single), CType(MajorRadiusCenterY, Single)), MajorRadius, New System.Drawing.PointF(LeftX, LeftY), New System.Drawing.PointF(RightX, RightY), MinorRadius, MajorRadiusAngle, CurrentBarThickness, 0)

                Select Case I
                    Case 0
                        NewGrilleBar.GrilleBarSegments = BarSegments
                    Case 1
                        NewGrilleBar.GrilleBarSegments = BarSegments
                    Case 2
                        NewGrilleBar.GrilleBarSegmentsInternal = BarSegments
                    Case 3
                        NewGrilleBar.GrilleBarSegmentsAirSpace = BarSegments
                End Select
            End If

        Next

        ' The returned bar carries the major radius and centre as an Arc-type bar, with the layer
        ' segment lists built above.
        Return NewGrilleBar
    End Function

#End Region

End Class
