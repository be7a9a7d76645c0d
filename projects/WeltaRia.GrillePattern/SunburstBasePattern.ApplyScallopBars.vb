' Builds the scallop bars of a sunburst grille and stores them in the shared layout properties. It
' first finds the division and daylight-opening extents, taking them from the scallop structure's
' glass when there is one. Next it fixes the two outer end points of the scallop chain according
' to glass shape, facing and scallop joinery. Then it picks a scallop depth, builds the scallop
' bar list and, when the depth was automatic, rebuilds it shallower if a scallop crowds a radius
' bar. Last, for one elliptical frieze setup, it replaces the radius bars with a single full
' circle.
Option Explicit On

Imports System.Math

#Region " SunburstBasePattern Class "

Partial Public MustInherit Class SunburstBasePattern
    Inherits PatternLibrary
    ''' <summary>
    ''' applylayoutProperties is both input and output: ScallopEndX/ScallopEndY, ScallopPoints,
    ''' ScallopBarList and RadiusBarList are rewritten here, and SpokeBarList must already be
    ''' filled. Nothing is produced unless the joinery's PatternTypeInfo is Scallops.
    ''' </summary>
    Public Overridable Sub ApplyScallopBars(ByVal oGlass As Glass, ByRef applylayoutProperties As ApplyLayoutPropertiesSunburst)
        Dim distance As Double
        Dim DOHeight As Single
        Dim maxDistance As Double
        Dim minDistance As Double
        Dim distanceToScallop As Single
        Dim scallopBarList As New GrilleBarList
        Dim j1 As JoineryInfoSunburst = Nothing
        'Find the general properties of the scallop joinery for the sunburst pattern
        j1 = GetJoineryTypeForPatternSunburst(oGlass)
        Dim x As Integer
        Dim grilleBar As GrilleBar, barToPass As GrilleBar
        Dim question As WeltaRia.Question
        Dim radius As Single
        ' The division and DO extents are copied into locals so the scallop-structure branch below
        ' can replace them without changing the values in applylayoutProperties.
        Dim divisionStartX As Single = applylayoutProperties.DivStartX
        Dim divisionStartY As Single = applylayoutProperties.DivStartY
        Dim divWidth As Single, divHeight As Single
        Dim DOStartX As Single = applylayoutProperties.DOStartX
        Dim DOStartY As Single = applylayoutProperties.DOStartY
        divWidth = applylayoutProperties.DivWidth
        DivHeight = applylayoutProperties.DivHeight
        ' Unlike the other extents, the DO width comes from the glass itself, so DOEndX below
        ' still uses the layout value unless the scallop-structure branch recomputes it.
        Dim DOWidth As Single = oGlass.DOWidth
        Dim DOEndX As Single = applylayoutProperties.DOEndX

        ' When the scallop joinery has a structure glass, its division and DO extents replace the
        ' copies taken above.
        If Not (IsNothing(j1.ScallopJoinery.ScallopStruct)) Then
            If (Not IsNothing(j1.ScallopJoinery.ScallopStruct.Glass)) Then
                GetDOWidth(j1.ScallopJoinery.ScallopStruct.Glass, MyBase.window, divisionStartX, divWidth, j1)
                GetDOHeight(j1.ScallopJoinery.ScallopStruct.Glass, MyBase.window, divisionStartY, DivHeight, j1)
                ' GetDOWidth/GetDOHeight work in the same frame as window.StartX/StartY, so
                ' subtracting the window origin makes the values window-relative. The end-point
                ' code below adds the origin back.
                divisionStartX -= MyBase.window.StartX
                divisionStartY -= MyBase.window.StartY
                GetDOWidth(j1.ScallopJoinery.ScallopStruct.Glass, MyBase.window, DOStartX, DOWidth, j1)
                GetDOHeight(j1.ScallopJoinery.ScallopStruct.Glass, MyBase.window, DOStartY, DOHeight, j1)
                DOStartX -= MyBase.window.StartX
                DOStartY -= MyBase.window.StartY
                ' DOEndX has to be recomputed here because DOStartX and DOWidth just changed.
                DOEndX = DOStartX + DOWidth

                ' Spoke x is paired with end point x + 1, because index 0 is kept for the outer
                ' start point. If the arrays end at index NumSpokes + 1, the loop runs over spokes
                ' 0 to NumSpokes - 1 and interior points 1 to NumSpokes.
                If applylayoutProperties.bResetScallop Then
                    For x = 0 To UBound(applylayoutProperties.ScallopEndX) - 2
                        SetScallopConnectionPoint(j1, applylayoutProperties.SpokeBarList(x), applylayoutProperties.ScallopEndX(x + 1), applylayoutProperties.ScallopEndY(x + 1))
                    Next
                End If
            End If
        End If

        ' Only indices 0 and NumSpokes + 1 (the two ends of the chain) are set for most shapes.
        ' Interior points are assumed to be already in ScallopEndX/ScallopEndY.
        If j1.PatternTypeInfo = PatternType.Scallops Then
            Select Case applylayoutProperties.GlassShape
                ' For a semicircle frieze, Centered uses the division corners, LappedToSpoke
                ' lowers both ends by half a bar thickness, and LappedToSill moves both ends
                ' inward by half a bar thickness.
                Case WindowTypes.Semicircle_Frieze
                    Select Case j1.ScallopJoinery.ScallopCorner
                        Case ScallopJoinery.Centered
                            applylayoutProperties.ScallopEndX(0) = divisionStartX + divWidth + MyBase.window.StartX
                            applylayoutProperties.ScallopEndY(0) = divisionStartY + MyBase.window.StartY
                            applylayoutProperties.ScallopEndX(applylayoutProperties.NumSpokes + 1) = divisionStartX + MyBase.window.StartX
                            applylayoutProperties.ScallopEndY(applylayoutProperties.NumSpokes + 1) = divisionStartY + MyBase.window.StartY
                        Case ScallopJoinery.LappedToSpoke
                            applylayoutProperties.ScallopEndX(0) = MyBase.window.StartX + DOEndX
                            applylayoutProperties.ScallopEndY(0) = MyBase.window.StartY + DOStartY + applylayoutProperties.BarThickness / 2
                            applylayoutProperties.ScallopEndX(applylayoutProperties.NumSpokes + 1) = MyBase.window.StartX + DOStartX
                            applylayoutProperties.ScallopEndY(applylayoutProperties.NumSpokes + 1) = MyBase.window.StartY + DOStartY + applylayoutProperties.BarThickness / 2
                        Case ScallopJoinery.LappedToSill
                            applylayoutProperties.ScallopEndX(0) = MyBase.window.StartX + DOEndX - applylayoutProperties.BarThickness / 2
                            applylayoutProperties.ScallopEndY(0) = MyBase.window.StartY + DOStartY
                            applylayoutProperties.ScallopEndX(applylayoutProperties.NumSpokes + 1) = MyBase.window.StartX + DOStartX + applylayoutProperties.BarThickness / 2
                            applylayoutProperties.ScallopEndY(applylayoutProperties.NumSpokes + 1) = MyBase.window.StartY + DOStartY
                        ' The lower-rectangle joinery values fall through with no change, so the
                        ' end points keep whatever they already held.
                        Case ScallopJoinery.LowerRectangleCentered, ScallopJoinery.LowerRectangleLappedToSpoke
                    End Select
                Case WeltaRia.WindowTypes.Eyebrow, WeltaRia.WindowTypes.Half_Round_Eyebrow, WeltaRia.WindowTypes.Frieze_Circle_Eyebrow,
                        WeltaRia.WindowTypes.Sunburst_Frieze
                    Select Case j1.ScallopJoinery.ScallopCorner
                        Case ScallopJoinery.Centered
                            applylayoutProperties.ScallopEndX(0) = MyBase.window.StartX + DOEndX
                            applylayoutProperties.ScallopEndY(0) = MyBase.window.StartY + DOStartY
                            applylayoutProperties.ScallopEndX(applylayoutProperties.NumSpokes + 1) = MyBase.window.StartX + DOStartX
                            applylayoutProperties.ScallopEndY(applylayoutProperties.NumSpokes + 1) = MyBase.window.StartY + DOStartY
                            ' With a "Yes" lower rectangle and a spring line bar, both end heights
                            ' snap to the bar's DrawStartY. The X values set just above stay.
                            If Not IsNothing(oGlass.Questions("Lower Rectangle Pattern")) Then
                                If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                    If Not IsNothing(applylayoutProperties.SprLineBar) Then
                                        applylayoutProperties.ScallopEndY(0) = applylayoutProperties.SprLineBar.DrawStartY
                                        applylayoutProperties.ScallopEndY(applylayoutProperties.NumSpokes + 1) = applylayoutProperties.SprLineBar.DrawStartY
                                    End If
                                End If
                            End If
                        ' Lapped to spoke is the Centered case lowered by half a bar thickness,
                        ' including the lower-rectangle variant.
                        Case ScallopJoinery.LappedToSpoke
                            applylayoutProperties.ScallopEndX(0) = MyBase.window.StartX + DOEndX
                            applylayoutProperties.ScallopEndY(0) = MyBase.window.StartY + DOStartY + applylayoutProperties.BarThickness / 2
                            applylayoutProperties.ScallopEndX(applylayoutProperties.NumSpokes + 1) = MyBase.window.StartX + DOStartX
                            applylayoutProperties.ScallopEndY(applylayoutProperties.NumSpokes + 1) = MyBase.window.StartY + DOStartY + applylayoutProperties.BarThickness / 2
                            If Not IsNothing(oGlass.Questions("Lower Rectangle Pattern")) Then

                                If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                    If Not IsNothing(applylayoutProperties.SprLineBar) Then
                                        applylayoutProperties.ScallopEndY(0) = applylayoutProperties.SprLineBar.DrawStartY + applylayoutProperties.BarThickness / 2
                                        applylayoutProperties.ScallopEndY(applylayoutProperties.NumSpokes + 1) = applylayoutProperties.SprLineBar.DrawStartY + applylayoutProperties.BarThickness / 2
                                    End If
                                End If
                            End If

                        ' Lapped to sill moves X inward by half a bar thickness. In the
                        ' lower-rectangle variant it still adds half a thickness to the spring
                        ' line height.
                        Case ScallopJoinery.LappedToSill
                            applylayoutProperties.ScallopEndX(0) = MyBase.window.StartX + DOEndX - applylayoutProperties.BarThickness / 2
                            applylayoutProperties.ScallopEndY(0) = MyBase.window.StartY + DOStartY
                            applylayoutProperties.ScallopEndX(applylayoutProperties.NumSpokes + 1) = MyBase.window.StartX + DOStartX + applylayoutProperties.BarThickness / 2
                            applylayoutProperties.ScallopEndY(applylayoutProperties.NumSpokes + 1) = MyBase.window.StartY + DOStartY
                            If Not IsNothing(oGlass.Questions("Lower Rectangle Pattern")) Then

                                If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                    If Not IsNothing(applylayoutProperties.SprLineBar) Then
                                        applylayoutProperties.ScallopEndY(0) = applylayoutProperties.SprLineBar.DrawStartY + applylayoutProperties.BarThickness / 2
                                        applylayoutProperties.ScallopEndY(applylayoutProperties.NumSpokes + 1) = applylayoutProperties.SprLineBar.DrawStartY + applylayoutProperties.BarThickness / 2
                                    End If
                                End If
                            End If

                        Case ScallopJoinery.LowerRectangleCentered, ScallopJoinery.LowerRectangleLappedToSpoke
                    End Select

                ' Elliptical shapes take a different path: they either reuse the last recorded end
                ' point as the first one, or rebuild the whole end-point arrays from
                ' ScallopPoints.
                Case WeltaRia.WindowTypes.Elliptical_Eyebrow, WeltaRia.WindowTypes.Elliptical_Sunburst_Frieze _
                         , WeltaRia.WindowTypes.Elliptical_Quadrant_Eyebrow, WeltaRia.WindowTypes.Elliptical_Quarter_Sunburst_Frieze
                    'quirky fix to deal with ellipticals having scallop connection at ellipse point (point of departure from angle)
                    If applylayoutProperties.ScallopEndX(UBound(applylayoutProperties.ScallopEndX)) > 0 Then
                        ' A positive X in the final slot means that point is already known, so it
                        ' is copied to index 0 and both ends of the chain meet there.
                        applylayoutProperties.ScallopEndX(0) = applylayoutProperties.ScallopEndX(UBound(applylayoutProperties.ScallopEndX))
                        applylayoutProperties.ScallopEndY(0) = applylayoutProperties.ScallopEndY(UBound(applylayoutProperties.ScallopEndY))
                    Else
                        If Not IsNothing(applylayoutProperties.ScallopPoints) Then
                            ' Angles are measured from the centre of the glass DO, using the
                            ' glass's own coordinates, not the window-relative locals above.
                            Dim centerX As Single = oGlass.DOStartX + oGlass.DOWidth / 2
                            Dim centerY As Single = oGlass.DOStartY + oGlass.DOHeight / 2
                            ' Only points with non-negative X and Y get an angle. Other points
                            ' keep the value they already had.
                            For x = 0 To UBound(applylayoutProperties.ScallopPoints)
                                If applylayoutProperties.ScallopPoints(x).x >= 0 And applylayoutProperties.ScallopPoints(x).y >= 0 Then
                                    applylayoutProperties.ScallopPoints(x).Barangle = SharedLibrary.DrawingHelpers.GetAngle(centerX, centerY, applylayoutProperties.ScallopPoints(x).x, applylayoutProperties.ScallopPoints(x).y)
                                End If
                            Next
                            ' temp1 holds one fewer slot than ScallopPoints. Points at the origin
                            ' or with a negative coordinate are dropped, and the UBound check
                            ' stops the copy once temp1 is full.
                            Dim temp1(UBound(applylayoutProperties.ScallopPoints) - 1) As ScallopPoint
                            Dim ix As Integer = 0
                            For x = 0 To UBound(applylayoutProperties.ScallopPoints)
                                If applylayoutProperties.ScallopPoints(x).x >= 0 And applylayoutProperties.ScallopPoints(x).y >= 0 And Not (applylayoutProperties.ScallopPoints(x).x = 0 And applylayoutProperties.ScallopPoints(x).y = 0) Then
                                    If UBound(temp1) >= ix Then
                                        temp1(ix) = applylayoutProperties.ScallopPoints(x)
                                        ix += 1
                                    End If
                                End If
                            Next
                            applylayoutProperties.ScallopPoints = temp1
                            ' QuickSortNumbers is given the whole filtered array, from index 0 to
                            ' the last slot.
                            QuickSortNumbers(applylayoutProperties.ScallopPoints, 0, UBound(applylayoutProperties.ScallopPoints))
                            ' One slot is added and filled with a copy of element 0, which closes
                            ' the chain. With 5 filtered points, indices 0–4 grow to 0–5 and slot
                            ' 5 repeats slot 0.
                            ReDim Preserve applylayoutProperties.ScallopPoints(UBound(applylayoutProperties.ScallopPoints) + 1)
                            applylayoutProperties.ScallopPoints(UBound(applylayoutProperties.ScallopPoints)) = applylayoutProperties.ScallopPoints(0)
                            ' The first usable point (not at the origin, no negative coordinate)
                            ' is overwritten with the closing copy, then the search stops.
                            For x = 0 To UBound(applylayoutProperties.ScallopPoints)
                                If applylayoutProperties.ScallopPoints(x).x >= 0 And applylayoutProperties.ScallopPoints(x).y >= 0 And Not (applylayoutProperties.ScallopPoints(x).x = 0 And applylayoutProperties.ScallopPoints(x).y = 0) Then
                                    applylayoutProperties.ScallopPoints(x) = applylayoutProperties.ScallopPoints(UBound(applylayoutProperties.ScallopPoints))
                                    Exit For
                                End If
                            Next
                            ' Points are copied by index into ScallopEndX/ScallopEndY, so those
                            ' arrays must reach at least the last index of ScallopPoints.
                            For x = 0 To UBound(applylayoutProperties.ScallopPoints)
                                applylayoutProperties.ScallopEndX(x) = applylayoutProperties.ScallopPoints(x).x
                                applylayoutProperties.ScallopEndY(x) = applylayoutProperties.ScallopPoints(x).y
                            Next
                        End If
                    End If
                ' Fixed-angle shapes run the chain from the division's top-right corner (index 0)
                ' to its top-left corner (index NumSpokes + 1), using the division rectangle only.
                Case WeltaRia.WindowTypes.Fixed_Angle, WeltaRia.WindowTypes.Elliptical_Fixed_Angle, WeltaRia.WindowTypes.Dome_Fixed_Angle
                    applylayoutProperties.ScallopEndX(0) = MyBase.window.StartX + divisionStartX + divWidth
                    applylayoutProperties.ScallopEndY(0) = MyBase.window.StartY + divisionStartY
                    applylayoutProperties.ScallopEndX(applylayoutProperties.NumSpokes + 1) = MyBase.window.StartX + divisionStartX
                    applylayoutProperties.ScallopEndY(applylayoutProperties.NumSpokes + 1) = MyBase.window.StartY + divisionStartY
                ' For cathedral shapes the facing decides which end sits at divisionStartY +
                ' DivHeight: the index-0 end for Left, the last end for Right. Index 0 is always
                ' on the right edge of the division.
                Case WeltaRia.WindowTypes.Cathedral, WeltaRia.WindowTypes.Elliptical_Cathedral, WeltaRia.WindowTypes.Dome_Cathedral
                    Select Case applylayoutProperties.GlassFacing
                        Case WeltaRia.FacingTypes.Left
                            applylayoutProperties.ScallopEndX(0) = divisionStartX + divWidth + MyBase.window.StartX
                            applylayoutProperties.ScallopEndY(0) = divisionStartY + DivHeight + MyBase.window.StartY
                            applylayoutProperties.ScallopEndX(applylayoutProperties.NumSpokes + 1) = divisionStartX + MyBase.window.StartX
                            applylayoutProperties.ScallopEndY(applylayoutProperties.NumSpokes + 1) = divisionStartY + MyBase.window.StartY
                        Case WeltaRia.FacingTypes.Right
                            applylayoutProperties.ScallopEndX(applylayoutProperties.NumSpokes + 1) = divisionStartX + MyBase.window.StartX
                            applylayoutProperties.ScallopEndY(applylayoutProperties.NumSpokes + 1) = divisionStartY + DivHeight + MyBase.window.StartY

                            applylayoutProperties.ScallopEndX(0) = divisionStartX + divWidth + MyBase.window.StartX
                            applylayoutProperties.ScallopEndY(0) = divisionStartY + MyBase.window.StartY
                    End Select
                ' Quarter shapes use the same corners as cathedrals, then move the end point that
                ' lies on divisionStartY onto the spring line when a lower rectangle is shown.
                Case WeltaRia.WindowTypes.Quarter_Circle, WeltaRia.WindowTypes.Quarter_Elliptical, WeltaRia.WindowTypes.Quarter_Dome
                    Select Case applylayoutProperties.GlassFacing
                        Case WeltaRia.FacingTypes.Left
                            applylayoutProperties.ScallopEndX(0) = divisionStartX + divWidth + MyBase.window.StartX
                            applylayoutProperties.ScallopEndY(0) = divisionStartY + DivHeight + MyBase.window.StartY
                            applylayoutProperties.ScallopEndX(applylayoutProperties.NumSpokes + 1) = divisionStartX + MyBase.window.StartX
                            applylayoutProperties.ScallopEndY(applylayoutProperties.NumSpokes + 1) = divisionStartY + MyBase.window.StartY
                            If Not IsNothing(oGlass.Questions("Lower Rectangle Pattern")) Then

                                If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                    If Not IsNothing(applylayoutProperties.SprLineBar) Then
                                        ' A Centered scallop meets the spring line bar at its
                                        ' DrawStartY. Every other joinery value sits half a bar
                                        ' thickness lower.
                                        If j1.ScallopJoinery.ScallopCorner = ScallopJoinery.Centered Then
                                            applylayoutProperties.ScallopEndY(applylayoutProperties.NumSpokes + 1) = applylayoutProperties.SprLineBar.DrawStartY
                                        Else
                                            applylayoutProperties.ScallopEndY(applylayoutProperties.NumSpokes + 1) = applylayoutProperties.SprLineBar.DrawStartY + applylayoutProperties.BarThickness / 2
                                        End If
                                    End If
                                End If
                            End If
                        Case WeltaRia.FacingTypes.Right
                            applylayoutProperties.ScallopEndX(applylayoutProperties.NumSpokes + 1) = divisionStartX + MyBase.window.StartX
                            applylayoutProperties.ScallopEndY(applylayoutProperties.NumSpokes + 1) = divisionStartY + DivHeight + MyBase.window.StartY

                            applylayoutProperties.ScallopEndX(0) = divisionStartX + divWidth + MyBase.window.StartX
                            applylayoutProperties.ScallopEndY(0) = divisionStartY + MyBase.window.StartY
                            If Not IsNothing(oGlass.Questions("Lower Rectangle Pattern")) Then

                                If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                                    If Not IsNothing(applylayoutProperties.SprLineBar) Then
                                        If j1.ScallopJoinery.ScallopCorner = ScallopJoinery.Centered Then
                                            applylayoutProperties.ScallopEndY(0) = applylayoutProperties.SprLineBar.DrawStartY
                                        Else
                                            applylayoutProperties.ScallopEndY(0) = applylayoutProperties.SprLineBar.DrawStartY + applylayoutProperties.BarThickness / 2
                                        End If
                                    End If
                                End If
                            End If
                    End Select
                ' For any other shape the end-point arrays are cleared, and the Nothing check
                ' further down then skips building scallop bars.
                Case Else
                    applylayoutProperties.ScallopEndX = Nothing
                    applylayoutProperties.ScallopEndY = Nothing
            End Select
            'determine the appropriate radius calculation
            radius = applylayoutProperties.IRadius
            Select Case applylayoutProperties.GlassShape
                Case WeltaRia.WindowTypes.Elliptical_Fixed_Angle, WeltaRia.WindowTypes.Frieze_Circle_Eyebrow, WeltaRia.WindowTypes.Elliptical_Cathedral, WeltaRia.WindowTypes.Elliptical_Quarter_Sunburst_Frieze
                    If applylayoutProperties.IMjrRadius > applylayoutProperties.IMnrRadius Then
                        radius = applylayoutProperties.IMjrRadius
                    Else
                        radius = applylayoutProperties.IMnrRadius
                    End If
            End Select
            ' A value of 0 means "automatic": later steps derive the depth from end-point spacing
            ' and may cut it back near radius bars.
            distanceToScallop = oGlass.Questions("Distance To Scallop").CurrentFloatValue
            If Not (IsNothing(applylayoutProperties.ScallopEndX)) And Not (IsNothing(applylayoutProperties.ScallopEndY)) Then
                If applylayoutProperties.SpokeBarList.Count > 0 Then
                    ' ValidateDistanceToScallop is given the spokes and both end-point arrays
                    ' before any spacing is measured.
                    ValidateDistanceToScallop(oGlass, applylayoutProperties.SpokeBarList, applylayoutProperties.ScallopEndX, applylayoutProperties.ScallopEndY)
                    ' 999.0 is the starting value for the smallest gap, so any real gap between
                    ' end points replaces it.
                    minDistance = 999.0
                    Select Case applylayoutProperties.GlassShape
                        Case WindowTypes.Quarter_Dome, WindowTypes.Quarter_Elliptical
                            Select Case applylayoutProperties.GlassFacing
                                Case FacingTypes.Right
                                    ' Right-facing quarter dome and quarter elliptical shapes size
                                    ' an automatic depth from the shortest gap between
                                    ' neighbouring end points. Gaps of 14 and 21 give 14 / 7 = 2.
                                    For x = 0 To UBound(applylayoutProperties.ScallopEndX) - 1
                                        distance = Sqrt((Pow(applylayoutProperties.ScallopEndX(x) - applylayoutProperties.ScallopEndX(x + 1), 2) + _
                                                          Pow(applylayoutProperties.ScallopEndY(x) - applylayoutProperties.ScallopEndY(x + 1), 2)))
                                        If minDistance > distance Then minDistance = distance
                                    Next
                                    If minDistance > 0 AndAlso distanceToScallop = 0 Then
                                        distanceToScallop = minDistance / 7
                                    End If
                            End Select
                    End Select
                    ' There is one flag per gap between neighbouring end points, so a chain of 8
                    ' points gets flags 0–7 for 7 gaps.
                    Dim bExclude(UBound(applylayoutProperties.ScallopEndX) - 1) As Boolean
                    ' -1 stands for "no pattern". Because x Mod 2 is only ever 0 or 1, every flag
                    ' then stays True.
                    Dim exclFromCorner As Integer = -1
                    question = oGlass.Questions("Scallop Configuration")
                    If (Not IsNothing(question)) Then
                        ' "Corner" is checked before "Side", so a value containing both counts as
                        ' Corner. Corner clears the odd-indexed flags (1, 3, 5…) and Side clears
                        ' the even ones.
                        If InStr(question.CurrentStringValue, "Corner") > 0 Then
                            exclFromCorner = 1
                        ElseIf InStr(question.CurrentStringValue, "Side") > 0 Then
                            exclFromCorner = 0
                        End If
                    End If
                    For x = 0 To UBound(bExclude)
                        bExclude(x) = True
                        Select Case x Mod 2
                            Case exclFromCorner
                                bExclude(x) = False
                        End Select
                    Next
                    'Ensure that a scallop will follow the circumference of the overall window DO
                    If distanceToScallop = 0 Then
                        ' If the depth is still 0, it becomes one seventh of the longest gap
                        ' between neighbouring end points. maxDistance starts at 0, so a longest
                        ' gap of 35 gives 5.
                        For x = 0 To UBound(applylayoutProperties.ScallopEndX) - 1
                            distance = Sqrt((Pow(applylayoutProperties.ScallopEndX(x) - applylayoutProperties.ScallopEndX(x + 1), 2) + Pow(applylayoutProperties.ScallopEndY(x) - applylayoutProperties.ScallopEndY(x + 1), 2)))
                            If distance > maxDistance Then maxDistance = distance
                        Next
                        distanceToScallop = maxDistance / 7
                    End If
                    ' The first build uses the chosen depth. GetScallopBarList turns each gap into
                    ' a bar, using the flags, the surround and spacer glass, and the joinery.
                    applylayoutProperties.ScallopBarList = GetScallopBarList(applylayoutProperties.ScallopEndX, applylayoutProperties.ScallopEndY, distanceToScallop, bExclude, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, j1)
                    'check the position of the scallop and reduce it amount if too close to the radius bar
                    Dim avalibleSpace As Single = 0
                    ' RadiusToRadiusMinDefault is the minimum clearance wanted between a scallop
                    ' and a radius bar.
                    Dim nominalSpace As Single = j1.ScallopJoinery.RadiusToRadiusMinDefault
                    ' The shrink pass runs only when the question still holds 0, i.e. for a depth
                    ' that was chosen automatically.
                    If oGlass.Questions("Distance To Scallop").CurrentFloatValue = 0 Then
                        For Each grilleBar In applylayoutProperties.RadiusBarList
                            For Each barToPass In applylayoutProperties.ScallopBarList
                                distance = Sqrt(Pow(grilleBar.CenterX - barToPass.CenterX, 2) + Pow(grilleBar.CenterY - barToPass.CenterY, 2))
                                ' The gap is the centre distance minus both radii. The smallest
                                ' gap within the nominal clearance is kept, and 0 is the "none
                                ' found yet" marker, so a pair that touches exactly counts as no
                                ' gap.
                                If distance <= grilleBar.Radius + barToPass.Radius + nominalSpace AndAlso (avalibleSpace = 0 Or avalibleSpace > distance - (grilleBar.Radius + barToPass.Radius)) Then
                                    avalibleSpace = distance - (grilleBar.Radius + barToPass.Radius)
                                End If
                            Next
                        Next

                        If avalibleSpace <> 0 Then
                            ' The depth shrinks by how far the clearance falls short, plus the
                            ' global bar thickness. With nominal 1, thickness 0.75 and gap 0.5 it
                            ' drops by 1.25.
                            distanceToScallop -= (nominalSpace + Grilleapp.BarThickness - avalibleSpace)
                            ' The list is rebuilt only if the reduced depth is still positive.
                            ' Otherwise the first, unreduced list stays.
                            If distanceToScallop > 0 Then applylayoutProperties.ScallopBarList = GetScallopBarList(applylayoutProperties.ScallopEndX, applylayoutProperties.ScallopEndY, distanceToScallop, bExclude, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, j1)
                        End If
                    End If

                End If
            End If

            ' For elliptical sunburst friezes with no spokes and a single normal radius bar, the
            ' radius bar is swapped for a full circle that fits between two opposite scallop bars.
            If oGlass.GlassShape = WindowTypes.Elliptical_Sunburst_Frieze Or oGlass.GlassShape = WindowTypes.Elliptical_Quarter_Sunburst_Frieze Then
                If oGlass.Questions("Spoke Configuration").CurrentStringValue = "No Spokes" And oGlass.Questions("Number Of Radius Bars").CurrentFloatValue = 1 AndAlso oGlass.Questions("Radius Bar Type").CurrentStringValue = "Normal" Then
                    '*************************** single scallop bar fix --- force a full radius between two mutual scallop bars
                    Dim tempScallopBarList As New GrilleBarList
                    ' The first scallop bar is the anchor. The search stops at the first later bar
                    ' whose centre line with the anchor passes within 2 units of the glass centre.
                    For Each barToPass In applylayoutProperties.ScallopBarList
                        If tempScallopBarList.Count = 0 Then
                            tempScallopBarList.Add(barToPass)
                        Else
                            ' Bars that share the anchor's X are skipped, which keeps the slope
                            ' division below from dividing by zero. Bars that share its Y are
                            ' skipped as well.
                            If tempScallopBarList.Item(0).CenterX = barToPass.CenterX Then Continue For
                            If tempScallopBarList.Item(0).CenterY = barToPass.CenterY Then Continue For
                            Dim slope As Single = (barToPass.CenterY - tempScallopBarList.Item(0).CenterY) / (barToPass.CenterX - tempScallopBarList.Item(0).CenterX)
                            Dim constant As Single = barToPass.CenterY - slope * barToPass.CenterX
                            ' This is the distance from the glass centre to the line y = slope·x +
                            ' constant through the two bar centres: |cy − slope·cx − constant| /
                            ' √(slope² + 1).
                            Dim deviation As Single = Abs(oGlass.StartY + oGlass.Height / 2 - slope * (oGlass.StartX + oGlass.Width / 2) - constant) / Sqrt(Pow(slope, 2) + 1)
                            If deviation < 2 Then
                                tempScallopBarList.Add(barToPass)
                                Exit For
                            End If
                        End If
                    Next
                    ' Without a matching opposite bar the existing radius bars are left as they
                    ' are.
                    If tempScallopBarList.Count = 2 Then
                        'calculate a full radius between the two scallop points
                        Dim tempRadius As Single = Sqrt(Pow(tempScallopBarList.Item(0).CenterX - tempScallopBarList.Item(1).CenterX, 2) + Pow(tempScallopBarList.Item(0).CenterY - tempScallopBarList.Item(1).CenterY, 2))
                        ' The circle's diameter is the centre distance minus both scallop radii.
                        ' Centres 20 apart with radii 3 and 3 give (20 − 6) / 2 = 7.
                        tempRadius -= tempScallopBarList.Item(0).Radius + tempScallopBarList.Item(1).Radius
                        tempRadius /= 2
                        ' The circle is centred on the glass centre and uses the layout bar
                        ' thickness, the surround and spacer glass, and the joinery.
                        barToPass = GetGrilleBarRoutines.GetFullCircleGrilleBar(oGlass.StartX + oGlass.Width / 2, oGlass.StartY + oGlass.Height / 2, tempRadius, applylayoutProperties.BarThickness, oGlass, applylayoutProperties.oSurroundGlass, applylayoutProperties.oSpacerGlass, j1)
                        ' Any radius bars built before are dropped, so the full circle becomes the
                        ' only radius bar.
                        applylayoutProperties.RadiusBarList.Clear()
                        applylayoutProperties.RadiusBarList.Add(barToPass)
                    End If
                End If
            End If
        End If
    End Sub 'ApplyScallopBars
End Class

#End Region
