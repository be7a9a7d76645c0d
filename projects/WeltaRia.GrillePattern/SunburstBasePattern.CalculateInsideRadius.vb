Imports System.Math
Imports CommonLibrary
Imports WeltaRia
Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

#Region "Enumerations"
    'Joinery Enumerations
#End Region



#Region "Local Variable Declarations"
#End Region

#Region "Structure Definitions"
#End Region

#Region "Collection Class Declarations"
#End Region

#Region "Procedures"
#End Region
#Region "Testing Stubs"

#End Region

#Region "Calculation Functions"
    'This function calculates the inside radius for the current glass. "oglass" is required
    'because if this function is called to calculate for lites, you cannot use "Window.DOStartX"
    'because it is not correct.
    Private Sub CalculateInsideRadius(ByVal oglass As Glass, ByRef ApplyLayoutProperties As ApplyLayoutPropertiesSunburst)
        ' The joinery settings are read only by the Round_Top_Rectangle branch.
        Dim JoineryInfo = GetJoineryTypeForPatternSunburst(oglass)
        With ApplyLayoutProperties
            Select Case .GlassShape
                Case WindowTypes.Rectangle
                Case WindowTypes.Quarter_Round
                    ' This value is kept only when no radius segment exists. Otherwise the
                    ' first radius segment replaces it.
                    .IRadius = Window.Width / 2 - (Window.Height - .DOEndY)
                    For Each oSegment As ISegment In .Segments
                        If oSegment.SegmentType = SegmentTypes.Radius Then
                            .IRadius = DirectCast(oSegment, RadiusSegment).Radius
                            Exit For
                        End If
                    Next oSegment
                Case WindowTypes.Half_Circle
                    If .GlassFacing = FacingTypes.Up Then
                        ' Upward facing measures across the whole width less both start
                        ' offsets. Other facings use the opening end X.
                        .IRadius = Sqrt((.DOStartY - .RPO) ^ 2 + (Window.Width - .RPO - .DOStartX * 2) ^ 2)
                    Else
                        .IRadius = Sqrt((.DOStartY - .RPO) ^ 2 + (.DOEndX - .RPO) ^ 2)
                    End If
                Case WindowTypes.Quarter_Gothic
                    ' The straight side is the glass height minus the half-width arch,
                    ' converted to window coordinates.
                    .TempSide = oglass.StartY + (oglass.Height - oglass.Width / 2!) - Window.StartY
                    .IRadius = .DOEndY - .TempSide
                Case WindowTypes.Quarter_Round_Reverse
                    ' Only TempSide is set from the window. If no radius segment exists,
                    ' IRadius keeps its value from entry.
                    .TempSide = Window.Height - Window.Width + .RPO
                    For Each oSegment As ISegment In .Segments
                        If oSegment.SegmentType = SegmentTypes.Radius Then
                            .IRadius = DirectCast(oSegment, RadiusSegment).Radius
                            Exit For
                        End If
                    Next
                Case WindowTypes.Round_Top_Rectangle
                    If Window.WindowType = WindowTypes.Rectangle Then
                        If oglass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                            ' The division height is split into Number High + Number Of Radius
                            ' Bars + 1 spaces. The arch takes the Number Of Radius Bars + 1
                            ' spaces at the top.
                            Dim num_radius_div As Integer = CInt(oglass.Questions("Number High").CurrentFloatValue + oglass.Questions("Number Of Radius Bars").CurrentFloatValue + 1)
                            Dim radius_div As Single
                            If JoineryInfo.DivisionType = DivisionType.Equal Then
                                ' Equal division ignores bar thickness. For example, DivHeight
                                ' 60, Number High 2 and 1 radius bar give 4 spaces of 15, so
                                ' the arch rise is 30.
                                radius_div = .DivHeight / num_radius_div
                                radius_div *= oglass.Questions("Number Of Radius Bars").CurrentFloatValue + 1
                            Else
                                ' The (num_radius_div - 1) bars are removed before splitting,
                                ' and the radius bars inside the arch portion are added back.
                                ' With the same example and BarThickness 1: (60 - 3) / 4 =
                                ' 14.25, then × 2 = 28.5, then + 1 = 29.5.
                                radius_div = (.DivHeight - Grilleapp.BarThickness * (num_radius_div - 1)) / num_radius_div
                                radius_div *= oglass.Questions("Number Of Radius Bars").CurrentFloatValue + 1
                                radius_div += Grilleapp.BarThickness * oglass.Questions("Number Of Radius Bars").CurrentFloatValue
                            End If
                            ' Capping the rise at half the width keeps the arch at most a
                            ' semicircle. At the cap, (w² + w²) / (2w) = w, so the radius
                            ' equals half the width.
                            If radius_div > .DivWidth / 2 Then
                                radius_div = .DivWidth / 2
                            End If
                            ' A circle through both ends of a chord has radius (halfChord² +
                            ' rise²) / (2 × rise). For example, DivWidth 40 and radius_div 10
                            ' give (400 + 100) / 20 = 25, and HeightO is then added.
                            .IRadius = ((.DivWidth / 2) ^ 2 + radius_div ^ 2) / (2 * radius_div) + .HeightO
                        Else 'No radius bars below head
                            ' A daylight opening taller than half its width holds a full
                            ' semicircle over straight sides. A shorter one holds only a
                            ' segment, so its height is the rise.
                            If oglass.DOHeight > oglass.DOWidth / 2 Then  'curved to horizontal line
                                .IRadius = oglass.DOWidth / 2 + (.HeightO)
                            Else  'curved to radius segment
                                .IRadius = ((oglass.DOWidth / 2) ^ 2 + (oglass.DOHeight) ^ 2) / (2 * oglass.DOHeight) + .HeightO
                            End If
                        End If
                    Else  'octagon
                        ' The frame radius is reduced by the distance between the window
                        ' height and the bottom of the opening.
                        .IRadius = Window.Dimensions("Frame Radius").Value - Window.Height + .DOEndY
                    End If
                Case WindowTypes.Octagon
                    For Each oSegment As ISegment In .Segments
                        If oSegment.SegmentType = SegmentTypes.Radius Then
                            .IRadius = DirectCast(oSegment, RadiusSegment).Radius
                            Exit For
                        End If
                    Next
                Case WindowTypes.Six_Sided_Equilateral_Top, WindowTypes.Six_Sided_Right_Quarter_Lancet_Top
                    For Each oSegment As ISegment In .Segments
                        If oSegment.SegmentType = SegmentTypes.Radius Then
                            .IRadius = DirectCast(oSegment, RadiusSegment).Radius
                            Exit For
                        End If
                    Next
                Case WindowTypes.Circle
                    .IRadius = (.DOEndY - .DOStartY) / 2
                Case WindowTypes.Quarter_Lancet_Reverse
                    ' The inside minor radius loses the same frame depth as the major radius.
                    ' For example, Major 50, Minor 30, Height 40 and DOEndY 38 give 48 and 28.
                    .IMjrRadius = Window.Dimensions("Frame Major Radius").Value - Window.Height + .DOEndY
                    .IMnrRadius = Window.Dimensions("Frame Minor Radius").Value - Window.Dimensions("Frame Major Radius").Value + (.IMjrRadius)
                Case WindowTypes.Six_Sided_Quarter_Lancet_RightTop
                    .IMjrRadius = Window.Dimensions("Frame Major Radius").Value - Window.Height + .DOEndY
                    .IMnrRadius = Window.Dimensions("Frame Minor Radius").Value - Window.Dimensions("Frame Major Radius").Value + .IMjrRadius
                    If oglass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                        .TempSide = Window.Dimensions("Frame Short Side").Value
                    End If
                Case WindowTypes.Quarter_Gothic_Reverse
                    .IMjrRadius = Window.Dimensions("Frame Major Radius").Value - Window.Height + .DOEndY
                    .IMnrRadius = Window.Dimensions("Frame Minor Radius").Value - Window.Dimensions("Frame Major Radius").Value + .IMjrRadius
                Case WindowTypes.Six_Side_Quarter_Gothic_Reverse_RightTop
                    .IMjrRadius = Window.Dimensions("Frame Major Radius").Value - Window.Height + .DOEndY
                    .IMnrRadius = Window.Dimensions("Frame Minor Radius").Value - Window.Dimensions("Frame Major Radius").Value + .IMjrRadius
                    If oglass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                        .TempSide = Window.Dimensions("Frame Short Side").Value
                    End If
                Case WindowTypes.Top_Undershot
                    .IMjrRadius = Window.Dimensions("Frame Major Radius").Value - Window.Height + .DOEndY
                    ' Here the minor radius is reduced by the width-side depth, not the
                    ' height-side depth.
                    .IMnrRadius = Window.Dimensions("Frame Minor Radius").Value - Window.Width + .DOEndX
                    .AMJR = 2 * Atan((Window.Height / 2 - Window.Dimensions("FRAME MINOR RADIUS").Value) / (Window.Width / 2 - Window.Dimensions("FRAME MINOR RADIUS").Value))
                    ' The major and minor arc angles are in radians and together make a
                    ' quarter turn.
                    .AMNR = PI / 2 - .AMJR

                Case WindowTypes.Frame_Radius
                    Dim XA As Single = 0, YA As Single = 0
                    ' The locals XA and YA hold angles in degrees. The .XA and .YA members set
                    ' below are distances, so the two are different values.
                    XA = 180 / PI * Atan(Window.Width / 2 / Window.Height)
                    ' The half chord over the frame radius gives the sine of half the arc
                    ' angle. The diagonal Sqrt((Width/2)² + Height²) must not exceed twice the
                    ' frame radius, or Asin has no real result.
                    YA = 90 - (180 / PI * Asin(Sqrt((Window.Width / 2) ^ 2 + (Window.Height) ^ 2) / 2 / Window.Dimensions("FRAME RADIUS").Value))
                    ' .XA and .YA place the frame arc centre relative to the window, with YA
                    ' measured from the window top.
                    .XA = Window.Dimensions("FRAME RADIUS").Value * Sin(((PI / 180) * (YA - XA)))
                    .YA = Window.Dimensions("FRAME RADIUS").Value * Cos(((PI / 180) * (YA - XA))) - Window.Height
                    .IRadius = Sqrt(((.XA + .DOEndX) - Window.Width / 2) ^ 2 + ((.YA + .DOStartY)) ^ 2)

                Case WindowTypes.Six_Sided_Frame_Radius_RightTop
                    Dim XA As Single = 0, YA As Single = 0
                    .TempSide = Window.Dimensions("FRAME SHORT SIDE").Value
                    ' This is the same construction as Frame_Radius, but only the height above
                    ' the short side forms the arched part.
                    XA = 180 / PI * Atan(Window.Width / 2 / (Window.Height - .TempSide))
                    YA = 90 - (180 / PI * Asin(Sqrt((Window.Width / 2) ^ 2 + (Window.Height - .TempSide) ^ 2) / 2 / Window.Dimensions("FRAME RADIUS").Value))
                    .XA = Window.Dimensions("FRAME RADIUS").Value * Sin(((PI / 180) * (YA - XA)))
                    .YA = Window.Dimensions("FRAME RADIUS").Value * Cos(((PI / 180) * (YA - XA))) - Window.Height
                    .IRadius = Sqrt(.XA ^ 2 + (.YA + .DOEndY) ^ 2)

                ' Unlisted shapes leave the radius fields untouched.
                Case Else
                    'not implemented

            End Select

            ' This runs for every shape, including Rectangle and unhandled shapes. There
            ' IRadius keeps whatever value it held on entry.
            .IRadLS = .IRadius - (oglass.DOStartY + oglass.DOHeight - Window.StartY) + (.DivStartY) + (.DivHeight)
            'outer rad - dist from the top of glass to to top of win + start of div + height of div
        End With

    End Sub

#End Region

#Region "Validation Functions"
    'This function is to be performed after the window is opened. Its primary goal is to set 
    'the joinery values in such a way as to prevent inconsistencies which could arise. Examples
    'of functionality which may occur here are: 
    '- limiting window specific spoke angle selection, 
    '- linking radius division types, 
    '- limitting eyebrow values just in case Parallel to head selection is inbedded in this step.
    '
    'Inbedded in the window line drawing code is a start point for code which can be used to over-
    'write any illegal entries. If the cross dividing functionality was over-written by a 
    'prev_instance.. save file then this could be set to equal one of the cross dividers. 
    'example: 
    'if .XDivType = crossdivtype.dont_register then
    '  .XDivType = crossdivtype.Belowcorner
    'End if

    'added code specific to setting the eyebrow correctly.. 

    Private Sub ValidateRadiusJoinerySetting(ByVal oGlass As Glass, ByRef ApplyLayoutProperties As ApplyLayoutPropertiesSunburst)

        Dim JoineryInfo As JoineryInfoSunburst = Nothing

        JoineryInfo = GetJoineryTypeForPatternSunburst(oGlass)

        With JoineryInfo

            ' The order of these steps matters because later steps override earlier ones. For
            ' example, Specified with a mismatched count becomes EqualArchLengths, and the
            ' shape check below may then force it to EqualAngle.
            Select Case .SpokeAngleType
                Case SpokeAngleType.Specified
                    ' With no static angle list, Specified is left as it is.
                    If Not IsNothing(.StaticSpokeAngles) Then
                        If ApplyLayoutProperties.NumSpokes <> .StaticSpokeAngles.Length Then
                            .SpokeAngleType = SpokeAngleType.EqualArchLengths
                        End If
                    End If
                ' Corner-based and arc-only spacing are kept only for Round_Top_Rectangle
                ' glass.
                Case SpokeAngleType.EqualArchLengthsFromCorner, SpokeAngleType.EqualArchLengthsFromBelowCorner, SpokeAngleType.EqualArchArcOnly
                    'the specified spoke angles cannot work if they are dynamic
                    If ApplyLayoutProperties.GlassShape <> WindowTypes.Round_Top_Rectangle Then
                        .SpokeAngleType = SpokeAngleType.EqualAngle
                    End If
            End Select

            ' If spokes are arrayed from inside the hub, the hub needs an opening. Any other
            ' hub falls back to standard spokes.
            Select Case .SpokeJoinery
                Case SpokeJoinery.Arrayed_From_Inside_Hub
                    ' if were arrayed from inside the hub the hub had better be open
                    Select Case ApplyLayoutProperties.HubType
                        Case HubTypes.OpenHub, HubTypes.SmallOpenHub
                            'Ok for any type of window
                        Case Else
                            .SpokeJoinery = SpokeJoinery.StandardSpoke
                    End Select
            End Select

            ' In a rectangular window, every glass shape except round top and six-sided
            ' equilateral is forced to EqualAngle, even Specified.
            If Window.WindowType = WindowTypes.Rectangle Then

                Select Case ApplyLayoutProperties.GlassShape
                    Case WindowTypes.Round_Top_Rectangle, WindowTypes.Six_Sided_Equilateral_Top
                        'any spokeangletype is legal
                    Case Else
                        'equal angle spokes, we will assume this is ok from a corner as well
                        .SpokeAngleType = SpokeAngleType.EqualAngle

                End Select
            End If

            'This is code to prevent specified angles for any window which is not an elliptical window.

            Select Case .SpokeAngleType
                ' A Specified type that survives to here is kept for every shape.
                Case SpokeAngleType.Specified
                Case Else
                    Select Case ApplyLayoutProperties.GlassShape
                        Case WindowTypes.Rectangle
                        Case WindowTypes.Quarter_Round
                            ' Quarter round, half circle, quarter gothic, quarter round
                            ' reverse and circle accept only equal angle spokes.
                            If Not .SpokeAngleType = SpokeAngleType.EqualAngle Then
                                .SpokeAngleType = SpokeAngleType.EqualAngle
                            End If
                        Case WindowTypes.Half_Circle
                            If Not .SpokeAngleType = SpokeAngleType.EqualAngle Then
                                .SpokeAngleType = SpokeAngleType.EqualAngle
                            End If
                        Case WindowTypes.Quarter_Gothic
                            If Not .SpokeAngleType = SpokeAngleType.EqualAngle Then
                                .SpokeAngleType = SpokeAngleType.EqualAngle
                            End If
                        Case WindowTypes.Quarter_Round_Reverse
                            If Not .SpokeAngleType = SpokeAngleType.EqualAngle Then
                                .SpokeAngleType = SpokeAngleType.EqualAngle
                            End If
                        Case WindowTypes.Round_Top_Rectangle
                            Select Case .SpokeAngleType
                                Case SpokeAngleType.EqualArchLengthsFromCorner, SpokeAngleType.EqualArchLengthsFromBelowCorner
                                    Select Case ApplyLayoutProperties.NumSpokes
                                        ' Corner-based spacing needs at least two spokes, so
                                        ' NumSpokes of 0 or 1 falls back to equal arch
                                        ' lengths.
                                        Case Is < 2 'too many spokes to fit in the corner
                                            .SpokeAngleType = SpokeAngleType.EqualArchLengths
                                        Case Else
                                            'ok from corner
                                    End Select

                                Case Else

                                    'OKaay

                            End Select
                        ' These shapes keep whichever non-Specified type earlier steps left.
                        Case WindowTypes.Octagon, WindowTypes.Six_Sided_Equilateral_Top, WindowTypes.Six_Sided_Right_Quarter_Lancet_Top
                        Case WindowTypes.Circle
                            If Not .SpokeAngleType = SpokeAngleType.EqualAngle Then
                                .SpokeAngleType = SpokeAngleType.EqualAngle
                            End If
                        Case WindowTypes.Quarter_Lancet_Reverse, WindowTypes.Six_Sided_Quarter_Lancet_RightTop, WindowTypes.Quarter_Gothic_Reverse, WindowTypes.Six_Side_Quarter_Gothic_Reverse_RightTop
                            ' ok
                        Case WindowTypes.Undershot, WindowTypes.Top_Undershot
                            'ok
                        Case WindowTypes.Frame_Radius, WindowTypes.Six_Sided_Frame_Radius_RightTop
                            'ok

                        Case Else
                            'illegal
                            'i think it is ok to prevent spokes from entry here

                    End Select
            End Select


            ' For eyebrow shapes, comparing to Nothing tests the enum's zero value. So the
            ' zero member is replaced along with Parallel_To_Head.
            Select Case ApplyLayoutProperties.GlassShape

                'This section is the eyebow radius code
                Case WindowTypes.Quarter_Lancet_Reverse, WindowTypes.Six_Sided_Quarter_Lancet_RightTop, WindowTypes.Quarter_Gothic_Reverse, WindowTypes.Six_Side_Quarter_Gothic_Reverse_RightTop
                    ' It appears with these windows that you need to either have a specific division or equal division
                    If (.EyebrowRadiusDivisionType = Nothing) Or (.EyebrowRadiusDivisionType = RadiusDivisionType.Parallel_To_Head) Then
                        'If the current value has no entry then set to equal division
                        .EyebrowRadiusDivisionType = RadiusDivisionType.EqualDivision
                    End If

                ' The octagon is cleaned only when Lower Rectangle Pattern is exactly "No".
                ' Any other answer keeps Parallel_To_Head.
                Case WindowTypes.Octagon
                    ' It appears with this window that you need to still check that the lower rectang. does not exist
                    ' If it exists then you will have parallel to head
                    If (oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "No") Then
                        If (.EyebrowRadiusDivisionType = Nothing) Or (.EyebrowRadiusDivisionType = RadiusDivisionType.Parallel_To_Head) Then
                            'If the current value has no entry then set to equal division
                            .EyebrowRadiusDivisionType = RadiusDivisionType.EqualDivision
                        End If
                    End If

                Case Else
                    ' No need to clean up for the other window types.

            End Select

        End With

    End Sub

#Region " Pattern Data Validation "

#End Region
#End Region

End Class
