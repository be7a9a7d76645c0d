' Recomputes the heights of vertical mulls that sit between shaped-head windows (radius or
' geometric heads) in a mulled group, so each mull reaches up to the curved or sloped frame tops
' beside it. CombineRadiusGeometricHeadParts finds the sub-mull group for the first window in
' Common and checks its windows for radius or geometric heads. It then walks every mull in the
' group and writes a new Height taken from ReCalculateVerticalMullHeight.
' ReCalculateVerticalMullHeight chooses a formula from the window set's shape name and the mull's
' position: circle geometry for arched shapes, triangle geometry for peaked ones, and the larger
' short side for the rest. Asin and the degree/radian converters are Single-precision trig
' helpers.
Imports System.Math
Imports TormeVex

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Works only when Common's first window is also the first entry of its group, so a group is
    ''' handled once, from its lead window. It returns early when the group has no mulls or no
    ''' radius or geometric window. The radius branch wins when both kinds are present, because the
    ''' two are joined with ElseIf. Both branches overwrite Height on every mull of the group,
    ''' whether or not a head was matched beside it.
    ''' </summary>
    Private Sub CombineRadiusGeometricHeadParts(ByVal Common As VSACommon)
        Dim colCompsInWindow As CompSegment()
        Dim iMullCount As Integer
        Dim bRadiusHeadPresent, bGeometricHeadPresent As Boolean
        Dim fTotalMullArcLength_Generic As Single
        Dim bPartUpdated As Boolean
        Dim sBOG As String
        Dim sSMG As MullHelpers.SubMullGroup
        ' sSMG carries both the group's windows (WIDs) and its mulls, and everything below reads
        ' them from here rather than from Common.
        sSMG = MullHelpers.GetSMGFromWindow(Common.Windows.Item(0))

        ' IsNot compares object references, so a different window object holding identical values
        ' still causes an early return.
        If sSMG.WIDs(0) IsNot Common.Windows.Item(0) Then Return
        If CInt(sSMG.Mulls.Count) = 0 Then Return
        bRadiusHeadPresent = False
        bGeometricHeadPresent = False

        ' One matching window is enough to set a flag. The flags are never cleared inside this
        ' loop, so the order of the windows does not matter.
        For Each currentWin As AWindow In sSMG.WIDs
            If CSSharedFunctions.CC_IsRadiusHead(currentWin) Then bRadiusHeadPresent = True
            If CSSharedFunctions.CC_IsGeometric(currentWin) Then bGeometricHeadPresent = True
        Next

        If (bRadiusHeadPresent = False) And (bGeometricHeadPresent = False) Then Return

        bPartUpdated = False
        '=========================================
        'Addressing the multilevel bom for a Radius Head
        '=========================================
        'If it is a radius head
        If bRadiusHeadPresent Then
            Dim currentMull As Mull
            iMullCount = 0
            fTotalMullArcLength_Generic = 0.0F
            ' These flags live outside the mull loop. Once an earlier mull has seen a radius head
            ' on its left (or right) side, later mulls keep that flag even when their own
            ' neighbours are plain.
            Dim bTopRadiusPresent As Boolean, bBottomRadiusPresent As Boolean
            bTopRadiusPresent = False
            bBottomRadiusPresent = False
            For Each currentMull In sSMG.Mulls
                iMullCount += 1
                Dim bRadiusFound, bSingleRadiusFound As Boolean
                bRadiusFound = False
                bSingleRadiusFound = False
                ' The mull's EndY is compared for exact equality with each neighbour's EndY below,
                ' so values that differ only by floating-point rounding do not match.
                Dim fTopWinYVal As Single = currentMull.EndY
                Dim fMullWidth As Single = currentMull.Width
                Dim fRadiusLeftWinLowerEndY As Single = 0.0F
                Dim fRadiusRightWinLowerEndY As Single = 0.0F
                Dim fRadiusLeftWinRadiusDim As Single = 0.0F
                Dim fRadiusRightWinRadiusDim As Single = 0.0F
                Dim fRadiusLeftWinLeg As Single = 0.0F
                Dim fRadiusRightWinLeg As Single = 0.0F
                Dim fRadiusHybridMullHeight As Single = 0.0F


                ' Only vertical mulls gather neighbour data. For any other orientation every
                ' neighbour value stays 0, and the equality tests below then match only when the
                ' mull's own EndY is 0.
                If currentMull.MullOrientation = MullOrientations.Vertical Then
                    If currentMull.LeftWindows.Count > 0 Then
                        Dim radiusLeftWin As AWindow = DirectCast(currentMull.LeftWindows(0), AWindow)
                        If CSSharedFunctions.CC_IsRadiusHead(radiusLeftWin) Then bTopRadiusPresent = True
                        fRadiusLeftWinLowerEndY = radiusLeftWin.EndY

                        ' A missing Frame Short Side or Frame Radius dimension leaves the matching
                        ' value at 0 instead of failing.
                        If Not radiusLeftWin.Dimensions("Frame Short Side") Is Nothing Then
                            fRadiusLeftWinLeg = radiusLeftWin.Dimensions("Frame Short Side").Value
                        End If
                        If Not radiusLeftWin.Dimensions("Frame Radius") Is Nothing Then
                            fRadiusLeftWinRadiusDim = radiusLeftWin.Dimensions("Frame Radius").Value
                        End If
                    End If
                    If currentMull.RightWindows.Count > 0 Then
                        Dim radiusRightWin As AWindow = DirectCast(currentMull.RightWindows(0), AWindow)
                        If CSSharedFunctions.CC_IsRadiusHead(radiusRightWin) Then bBottomRadiusPresent = True
                        fRadiusRightWinLowerEndY = radiusRightWin.EndY
                        If Not radiusRightWin.Dimensions("Frame Short Side") Is Nothing Then
                            fRadiusRightWinLeg = radiusRightWin.Dimensions("Frame Short Side").Value
                        End If
                        If Not radiusRightWin.Dimensions("Frame Radius") Is Nothing Then
                            fRadiusRightWinRadiusDim = radiusRightWin.Dimensions("Frame Radius").Value
                        End If
                    End If
                End If

                Dim fMullHeight As Single
                If bTopRadiusPresent And bBottomRadiusPresent Then
                    'radius head below/above/both sides
                    If ((fTopWinYVal = fRadiusLeftWinLowerEndY) And (fTopWinYVal = fRadiusRightWinLowerEndY)) Then
                        'radius bottom radius head
                        bSingleRadiusFound = True

                        bPartUpdated = True
                        'Radius head glass angle calculated incorrectly 23602
                        fMullHeight = 0.0F

                        ' This case is reached when both neighbours end level with the mull's top.
                        ' Distance d runs from (StartX, left EndY) to (EndX, leg), and the rise is
                        ' R - sqrt(R² - d²). Example: StartX 0, EndX 3, left EndY 10 and leg 6
                        ' give d = 5; with R = 13 the rise is 13 - 12 = 1.
                        Dim fDistBetweenMulls As Single, fRad As Single
                        Dim x1, x2, y1, y2 As Single
                        x1 = currentMull.StartX
                        x2 = currentMull.EndX
                        y1 = fRadiusLeftWinLowerEndY
                        ' This gives the same value as the line above, so y1 is the left window's
                        ' EndY either way. Only y2 switches to the right window's leg, when the
                        ' right window's EndY is the greater one.
                        If fRadiusRightWinLowerEndY > fRadiusLeftWinLowerEndY Then y1 = fRadiusLeftWinLowerEndY
                        y2 = fRadiusLeftWinLeg
                        If fRadiusRightWinLowerEndY > fRadiusLeftWinLowerEndY Then y2 = fRadiusRightWinLeg
                        ' fRad comes only from the left window's Frame Radius. When that dimension
                        ' is missing, fRad is 0, and any nonzero d makes the square root below
                        ' NaN, because Math.Sqrt of a negative number returns NaN.
                        fRad = fRadiusLeftWinRadiusDim

                        fDistBetweenMulls = Math.Sqrt((x1 - x2) ^ 2 + (y1 - y2) ^ 2)
                        fMullHeight = fRad - Math.Sqrt(fRad ^ 2 - fDistBetweenMulls ^ 2)

                        'MultiplyBy .03125
                        fRadiusHybridMullHeight = GeneralMath.Round(fMullHeight, 0.03125F, GeneralMath.RoundDirection.Nearest)
                        ' d is added for each matching mull, so the running total spans the whole
                        ' loop, not one mull.
                        fTotalMullArcLength_Generic = fTotalMullArcLength_Generic + fDistBetweenMulls
                    ElseIf (((fRadiusLeftWinLowerEndY <> fTopWinYVal) And (fTopWinYVal = fRadiusRightWinLowerEndY)) Or _
                    ((fTopWinYVal <> fRadiusRightWinLowerEndY) And (fTopWinYVal = fRadiusLeftWinLowerEndY))) Then
                        ' This case is reached when exactly one neighbour ends level with the
                        ' mull's top. Here d is halved before the rise formula. With the inputs
                        ' above, d = 2.5 and R = 13 give 13 - sqrt(162.75) ≈ 0.243, which is then
                        ' rounded to the 0.03125 step.
                        bRadiusFound = True

                        bPartUpdated = True
                        fMullHeight = 0.0F
                        'There is a radius present 
                        Dim fDistBetweenMulls As Single, fRad As Single
                        Dim x1, x2, y1, y2 As Single
                        x1 = currentMull.StartX
                        x2 = currentMull.EndX
                        y1 = fRadiusLeftWinLowerEndY
                        If fRadiusRightWinLowerEndY > fRadiusLeftWinLowerEndY Then y1 = fRadiusLeftWinLowerEndY
                        y2 = fRadiusLeftWinLeg
                        If fRadiusRightWinLowerEndY > fRadiusLeftWinLowerEndY Then y2 = fRadiusRightWinLeg
                        fRad = fRadiusLeftWinRadiusDim

                        fDistBetweenMulls = Math.Sqrt((x1 - x2) ^ 2 + (y1 - y2) ^ 2) / 2
                        fMullHeight = fRad - Math.Sqrt(fRad ^ 2 - fDistBetweenMulls ^ 2)

                        'MultiplyBy .03125
                        fRadiusHybridMullHeight = GeneralMath.Round(fMullHeight, 0.03125F, GeneralMath.RoundDirection.Nearest)
                        fTotalMullArcLength_Generic = fTotalMullArcLength_Generic + fDistBetweenMulls
                    End If
                End If

                'to adjust the mull heights again here after combining to allow for HR (Constant) Mulls.
                currentMull.Height = ReCalculateVerticalMullHeight(Common, currentMull)
            Next

            'now we need to adjust all of the radius head numbers
            Dim fTotalChordLengthForEachBOQ As Single 'all mulls, all radius occurances

            ' This sum runs over every radius-head window in the group, adding at most one head
            ' segment per window.
            fTotalChordLengthForEachBOQ = 0.0F

            For Each currentWin As AWindow In sSMG.WIDs
                If CSSharedFunctions.CC_IsRadiusHead(currentWin) Then
                    Dim tempwl As New WindowList
                    tempwl.Add(currentWin)
                    ' Each window is passed alone in a fresh WindowList, so the returned segments
                    ' belong to that window only.
                    colCompsInWindow = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(tempwl, False, False, True)
                    If Not colCompsInWindow Is Nothing Then
                        Dim previousConfigValues As CompSegment = Nothing

                        If colCompsInWindow Is Nothing = False Then
                            For Each segment As CompSegment In colCompsInWindow

                                ' A segment counts when its Orientation name contains Head and
                                ' ISRadius is positive. Exit For then stops at the first such
                                ' segment, so each window adds at most one CompLength.
                                If (segment.Orientation.ToString.Contains("Head")) And (segment.ISRadius > 0) Then
                                    'there should only be one here
                                    'add the chord length 
                                    fTotalChordLengthForEachBOQ = fTotalChordLengthForEachBOQ + segment.CompLength
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            Next
            'now that the window compsegments have been updated adjust the sizes of the 
            ' ui glass pieces action
            If bPartUpdated Then
                For Each bomEntry As MultilevelBom In Common.MultiLevelBOM
                    sBOG = bomEntry.Name
                    Select Case sBOG
                        Case "Exterior Casing/Accessories"
                        Case "Interior Casing/Accessories"
                        Case "Mull Components"

                    End Select
                Next

            End If
        ElseIf bGeometricHeadPresent Then
            'fixed bug 21104 put in comparison for centre mull divided lites
            iMullCount = 0
            fTotalMullArcLength_Generic = 0.0F
            ' As in the radius branch, these flags are set once and then carry over to every later
            ' mull in the loop.
            Dim bTopGeometricPresent As Boolean, bBottomGeometricPresent As Boolean
            bTopGeometricPresent = False
            bBottomGeometricPresent = False

            ' This uses the same neighbour scan as the radius branch, but tests with
            ' CC_IsGeometric and reads no dimensions. The level-top tests only set flags and
            ' bPartUpdated; the height itself comes from ReCalculateVerticalMullHeight.
            For Each currentMull As Mull In sSMG.Mulls
                iMullCount += 1
                Dim bRadiusFound, bOneSidedRadiusFound As Boolean
                bOneSidedRadiusFound = False
                bRadiusFound = False

                Dim fTopWinYVal As Single = currentMull.EndY
                Dim fMullWidth As Single = currentMull.Width
                Dim fRadiusLeftWinLowerEndY As Single = 0.0F
                Dim fRadiusRightWinLowerEndY As Single = 0.0F
                Dim fRadiusLeftWinRadiusDim As Single = 0.0F
                Dim fRadiusRightWinRadiusDim As Single = 0.0F

                If currentMull.MullOrientation = MullOrientations.Vertical Then
                    If currentMull.LeftWindows.Count > 0 Then
                        Dim radiusLeftWin As AWindow = DirectCast(currentMull.LeftWindows(0), AWindow)
                        If CSSharedFunctions.CC_IsGeometric(radiusLeftWin) Then bTopGeometricPresent = True
                        fRadiusLeftWinLowerEndY = radiusLeftWin.EndY


                    End If
                    If currentMull.RightWindows.Count > 0 Then
                        Dim radiusRightWin As AWindow = DirectCast(currentMull.RightWindows(0), AWindow)
                        If CSSharedFunctions.CC_IsGeometric(radiusRightWin) Then bBottomGeometricPresent = True
                        fRadiusRightWinLowerEndY = radiusRightWin.EndY


                    End If
                End If
                ' The both-level and one-level cases are told apart by the same exact EndY
                ' comparisons used in the radius branch.
                If bTopGeometricPresent And bBottomGeometricPresent Then
                    'Geometric head below/above/both sides
                    If ((fTopWinYVal = fRadiusLeftWinLowerEndY) And (fTopWinYVal = fRadiusRightWinLowerEndY)) Then
                        'geometric bottom geometric head
                        bRadiusFound = True
                        'Assume for now it goes in the vertical mull because its easier, sometimes there are no UI
                        bPartUpdated = True

                    ElseIf (((fRadiusLeftWinLowerEndY <> fTopWinYVal) And (fTopWinYVal = fRadiusRightWinLowerEndY)) Or _
                    ((fTopWinYVal <> fRadiusRightWinLowerEndY) And (fTopWinYVal = fRadiusLeftWinLowerEndY))) Then
                        'one sided geometric head
                        bOneSidedRadiusFound = True
                        'Assume for now it goes in the vertical mull because its easier, sometimes there are no UI
                        bPartUpdated = True
                    End If
                End If
                ' This runs for every mull, whatever the tests above found. A mull lacking a
                ' window on either side keeps its height, because the helper returns early.
                currentMull.Height = ReCalculateVerticalMullHeight(Common, currentMull)
            Next
        End If
        If Not bPartUpdated Then Exit Sub

    End Sub

    'This function recalculates the Height needed to fill the hole between radiused windows and mulls
    Private Function ReCalculateVerticalMullHeight(ByVal Common As VSACommon, ByVal oMull As Mull) As Single
        ' The result starts as the mull's current Height. It is returned unchanged when either
        ' side has no window, when the shape name matches no case, or when the position matches no
        ' branch within that shape. Only the first left and first right window are used.
        Dim fMullHeight As Single = oMull.Height
        Dim fMullWidth As Single = oMull.Width

        If oMull.RightWindows.Count = 0 Or oMull.LeftWindows.Count = 0 Then Return fMullHeight
        'this is temporary until we take both windows
        Dim oLeftWindow As AWindow = DirectCast(oMull.LeftWindows(0), AWindow)
        Dim oRightWindow As AWindow = DirectCast(oMull.RightWindows(0), AWindow)

        ' Both helpers return strings that drive the Select Case blocks below. A value matching
        ' none of the listed names leaves the height as it was.
        Dim sWinSetShapeName As String = GetMullWindowSetShapeName(Common, oMull)
        Dim sMullPosition As String = GetMullPosition(oMull)

        Dim fMullWidthtotal, fMaxMullHeight As Single

        'New VSA 6.00 Radius Head/Divided Lite - 19424

        fMullWidthtotal = oMull.LeftWindows(0).Width + oMull.RightWindows(0).Width + fMullWidth

        fMaxMullHeight = oMull.LeftWindows(0).Height
        ' fMaxMullHeight is the taller of the two windows. Example: heights 30 and 34 give 34.
        If oMull.LeftWindows(0).Height < oMull.RightWindows(0).Height Then fMaxMullHeight = oMull.RightWindows(0).Height

        Dim sMullRadius As Single = 0.0F
        'this is just dealing with the case of getting the diameter and setting the radius
        Select Case sWinSetShapeName
            Case "Eyebrow"
                Dim fGeoHalfAngle, fGeoArcAngle_Radius As Double
                If Not oLeftWindow.Dimensions("Frame Radius") Is Nothing Then
                    sMullRadius = oLeftWindow.Dimensions("Frame Radius").Value
                End If

                ' Eyebrow is the only shape that skips the calculation when the span or height is
                ' not positive. The other shapes compute even then.
                If fMullWidthtotal > 0 And fMaxMullHeight > 0 Then
                    Dim oGeoHead As New Mull.Radius
                    oGeoHead.XCenter = oMull.StartX + (oMull.Width / 2)
                    oGeoHead.MullRadius = sMullRadius
                    ' The centre sits R - fMaxMullHeight below the mull's StartY, so YCenter + R
                    ' equals StartY + fMaxMullHeight, the top of the taller window.
                    oGeoHead.YCenter = oMull.StartY - (oGeoHead.MullRadius - fMaxMullHeight)
                    Select Case sMullPosition
                        Case "Center"
                            ' Math.Acos receives a horizontal offset divided by R. An offset
                            ' larger than R in size, or an R of 0 from a missing Frame Radius,
                            ' gives NaN.
                            fGeoHalfAngle = Math.PI - Math.Acos((oLeftWindow.StartX + fMullWidthtotal / 2 - oMull.StartX - oMull.Width) / oGeoHead.MullRadius)
                            fGeoArcAngle_Radius = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX) / oGeoHead.MullRadius)
                            ' Substituting YCenter gives oMull.StartY + fMaxMullHeight -
                            ' oLeftWindow.StartY. When the mull and the left window start at the
                            ' same Y, the height is simply the taller window's height.
                            fMullHeight = oGeoHead.MullRadius + oGeoHead.YCenter - oLeftWindow.StartY
                        Case "Left"
                            fGeoHalfAngle = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX - oMull.Width) / oGeoHead.MullRadius)
                            fGeoArcAngle_Radius = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX) / oGeoHead.MullRadius)
                            ' The offset runs from the span's midline to the mull's right edge.
                            ' Example: left StartX 0 and widths 20 + 2 + 20 give a span of 42 and
                            ' a midline at 21. Mull StartX 20 gives an offset of 21 - 22 = -1.
                            ' With R 30 and a tallest window of 25, the height is sqrt(899) - 5 ≈
                            ' 24.98.
                            fMullHeight = CSng((Math.Sqrt(oGeoHead.MullRadius ^ 2 - (oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX - oMull.Width) ^ 2) - (oGeoHead.MullRadius - fMaxMullHeight)))
                        Case "Right"
                            fGeoHalfAngle = Math.Acos((oMull.StartX + oMull.Width - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) / oGeoHead.MullRadius)
                            fGeoArcAngle_Radius = Math.Acos((oMull.StartX - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) / oGeoHead.MullRadius)
                            ' Right measures from the mull's left edge instead: offset = StartX -
                            ' left StartX - half span. With the numbers above that is 20 - 0 - 21
                            ' = -1 again, giving the same height.
                            fMullHeight = CSng((Math.Sqrt(oGeoHead.MullRadius ^ 2 - (oMull.StartX - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) ^ 2) - (oGeoHead.MullRadius - fMaxMullHeight)))
                    End Select
                    oGeoHead.StartAngle = fGeoHalfAngle
                    ' EndAngle holds the sweep between the two computed angles, not an absolute
                    ' angle.
                    oGeoHead.EndAngle = fGeoArcAngle_Radius - fGeoHalfAngle
                End If
            ' This uses the same centre and per-position formulas as Eyebrow, but without the
            ' guard on span and height.
            Case "EyebrowAboveSpringline"
                Dim fGeoHalfAngle, fGeoArcAngle_Radius As Double
                Dim oGeoHead As New Mull.Radius
                oGeoHead.XCenter = oMull.StartX + (oMull.Width / 2)
                If Not oLeftWindow.Dimensions("Frame Radius") Is Nothing Then
                    sMullRadius = oLeftWindow.Dimensions("Frame Radius").Value
                End If
                oGeoHead.MullRadius = sMullRadius
                oGeoHead.YCenter = oMull.StartY - (oGeoHead.MullRadius - fMaxMullHeight)
                Select Case sMullPosition
                    Case "Center"
                        fGeoHalfAngle = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX - oMull.Width) / oGeoHead.MullRadius)
                        fGeoArcAngle_Radius = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX) / oGeoHead.MullRadius)
                        fMullHeight = oGeoHead.MullRadius + oGeoHead.YCenter - oLeftWindow.StartY
                    Case "Left"
                        fGeoHalfAngle = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX - oMull.Width) / oGeoHead.MullRadius)
                        fGeoArcAngle_Radius = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX) / oGeoHead.MullRadius)
                        fMullHeight = CSng((Math.Sqrt(oGeoHead.MullRadius ^ 2 - (oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX - oMull.Width) ^ 2) - (oGeoHead.MullRadius - fMaxMullHeight)))
                    Case "Right"
                        fGeoHalfAngle = Math.Acos((oMull.StartX + oMull.Width - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) / oGeoHead.MullRadius)
                        fGeoArcAngle_Radius = Math.Acos((oMull.StartX - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) / oGeoHead.MullRadius)
                        fMullHeight = CSng((Math.Sqrt(oGeoHead.MullRadius ^ 2 - (oMull.StartX - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) ^ 2) - (oGeoHead.MullRadius - fMaxMullHeight)))

                End Select
                oGeoHead.StartAngle = fGeoHalfAngle
                oGeoHead.EndAngle = fGeoArcAngle_Radius - fGeoHalfAngle
            ' HalfRound also carries its own copy of these formulas. A change to one arched case
            ' is not picked up by the others.
            Case "HalfRound"
                Dim fGeoHalfAngle, fGeoArcAngle_Radius As Double
                Dim oGeoHead As New Mull.Radius
                oGeoHead.XCenter = oMull.StartX + (oMull.Width / 2)
                If Not oLeftWindow.Dimensions("Frame Radius") Is Nothing Then
                    sMullRadius = oLeftWindow.Dimensions("Frame Radius").Value
                End If
                oGeoHead.MullRadius = sMullRadius
                oGeoHead.YCenter = oMull.StartY - (oGeoHead.MullRadius - fMaxMullHeight)
                Select Case sMullPosition
                    Case "Center"
                        fGeoHalfAngle = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX - oMull.Width) / oGeoHead.MullRadius)
                        fGeoArcAngle_Radius = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX) / oGeoHead.MullRadius)
                        fMullHeight = oGeoHead.MullRadius + oGeoHead.YCenter - oLeftWindow.StartY
                    Case "Left"
                        fGeoHalfAngle = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX - oMull.Width) / oGeoHead.MullRadius)
                        fGeoArcAngle_Radius = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX) / oGeoHead.MullRadius)
                        fMullHeight = CSng((Math.Sqrt(oGeoHead.MullRadius ^ 2 - (oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX - oMull.Width) ^ 2) - (oGeoHead.MullRadius - fMaxMullHeight)))
                    Case "Right"
                        fGeoHalfAngle = Math.Acos((oMull.StartX + oMull.Width - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) / oGeoHead.MullRadius)
                        fGeoArcAngle_Radius = Math.Acos((oMull.StartX - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) / oGeoHead.MullRadius)
                        fMullHeight = CSng((Math.Sqrt(oGeoHead.MullRadius ^ 2 - (oMull.StartX - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) ^ 2) - (oGeoHead.MullRadius - fMaxMullHeight)))
                End Select
                oGeoHead.StartAngle = fGeoHalfAngle
                oGeoHead.EndAngle = fGeoArcAngle_Radius - fGeoHalfAngle
            Case "HalfRoundAboveSpringline"
                Dim fGeoHalfAngle, fGeoArcAngle_Radius As Double
                Dim oGeoHead As New Mull.Radius
                oGeoHead.XCenter = oMull.StartX + (oMull.Width / 2)
                If Not oLeftWindow.Dimensions("Frame Radius") Is Nothing Then
                    sMullRadius = oLeftWindow.Dimensions("Frame Radius").Value
                End If
                oGeoHead.MullRadius = sMullRadius
                If Not oLeftWindow.Dimensions("Frame Short Side") Is Nothing Then
                    ' Subtracting the negated short side puts the centre that far above the left
                    ' window's StartY. When the dimension is missing, YCenter is not set here.
                    oGeoHead.YCenter = oLeftWindow.StartY - (-oLeftWindow.Dimensions("Frame Short Side").Value)
                End If

                Select Case sMullPosition
                    Case "Center"
                        fGeoHalfAngle = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX - oMull.Width) / oGeoHead.MullRadius)
                        fGeoArcAngle_Radius = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX) / oGeoHead.MullRadius)
                        ' Center does not use the circle here; it returns the taller window's
                        ' height.
                        fMullHeight = fMaxMullHeight
                    Case "Left"
                        fGeoHalfAngle = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX - oMull.Width) / oGeoHead.MullRadius)
                        fGeoArcAngle_Radius = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX) / oGeoHead.MullRadius)
                        fMullHeight = CSng((Math.Sqrt(oGeoHead.MullRadius ^ 2 - (oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX - oMull.Width) ^ 2) - (oGeoHead.MullRadius - fMaxMullHeight)))
                    Case "Right"
                        fGeoHalfAngle = Math.Acos((oMull.StartX + oMull.Width - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) / oGeoHead.MullRadius)
                        fGeoArcAngle_Radius = Math.Acos((oMull.StartX - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) / oGeoHead.MullRadius)
                        fMullHeight = CSng((Math.Sqrt(oGeoHead.MullRadius ^ 2 - (oMull.StartX - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) ^ 2) - (oGeoHead.MullRadius - fMaxMullHeight)))
                End Select
                oGeoHead.StartAngle = fGeoHalfAngle
                oGeoHead.EndAngle = fGeoArcAngle_Radius - fGeoHalfAngle
            Case "Ellipse"
                Dim fGeoHalfAngle, fGeoArcAngle_Radius As Double
                Dim oGeoHead As New Mull.Radius
                oGeoHead.XCenter = oMull.StartX + (oMull.Width / 2)
                ' The major radius feeds the same circle formulas as the round shapes, used as R.
                If Not oLeftWindow.Dimensions("Frame Major Radius") Is Nothing Then
                    sMullRadius = oLeftWindow.Dimensions("Frame Major Radius").Value
                End If
                ' YCenter + R equals the left window's StartY + fMaxMullHeight, so the curve's top
                ' is tied to the left window rather than to the mull.
                oGeoHead.YCenter = oLeftWindow.StartY + fMaxMullHeight - sMullRadius
                oGeoHead.MullRadius = sMullRadius
                Select Case sMullPosition
                    ' Left and Center share one formula here, measured to the mull's right edge.
                    Case "Left", "Center"
                        fGeoHalfAngle = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX - oMull.Width) / oGeoHead.MullRadius)
                        fGeoArcAngle_Radius = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX) / oGeoHead.MullRadius)
                        fMullHeight = CSng((Math.Sqrt(oGeoHead.MullRadius ^ 2 - (oLeftWindow.StartX + ((fMullWidthtotal / 2)) - (oMull.StartX) - oMull.Width) ^ 2) - (oGeoHead.MullRadius - fMaxMullHeight)))
                    Case "Right"
                        fGeoHalfAngle = Math.Acos((oMull.StartX + oMull.Width - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) / oGeoHead.MullRadius)
                        fGeoArcAngle_Radius = Math.Acos((oMull.StartX - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) / oGeoHead.MullRadius)
                        fMullHeight = CSng((Math.Sqrt(oGeoHead.MullRadius ^ 2 - (oMull.StartX - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) ^ 2) - (oGeoHead.MullRadius - fMaxMullHeight)))
                End Select
                oGeoHead.StartAngle = fGeoHalfAngle
                oGeoHead.EndAngle = fGeoArcAngle_Radius - fGeoHalfAngle
            Case "EllipseAboveSpringline"
                Dim fGeoHalfAngle, fGeoArcAngle_Radius As Double
                Dim oGeoHead As New Mull.Radius
                If Not oLeftWindow.Dimensions("Frame Major Radius") Is Nothing Then
                    sMullRadius = oLeftWindow.Dimensions("Frame Major Radius").Value
                End If
                oGeoHead.XCenter = oMull.StartX + (oMull.Width / 2)
                oGeoHead.YCenter = oLeftWindow.StartY + fMaxMullHeight - sMullRadius
                oGeoHead.MullRadius = sMullRadius
                Select Case sMullPosition
                    ' Center has no body, so for this shape a centre mull keeps its incoming
                    ' height and both angles stay 0.
                    Case "Center"
                    Case "Left"
                        fGeoHalfAngle = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX - oMull.Width) / oGeoHead.MullRadius)
                        fGeoArcAngle_Radius = Math.PI - Math.Acos((oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX) / oGeoHead.MullRadius)
                        fMullHeight = CSng((Math.Sqrt(oGeoHead.MullRadius ^ 2 - (oLeftWindow.StartX + (fMullWidthtotal / 2) - oMull.StartX - oMull.Width) ^ 2) - (oGeoHead.MullRadius - fMaxMullHeight)))
                    Case "Right"
                        fGeoHalfAngle = Math.Acos((oMull.StartX + oMull.Width - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) / oGeoHead.MullRadius)
                        fGeoArcAngle_Radius = Math.Acos((oMull.StartX - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) / oGeoHead.MullRadius)
                        fMullHeight = CSng((Math.Sqrt(oGeoHead.MullRadius ^ 2 - (oMull.StartX - (oLeftWindow.StartX) - (fMullWidthtotal / 2)) ^ 2) - (oGeoHead.MullRadius - fMaxMullHeight)))
                End Select
                oGeoHead.StartAngle = fGeoHalfAngle
                oGeoHead.EndAngle = fGeoArcAngle_Radius - fGeoHalfAngle

            Case "Pentoid", "IsoscelesTriangle"

                'what configs we did accept as valid to replace, nothing to do to a hybrid mull though whether its compatible or not
                'with pentoid and isos, first, we need to check for centre position because otherwise this makes no sense.
                'the second thing, is to make sure that the two windows in the mulled unit are of the same type.
                Select Case sMullPosition
                    ' Only a Center mull is recalculated. Left and Right mulls keep their incoming
                    ' height.
                    Case "Center"
                        Dim fLHleg As Single = 0.0F
                        Dim fRHleg As Single = 0.0F
                        Dim fLHangle, fRHangle, fLHheight, fRHheight, fLHwidth, fRHwidth, fLHChordLength, fRHChordLength As Single
                        If Not oLeftWindow.Dimensions("Frame Short Side") Is Nothing Then
                            fLHleg = oLeftWindow.Dimensions("Frame Short Side").Value
                        End If
                        If Not oRightWindow.Dimensions("Frame Short Side") Is Nothing Then
                            fRHleg = oRightWindow.Dimensions("Frame Short Side").Value
                        End If

                        'have to determine which angle is greater and then bump the comparing mull up; these mull heights need to match at the top of the mull.
                        'use pythagoras to find the height of the mull, as it is the hypotenuse.  then use this to determine the mull height.
                        '2 get the angle of the head height
                        fLHwidth = oLeftWindow.Width
                        ' Subtracting the short side leaves the sloped rise. Atan(width / rise) is
                        ' the slope's angle from vertical, which is then held in degrees.
                        fLHheight = oLeftWindow.Height - fLHleg
                        fLHangle = ConvertRadiansToDegrees(CSng(Atan(fLHwidth / fLHheight)))

                        fRHwidth = oRightWindow.Width
                        fRHheight = oRightWindow.Height - fRHleg
                        fRHangle = ConvertRadiansToDegrees(CSng(Atan(fRHwidth / fRHheight)))


                        ' With w as half the mull width, chord = w / sin(angle) and height =
                        ' sqrt(chord² - w²), which reduces to w × rise / width. Example: width 24,
                        ' height 30 and short side 12 give a rise of 18 and an angle of 53.13°. A
                        ' mull width of 2 then gives a chord of 1.25 and a height of 0.75.
                        fLHChordLength = CSng(((oMull.Width / 2) / (Sin(ConvertDegreesToRadians(fLHangle)))))
                        fRHChordLength = CSng(((oMull.Width / 2) / (Sin(ConvertDegreesToRadians(fRHangle)))))

                        fLHheight = CSng(Sqrt((fLHChordLength ^ 2) - ((oMull.Width / 2) ^ 2)))
                        fRHheight = CSng(Sqrt((fRHChordLength ^ 2) - ((oMull.Width / 2) ^ 2)))
                        'adjust the narratives for the values of the radius head mulls
                        fMullHeight = fMaxMullHeight + fLHheight

                        ' The result is fMaxMullHeight plus the larger of the two rises, so the
                        ' mull covers whichever side climbs more across its width.
                        If fRHheight > fLHheight Then fMullHeight = fMaxMullHeight + fRHheight

                End Select
            Case "RightTriangle", "Trapezoid"

                Dim fLfhleg As Single = 0.0F
                Dim fRfhleg As Single = 0.0F

                If Not oLeftWindow.Dimensions("Frame Short Side") Is Nothing Then
                    fLfhleg = oLeftWindow.Dimensions("Frame Short Side").Value
                End If
                If Not oRightWindow.Dimensions("Frame Short Side") Is Nothing Then
                    fRfhleg = oRightWindow.Dimensions("Frame Short Side").Value
                End If

                ' The mull takes the larger of the two Frame Short Side values. A missing
                ' dimension counts as 0, so with both missing the height becomes 0.
                fMullHeight = fLfhleg
                If fRfhleg > fLfhleg Then
                    fMullHeight = fRfhleg
                End If
        End Select

        Return fMullHeight

    End Function

    ''' <summary>
    ''' Computes the arcsine as Atan(x / sqrt(1 - x²)), in radians. Example: 0.5 gives Atan(0.577) ≈
    ''' 0.5236, which is 30°. At x = 1 the division yields infinity and Atan returns π/2; for |x|
    ''' &gt; 1 the square root is NaN.
    ''' </summary>
    Private Function Asin(ByVal x As Single) As Single
        Dim res As Single
        res = Atan(x / Sqrt(-x * x + 1))
        Return res
    End Function

    Private Function ConvertRadiansToDegrees(ByVal RadianValue As Single) As Single
        ' The product is a Double before CSng narrows it. Example: π/4 gives 45.
        Return CSng(RadianValue * (180 / PI))
    End Function

    Private Function ConvertDegreesToRadians(ByVal Degrees As Single) As Single
        ' Example: 90 gives about 1.5708, returned as a Single.
        Return CSng((PI * Degrees) / 180)
    End Function

End Class
