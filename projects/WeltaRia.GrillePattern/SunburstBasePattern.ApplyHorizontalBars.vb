' Builds the horizontal grille bars for the lower rectangular area of a sunburst glass and sets
' the springline bar that separates that area from the rest of the pattern. All results go back
' through the ByRef layout properties object: SprLineBar, TempSide, BarYLoc, NumDivs and
' PrevRadiusBars may be rewritten, and new bars are appended to HorizontalBarList at the very end.
' The method first fixes the springline bar at the top of the lower area. It then fills BarYLoc
' from custom locations, from even or fixed divisions, or from bars returned by
' GetPreviousHorizontalGrilleBars, and optionally rounds the gaps. Finally it turns each location
' into a full-width bar, a pair of ladder segments or a replacement springline bar. Y locations in
' BarYLoc are kept relative to window.StartY and shifted back to absolute Y only when bars are
' built.
#Region "Imports statements"

Imports System.Collections.Generic
Imports WeltaRia.Pattern.PolygonPatternHelperFunctions
Imports WeltaRia.clsGrillePattern.EllipseClass
Imports WeltaRia.clsGrillePattern.GrillePatternHelperFunctions
Imports WeltaRia
Imports System.Math

#End Region

Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary

#Region "General Helper Functions for Applying Grille Patterns"

    ''' <summary>
    ''' applylayoutProperties is ByRef and is written throughout, so callers see the updated
    ''' springline bar, TempSide and bar lists after the call, even when no bars are added.
    ''' </summary>
    Public Overridable Sub ApplyHorizontalBars(ByVal oglass As Glass, ByRef applylayoutProperties As ApplyLayoutPropertiesSunburst)


        Dim rdiusLoc As Single
        Dim dStartY As Single = 0
        Dim dEndY As Single = 0
        Dim dStartX As Single = 0
        Dim dEndX As Single = 0
        Dim dWidth As Single = 0
        Dim i As Integer = 0
        Dim oldgrilleDivisionType As BasePatternLibrary.DivisionType
        Dim HorizbarList As New GrilleBarList
        Dim oHorizGrilleBar As GrilleBar = Nothing
        Dim templeftpt As Single = 0
        Dim dDivHt As Single = 0
        ' The joinery info is fetched once and then changed locally (VertToSpringline may be
        ' cleared below), so those changes steer only the rest of this call.
        Dim sjoineryInfo As JoineryInfoSunburst = GetJoineryTypeForPatternSunburst(oglass)

        ' Only the listed shapes with "Lower Rectangle Pattern" set to Yes give dWidth a positive
        ' value; for any other shape dWidth stays 0 and the whole springline step is skipped.
        Select Case applylayoutProperties.GlassShape

            Case WindowTypes.LComboGlass, WindowTypes.SComboGlass, WindowTypes.CombinationShape

                If UCase(oglass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue) = UCase("Yes") Then
                    dStartX = applylayoutProperties.DOStartX
                    dStartY = applylayoutProperties.TempSide
                    dEndX = applylayoutProperties.DOEndX
                    dEndY = applylayoutProperties.TempSide
                    dWidth = dEndX - dStartX

                End If

            ' For these shapes the division count comes from "Number High" and TempSide is
            ' recomputed before it is used as the springline Y.
            Case WindowTypes.BayGlass, WindowTypes.BowGlass, WindowTypes.GableGlass, WindowTypes.DiamondShape

                If UCase(oglass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue) = UCase("Yes") Then
                    applylayoutProperties.NumDivs = CInt(oglass.Questions.Item("Number High").CurrentFloatValue)
                    If sjoineryInfo.WideHighReference = BasePatternLibrary.WideHighReference.High Then
                    Else
                    End If

                    applylayoutProperties.TempSide = GetTempSide(oglass, window, sjoineryInfo)
                    dStartX = applylayoutProperties.DOStartX
                    dStartY = applylayoutProperties.TempSide
                    dEndX = applylayoutProperties.DOEndX
                    dEndY = applylayoutProperties.TempSide

                    ' With BHorzThrough the width is left at 0, so no springline bar is made here;
                    ' the lowest listed bar becomes the springline bar near the end of the method.
                    If Not applylayoutProperties.BHorzThrough Then
                        dWidth = dEndX - dStartX
                    End If
                End If
        End Select


        ' rdiusLoc starts at 0, so the loop keeps the largest positive custom Y location; if none
        ' is above 0, the springline Y stays at TempSide.
        If dWidth > 0 Then
            'Allow for specification of Springline Bar Location from the Custom Specify Locs
            If Not applylayoutProperties.SpecifyYLocs Is Nothing Then
                If UBound(applylayoutProperties.SpecifyYLocs) >= 0 Then
                    For i = 0 To UBound(applylayoutProperties.SpecifyYLocs)
                        If applylayoutProperties.SpecifyYLocs(i) > rdiusLoc Then
                            rdiusLoc = applylayoutProperties.SpecifyYLocs(i)
                        End If
                    Next
                    If rdiusLoc > 0 Then
                        dStartY = rdiusLoc
                        applylayoutProperties.TempSide = dStartY
                    End If
                End If
            End If


            ' Hub type decides whether the vertical bars still run to the springline: an open hub
            ' keeps the flag, a split hub clears it only on SComboGlass, and any other hub keeps
            ' it only when SpringlineBarOffset is greater than SPO.
            If sjoineryInfo.VertToSpringline Then
                Select Case oglass.Questions.Item("Hub Type").CurrentStringValue
                    Case "Open Hub"
                    Case "Split Hub"
                        Select Case applylayoutProperties.GlassShape
                            Case WindowTypes.SComboGlass
                                sjoineryInfo.VertToSpringline = False
                        End Select
                    Case Else
                        If sjoineryInfo.SpringlineBarOffset > sjoineryInfo.SPO Then


                        Else
                            sjoineryInfo.VertToSpringline = False
                        End If
                End Select
            End If

            ' The offset is applied after the hub check, so the springline bar is placed at
            ' TempSide (or the custom location) plus the offset, whatever the hub type.
            dStartY = dStartY + sjoineryInfo.SpringlineBarOffset

            '*************************************************************************************************
            If sjoineryInfo.PatternTypeInfo = PatternType.Prairie Or sjoineryInfo.PatternTypeInfo = PatternType.Ladder Then

                ' A zero springline thickness on L-combo Prairie or Ladder patterns means the bar
                ' built just below has no thickness unless the Horizontalbars text contains "Top".
                Select Case applylayoutProperties.GlassShape
                    Case WindowTypes.LComboGlass

                        If InStr(applylayoutProperties.Horizontalbars, "Top") = 0 Then
                            applylayoutProperties.SprBarThickness = 0
                        End If
                End Select
            End If

            '*************************************************************************************************

            '*****************************************************

            dWidth = 0
            ' The springline bar is centred horizontally on the glass and placed at absolute Y,
            ' which is why window.StartY is added to the relative dStartY.
            applylayoutProperties.SprLineBar = GetLineGrilleBar(oglass.StartX + oglass.Width / 2, dStartY + window.StartY, 0, applylayoutProperties.SprBarThickness, oglass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, sjoineryInfo)

            '*****************************************************

            If sjoineryInfo.VertToSpringline Then
                'allow for bar thickness to determine if the springline bar should align with the glass top or not
                If sjoineryInfo.SpringlineBarOffset < applylayoutProperties.BarThickness / 2 And sjoineryInfo.SpringlineBarOffset > -applylayoutProperties.BarThickness / 2 Then
                    'The springline bar aligns with the glass top
                Else
                    ' OrigSprLineBar is recorded only when the offset is at least half a bar
                    ' thickness away from the glass top, in either direction.
                    applylayoutProperties.OrigSprLineBar = applylayoutProperties.SprLineBar
                End If
            Else
                ' When vertical bars do not run to the springline, TempSide itself moves by the
                ' offset so later steps measure from the shifted springline.
                applylayoutProperties.TempSide += sjoineryInfo.SpringlineBarOffset
            End If
        End If

        If Not applylayoutProperties.SpecifyYLocs Is Nothing Then
            ' Arrays are reference types, so BarYLoc and SpecifyYLocs now share one array until
            ' BarYLoc is reassigned.
            applylayoutProperties.BarYLoc = applylayoutProperties.SpecifyYLocs
        End If

        ' Everything below, including rounding and bar creation, runs only for more than one
        ' division high or for through bars.
        If applylayoutProperties.NumHigh > 1 Or applylayoutProperties.BHorzThrough Then
            'Use these values to determine grille bar divisions (horizontal).
            applylayoutProperties.NumDivs = Convert.ToInt32(applylayoutProperties.NumHigh)

            'If the springlineBar is not supposed to align w/ the top of the glass
            'Then use the springlineBar's BOTTOM as the top of the divisions.  Actually,
            'If the springline's thickness is odd, then add .5 to align it
            'perfectly with the middle of the springlineBar BEWARE:  Reversing the StartY
            'and endY -- this is for the grilleTypes to set the 'BarYLoc properly
            If Not applylayoutProperties.SprLineBar Is Nothing Then
                ' With fixed divisions the bottom of the division area stops half a bar thickness
                ' short of the springline bar's DrawStartY; variable divisions run right up to it.
                If sjoineryInfo.DivisionType = BasePatternLibrary.DivisionType.Fixed Then
                    applylayoutProperties.TempEndY = applylayoutProperties.SprLineBar.DrawStartY - applylayoutProperties.BarThickness / 2
                Else
                    applylayoutProperties.TempEndY = applylayoutProperties.SprLineBar.DrawStartY
                End If
            Else
                ' With no springline bar, the divisions run to the bottom of the glass daylight
                ' opening.
                applylayoutProperties.TempEndY = oglass.DOStartY + oglass.DOHeight
            End If
            '********************************************
            'Set up the first grille bar, if not springlineBar
            ResetArray(applylayoutProperties.BarYLoc, 0)
            '*********************************************

            If Not applylayoutProperties.BHorzThrough Then
                'Set up an even division between the first and last grille

                If (InStr(oglass.Questions.Item("Grille Division Type").CurrentStringValue, "Specify", CompareMethod.Binary) > 0 Or sjoineryInfo.AlwaysUseCustomSpecify) And Not applylayoutProperties.SpecifyYLocs Is Nothing Then

                    ' Custom locations replace the computed ones when the division type text
                    ' contains "Specify" (case-sensitive) or the joinery always uses custom
                    ' locations, but only if custom locations exist.
                    applylayoutProperties.BarYLoc = applylayoutProperties.SpecifyYLocs
                Else

                    If applylayoutProperties.NumDivs > 1 Then
                        If sjoineryInfo.DivisionType = BasePatternLibrary.DivisionType.Fixed Then

                            ' Fixed division: bar thickness is removed before splitting, so every
                            ' pane gets the same clear height. Example: TempStartY 0, TempEndY 30,
                            ' 3 divisions, thickness 1 gives dDivHt (30 - 2) / 3 = 9.333, bar
                            ' centres at 9.833 and 20.167, and three 9.333 panes. Bars are placed
                            ' from index 0 to NumDivs - 2, so NumDivs - 1 bars in all.
                            dDivHt = (applylayoutProperties.TempEndY - applylayoutProperties.TempStartY - (applylayoutProperties.NumDivs - 1) * applylayoutProperties.BarThickness) / applylayoutProperties.NumDivs
                            applylayoutProperties.BarYLoc(0) = applylayoutProperties.TempStartY + dDivHt + applylayoutProperties.BarThickness / 2
                            applylayoutProperties.BarYLoc(0) -= window.StartY

                            For i = 1 To applylayoutProperties.NumDivs - 2
                                '*********************************************
                                ResetArray(applylayoutProperties.BarYLoc, i)
                                '*********************************************
                                applylayoutProperties.BarYLoc(i) = applylayoutProperties.BarYLoc(i - 1) + dDivHt + applylayoutProperties.BarThickness
                            Next
                        ElseIf sjoineryInfo.DivisionType = BasePatternLibrary.DivisionType.Variable Then
                            ' Variable division spaces bar centres evenly and ignores thickness: 0
                            ' to 30 with 3 divisions puts bars at 10 and 20, so the panes next to
                            ' the ends come out wider than the middle ones.
                            dDivHt = (applylayoutProperties.TempEndY - applylayoutProperties.TempStartY) / (applylayoutProperties.NumDivs)
                            applylayoutProperties.BarYLoc(0) = applylayoutProperties.TempStartY + dDivHt
                            applylayoutProperties.BarYLoc(0) -= window.StartY
                            For i = 1 To applylayoutProperties.NumDivs - 2
                                '*********************************************
                                ResetArray(applylayoutProperties.BarYLoc, i)
                                '*********************************************
                                applylayoutProperties.BarYLoc(i) = applylayoutProperties.BarYLoc(i - 1) + dDivHt
                            Next

                        End If
                    End If

                    ' For Prairie patterns on L-combo or trapezoid glass, the custom locations
                    ' always win over the divisions just computed, even when they are Nothing.
                    If sjoineryInfo.PatternTypeInfo = PatternType.Prairie Then
                        Select Case applylayoutProperties.GlassShape
                            Case WindowTypes.LComboGlass, WindowTypes.TrapezoidGlass
                                applylayoutProperties.BarYLoc = applylayoutProperties.SpecifyYLocs
                        End Select
                    End If

                End If
            Else    'For WindowBarOnly

                Dim x As Integer = 0
                Dim prevhorizbars As GrilleBarList = Nothing

                ' Through bars copy the Y of bars returned by GetPreviousHorizontalGrilleBars
                ' instead of dividing the height.
                prevhorizbars = GetPreviousHorizontalGrilleBars(oglass, sjoineryInfo)

                For x = 0 To prevhorizbars.Count - 1

                    oHorizGrilleBar = prevhorizbars(x)

                    ' Radius bars are collected rather than used as Y locations; on oval and
                    ' octagon shapes only the first one is kept.
                    If oHorizGrilleBar.GrilleBarType = GrilleBarTypes.RadiusBar Then
                        If (applylayoutProperties.GlassShape <> WindowTypes.OvalShape) And (applylayoutProperties.GlassShape <> WindowTypes.OctagonShape) Then
                            applylayoutProperties.PrevRadiusBars.Add(oHorizGrilleBar)
                        Else
                            If applylayoutProperties.PrevRadiusBars.Count > 0 Then
                            Else
                                applylayoutProperties.PrevRadiusBars.Add(oHorizGrilleBar)
                            End If
                        End If
                    Else
                        ' The index follows the position in the returned list, so a radius bar's
                        ' slot is not written by this loop.
                        ResetArray(applylayoutProperties.BarYLoc, x)
                        applylayoutProperties.BarYLoc(x) = oHorizGrilleBar.DrawStartY - window.StartY
                    End If
                Next
            End If

            '*******************************************************************************************
            'Round the Bar Y Locations from the Glass 
            '******************************************************************************************
            If Not IsNothing(applylayoutProperties.BarYLoc) Then
                If UBound(applylayoutProperties.BarYLoc) >= 0 Then
                    ' Interior gaps are rounded to the tolerance and the leftovers are moved
                    ' to the outer gaps, so the total height is unchanged.
                    ' A zero RoundBarLocationsTolerance skips it, or CLng gets a non-finite
                    ' quotient.
                    If sjoineryInfo.RoundBarYLocationsfromGlass AndAlso sjoineryInfo.RoundBarLocationsTolerance <> 0 Then

                        '*** Stick the remaining dimension at the end  
                        Dim dRoundTo As Single = sjoineryInfo.RoundBarLocationsTolerance
                        Dim dRoundRemainDimensions() As Single
                        Dim dAdditionToBarLocations As Single
                        ' One gap per bar plus the gap after the last bar; a springline bar adds a
                        ' further gap, which is why the array is grown again below.
                        ReDim dRoundRemainDimensions(UBound(applylayoutProperties.BarYLoc) + 1)

                        For i = 0 To UBound(applylayoutProperties.BarYLoc)
                            If i = 0 Then
                                ' Gap 0 runs from the glass top to the first bar; each later gap
                                ' is the distance from the previous bar.
                                dRoundRemainDimensions(i) = applylayoutProperties.BarYLoc(i) - oglass.StartY
                            Else
                                dRoundRemainDimensions(i) = applylayoutProperties.BarYLoc(i) - applylayoutProperties.BarYLoc(i - 1)

                            End If
                            'round the bar locations from the first horizontal grille
                            If i = UBound(applylayoutProperties.BarYLoc) Then
                                If applylayoutProperties.SprLineBar IsNot Nothing Then
                                    ' With a springline bar the last two gaps are last bar to
                                    ' springline bar and springline bar to glass bottom.
                                    ReDim Preserve dRoundRemainDimensions(UBound(dRoundRemainDimensions) + 1)
                                    dRoundRemainDimensions(i + 1) = applylayoutProperties.SprLineBar.DrawStartY - window.StartY - applylayoutProperties.BarYLoc(i)
                                    dRoundRemainDimensions(i + 2) = oglass.StartY + oglass.Height - applylayoutProperties.SprLineBar.DrawStartY
                                Else
                                    dRoundRemainDimensions(i + 1) = oglass.StartY + oglass.Height - applylayoutProperties.BarYLoc(i)
                                End If
                            End If
                        Next

                        dAdditionToBarLocations = 0

                        For i = 1 To UBound(dRoundRemainDimensions) - 1
                            ' Only gaps 1 to UBound - 1 are rounded; the first and last gaps
                            ' absorb the leftover. CLng rounds halves to even, so a gap exactly
                            ' halfway between two multiples of dRoundTo goes to the even multiple.
                            dAdditionToBarLocations = dAdditionToBarLocations + (dRoundRemainDimensions(i) - CLng(dRoundRemainDimensions(i) / dRoundTo) * dRoundTo)
                            dRoundRemainDimensions(i) = CLng(dRoundRemainDimensions(i) / dRoundTo) * dRoundTo
                        Next


                        If Not applylayoutProperties.SprLineBar Is Nothing Then
                            ' With a springline bar the whole leftover goes to the first gap;
                            ' without one it is split between the first and last gaps. Example:
                            ' bars at 10, 20.1, 30.1 from a glass top of 0, height 40, tolerance
                            ' 0.25 give gaps 10, 10.1, 10, 9.9; the interior gaps round to 10 and
                            ' 10, leaving 0.1, so the first gap becomes 10.05 and the bars become
                            ' 10.05, 20.05, 30.05.
                            dRoundRemainDimensions(0) += dAdditionToBarLocations
                        Else
                            dRoundRemainDimensions(0) += dAdditionToBarLocations / 2
                            dRoundRemainDimensions(UBound(dRoundRemainDimensions)) += dAdditionToBarLocations / 2

                        End If

                        ' Locations are rebuilt cumulatively from the glass top, so one change to
                        ' gap 0 moves every bar by the same amount.
                        For i = 0 To UBound(applylayoutProperties.BarYLoc)
                            If i = 0 Then
                                applylayoutProperties.BarYLoc(i) = oglass.StartY + dRoundRemainDimensions(i)
                            Else
                                applylayoutProperties.BarYLoc(i) = applylayoutProperties.BarYLoc(i - 1) + dRoundRemainDimensions(i)
                            End If
                        Next
                    End If
                End If
            End If
            '*********************************************************************************************
            'Make the Horizontal Bars for Lower Sections
            '*********************************************************************************************
            If Not IsNothing(applylayoutProperties.BarYLoc) Then
                If UBound(applylayoutProperties.BarYLoc) >= 0 Then
                    ' This comparison is case-sensitive, unlike the UCase check at the start, so
                    ' only the exact text "Yes" builds bars here.
                    If oglass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                        For i = 0 To UBound(applylayoutProperties.BarYLoc)
                            dWidth = 0
                            ' Bars at 0 or below, and bars not above the springline bar's
                            ' DrawEndY, are skipped. The AndAlso keeps the springline bar from
                            ' being read when it is Nothing, because Or evaluates both sides.
                            If applylayoutProperties.BarYLoc(i) > 0 And (applylayoutProperties.SprLineBar Is Nothing Or (applylayoutProperties.SprLineBar IsNot Nothing AndAlso window.StartY + applylayoutProperties.BarYLoc(i) < applylayoutProperties.SprLineBar.DrawEndY)) Then


                                ' The last location becomes a new springline bar instead of a
                                ' plain bar, for custom locations without through bars or for any
                                ' Prairie pattern; it replaces SprLineBar and is not added to the
                                ' list.
                                If (i = UBound(applylayoutProperties.BarYLoc) And InStr(oglass.Questions.Item("Grille Division Type").CurrentStringValue, "Specify", CompareMethod.Binary) > 0 And _
                                    Not applylayoutProperties.SpecifyYLocs Is Nothing And Not applylayoutProperties.BHorzThrough) Or (i = UBound(applylayoutProperties.BarYLoc) And sjoineryInfo.PatternTypeInfo = PatternType.Prairie) Then

                                    ' The springline thickness is used here rather than the normal
                                    ' bar thickness.
                                    applylayoutProperties.SprLineBar = GetLineGrilleBar(oglass.StartX + oglass.Width / 2, applylayoutProperties.BarYLoc(i) + window.StartY, 0, applylayoutProperties.SprBarThickness, oglass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, sjoineryInfo)

                                ElseIf (i > 0 And i < UBound(applylayoutProperties.BarYLoc) And sjoineryInfo.PatternTypeInfo = PatternType.Prairie) Or (i > 0 And sjoineryInfo.PatternTypeInfo = PatternType.Ladder) _
                                    Or ((sjoineryInfo.PatternTypeInfo = PatternType.Prairie Or sjoineryInfo.PatternTypeInfo = PatternType.Ladder) And i = 0 And InStr(applylayoutProperties.Horizontalbars, "Bottom") <= 0) Then

                                    ' Ladder bars are built only on the sides whose ladder is set,
                                    ' with True for the left side and False for the right. Bar 0
                                    ' is a ladder bar only when the Horizontalbars text has no
                                    ' "Bottom".
                                    If Not applylayoutProperties.LeftLadder Is Nothing Then
                                        HorizbarList.Add(GetLineGrilleBar(oglass.StartX + oglass.Width / 2, applylayoutProperties.BarYLoc(i) + window.StartY, 0, applylayoutProperties.BarThickness, True, applylayoutProperties.LeftLadder, oglass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, sjoineryInfo))
                                    End If

                                    If Not applylayoutProperties.RightLadder Is Nothing Then
                                        HorizbarList.Add(GetLineGrilleBar(oglass.StartX + oglass.Width / 2, applylayoutProperties.BarYLoc(i) + window.StartY, 0, applylayoutProperties.BarThickness, False, applylayoutProperties.RightLadder, oglass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, sjoineryInfo))
                                    End If

                                    dWidth = 0
                                Else
                                    ' Any other location gets one bar across the daylight opening,
                                    ' and only if DOEndX is greater than DOStartX.
                                    dStartX = applylayoutProperties.DOStartX
                                    dEndX = applylayoutProperties.DOEndX
                                    dWidth = dEndX - dStartX

                                    If dWidth > 0 Then
                                        HorizbarList.Add(GetLineGrilleBar(oglass.StartX + oglass.Width / 2, applylayoutProperties.BarYLoc(i) + window.StartY, 0, applylayoutProperties.BarThickness, oglass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, sjoineryInfo))
                                        dWidth = 0
                                    End If
                                End If

                            End If
                        Next
                        ' For through bars on these shapes, the listed bar with the largest
                        ' DrawStartY becomes the springline bar, and TempSide is set back to a Y
                        ' relative to window.StartY so later pattern steps start from it.
                        Select Case applylayoutProperties.GlassShape
                            Case WindowTypes.BayGlass, WindowTypes.BowGlass, WindowTypes.GableGlass, WindowTypes.DiamondShape
                                If applylayoutProperties.BHorzThrough Then
                                    ' The search starts from no bar, which stays the result
                                    ' if no bar is listed.
                                    Dim lowestbar As GrilleBar = Nothing
                                    For Each oHorizGrilleBar In HorizbarList
                                        If lowestbar Is Nothing OrElse oHorizGrilleBar.DrawStartY > lowestbar.DrawStartY Then
                                            lowestbar = oHorizGrilleBar
                                        End If
                                    Next
                                    If Not IsNothing(lowestbar) Then
                                        applylayoutProperties.SprLineBar = lowestbar
                                        applylayoutProperties.TempSide = applylayoutProperties.SprLineBar.DrawStartY
                                        applylayoutProperties.TempSide -= window.StartY
                                    End If
                                End If
                        End Select
                    End If
                End If
            End If
        End If

        '***************************************************************
        applylayoutProperties.HorizontalBarList.AddRange(HorizbarList)
        '***************************************************************
    End Sub

#End Region

End Class
