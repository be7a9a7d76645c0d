' Finds where other grille bars cross a given bar and records each crossing as a notch on that
' bar's BOM entry. GetNotchLocations walks the whole BOM list and asks GetConnectionLoc for each
' crossing point. It measures how far along the bar the point lies (arc length for radius bars, a
' projection for straight bars) and drops points too close to the ends. For each remaining point
' it fills in a NotchLocation with offsets from the bar start, width, cut angle and full or
' half-notch type. It also increments the matching counter in NumberOfNotches, then sorts the list
' and stores it on the entry. IsRadiusScallop and GetRadiusGrilleBarBOMType label a radius bar as
' a scallop from how its arc segments share centres with the glass, and GetNotchLocations gives
' scallop entries no real notches.
Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits WeltaRia.VSAPKLibrary

#Region "Private Helper Methods"

    ''' <summary>
    ''' GBBom is changed in place: its Notches list is replaced and its NumberOfNotches counters are
    ''' only ever incremented, never reset, so calling this twice for the same entry doubles the
    ''' counts. StemTAtWideCR, when nonzero, replaces StemT for crossings with a wide checkrail, and
    ''' StemT_Dead_End replaces either one when the crossing sits at an end of the other bar.
    ''' </summary>
    Private Sub GetNotchLocations(ByRef GBBom As GrilleBarBom, ByVal oGBBomList() As GrilleBarBom, ByVal BarT As Single, ByVal StemT As Single, ByVal RStemT As Single, ByVal StemT_Dead_End As Single, ByVal StemTAtWideCR As Single)

        Dim oGrilleBar As GrilleBar

        Dim dx, d, da, db, dlength As Double
        Dim i As Integer
        Dim x, y As Single
        Dim cutA As Double
        Dim Notch As NotchLocation
        Dim NotchP As Point
        Dim Notches As New List(Of NotchLocation)
        Dim temp() As Single
        Dim temp2() As Single
        Dim dist() As Double
        Dim IsNotchEndTouching As Boolean


        'Make sure there is at least an empty list of notches when we get out
        Notches.Add(New NotchLocation)

        ' Scallop radius entries keep only the blank notch and add nothing to the notch counters.
        If GBBom.BarType = GrilleBarTypes.Radius And GBBom.BarType_Radius = RadiusGrilleBarBOMType.Scallop Then
            'Must be a scallop... so skip it
        Else

            oGrilleBar = GBBom.GrilleBar


            ' The list includes GBBom itself; the reference check on GrilleBar below is what skips
            ' a bar crossing itself.
            For i = 0 To UBound(oGBBomList)
                If GBBom.GrilleBar Is oGBBomList(i).GrilleBar Then
                    'do nothing
                ElseIf GBBom.GrilleBar Is Nothing Then
                    'do nothing
                ElseIf oGBBomList(i).GrilleBar Is Nothing Then
                    'do nothing
                Else
                    If oGBBomList(i).BarIsWideCheckrail And StemTAtWideCR <> 0 Then
                        temp = GetConnectionLoc(oGrilleBar, oGBBomList(i).GrilleBar, BarT, StemTAtWideCR, RStemT)
                    Else
                        temp = GetConnectionLoc(oGrilleBar, oGBBomList(i).GrilleBar, BarT, StemT, RStemT)
                    End If
                    ' GetConnectionLoc marks a failed intersection with -999 in a coordinate, and
                    ' such a pair is skipped.
                    If temp(0) <> -999 And temp(1) <> -999 Then
                        ' da and db are the distances from the crossing to the two drawn ends of
                        ' the other bar. If either is under BarT/4 (0.25 for BarT = 1), the
                        ' crossing is a dead end and is recomputed with the dead-end stem
                        ' thickness.
                        da = Math.Sqrt(Math.Pow(temp(0) - oGBBomList(i).GrilleBar.DrawStartX, 2) + Math.Pow(temp(1) - oGBBomList(i).GrilleBar.DrawStartY, 2))
                        db = Math.Sqrt(Math.Pow(temp(0) - oGBBomList(i).GrilleBar.DrawEndX, 2) + Math.Pow(temp(1) - oGBBomList(i).GrilleBar.DrawEndY, 2))
                        If da < BarT / 4 Or db < BarT / 4 Then
                            temp = GetConnectionLoc(oGrilleBar, oGBBomList(i).GrilleBar, BarT, StemT_Dead_End, RStemT)
                        End If
                        ' Checked again because the dead-end recomputation can itself return the
                        ' -999 marker.
                        If temp(0) <> -999 And temp(1) <> -999 Then
                            If oGrilleBar.GrilleBarType = GrilleBarTypes.Radius Then
                                ' dx is the chord from the bar start to the crossing, and
                                ' 2R·asin(dx/2R) turns it into arc length: R = 10 and dx = 10 give
                                ' 2·10·asin(0.5) ≈ 10.47. Below the centre the longer way round,
                                ' 2πR minus that arc, is used.
                                dx = Math.Sqrt(Math.Pow(GBBom.StartX - temp(0), 2) + Math.Pow(GBBom.StartY - temp(1), 2))
                                If temp(1) > oGrilleBar.CenterY Then
                                    x = CSng(2 * GBBom.OSRadius * Math.Asin(dx / 2 / GBBom.OSRadius))
                                Else
                                    x = CSng(GBBom.OSRadius * (2 * Math.PI - 2 * Math.Asin(dx / 2 / GBBom.OSRadius)))
                                End If
                                Dim n1, d2 As Single
                                ' n1 and d2 are the X of the lower-Y drawn end of each bar (the
                                ' start end when the Ys are equal). If they lie within BarT/2 of
                                ' each other, x becomes -1, which fails the range test below and
                                ' drops the crossing.
                                If oGrilleBar.DrawStartY > oGrilleBar.DrawEndY Then
                                    n1 = oGrilleBar.DrawEndX
                                Else
                                    n1 = oGrilleBar.DrawStartX
                                End If
                                If oGBBomList(i).GrilleBar.DrawStartY > oGBBomList(i).GrilleBar.DrawEndY Then
                                    d2 = oGBBomList(i).GrilleBar.DrawEndX
                                Else
                                    d2 = oGBBomList(i).GrilleBar.DrawStartX
                                End If
                                If Math.Abs(n1 - d2) < BarT / 2 Then
                                    x = -1.0
                                Else
                                    ' Crossings within 3·BarT of an end that is not touching
                                    ' anything are dropped the same way; with BarT = 0.5 that is
                                    ' within 1.5 of the end.
                                    If (Not oGrilleBar.StartTouch And x < (3 * BarT)) Or (Not oGrilleBar.EndTouch And (GBBom.Length - x) < (3 * BarT)) Then
                                        x = -1.0
                                    End If
                                End If
                            Else
                                ' For a straight bar, x is the crossing's distance from the start
                                ' projected onto the bar's direction. For example, d = 5 at an
                                ' angle whose cosine is 0.8 gives x = 4.
                                cutA = GetAngle(CSng(GBBom.StartX), CSng(GBBom.StartY), CSng(GBBom.EndX), CSng(GBBom.EndY))
                                d = Math.Sqrt(Math.Pow(temp(0) - GBBom.StartX, 2) + Math.Pow(temp(1) - GBBom.StartY, 2))
                                dlength = Math.Abs(GetAngle(CSng(GBBom.StartX), CSng(GBBom.StartY), CSng(temp(0)), CSng(temp(1))) - cutA)
                                x = CSng(d * Math.Cos(dlength))
                            End If
                            ' Only crossings more than BarT/4 inside both ends of GBBom.Length
                            ' become notches.
                            If x > (BarT / 4) And x < (GBBom.Length - (BarT / 4)) Then
                                'then it is a valid notch
                                Notch = New NotchLocation
                                Notch = New NotchLocation
                                ' Notch coordinates are stored relative to the BOM start point,
                                ' not in drawing coordinates.
                                Notch.x = temp(0) - GBBom.StartX
                                Notch.y = temp(1) - GBBom.StartY
                                If oGBBomList(i).BarIsWideCheckrail Then
                                    Notch.BarIsWideCheckrail = True
                                End If
                                Notch.NotchBarThickness = oGBBomList(i).BarThickness
                                ' Calling with zero stem thicknesses gives the bare centre of the
                                ' crossing, which NotchCenterP keeps beside the stem-adjusted
                                ' point in x and y.
                                temp2 = GetConnectionLoc(oGrilleBar, oGBBomList(i).GrilleBar, BarT, 0, 0)
                                Notch.NotchCenterP = New Point(CSng(temp2(0) - GBBom.StartX), CSng(temp2(1) - GBBom.StartY))
                                ' Length uses the same arc-length formula as x above for radius
                                ' bars and straight-line distance otherwise, so it measures to the
                                ' stem-adjusted point.
                                If oGrilleBar.GrilleBarType = GrilleBarTypes.Radius Then
                                    dx = Math.Sqrt(Math.Pow(GBBom.StartX - temp(0), 2) + Math.Pow(GBBom.StartY - temp(1), 2))
                                    If temp(1) > oGrilleBar.CenterY Then
                                        Notch.Length = CSng(2 * GBBom.OSRadius * Math.Asin(dx / 2 / GBBom.OSRadius))
                                    Else
                                        Notch.Length = CSng(GBBom.OSRadius * (2 * Math.PI - 2 * Math.Asin(dx / 2 / GBBom.OSRadius)))
                                    End If
                                Else
                                    Notch.Length = Math.Sqrt(Math.Pow(Notch.x, 2) + Math.Pow(Notch.y, 2))
                                End If
                                With Notch
                                    If GBBom.BarType = GrilleBarTypes.Radius Then
                                        .NotchWidth = BarT
                                    Else
                                        ' For straight bars the width is twice the gap between the
                                        ' distance to the centre point and to the stem-adjusted
                                        ' point. For example, 5.0 and 4.75 give a width of 0.5;
                                        ' radius bars just use BarT.
                                        .NotchWidth = 2 * Math.Abs(Math.Sqrt(Math.Pow(.NotchCenterP.X, 2) + Math.Pow(.NotchCenterP.Y, 2)) - Notch.Length)
                                    End If
                                End With
                                If oGrilleBar.GrilleBarType <> GrilleBarTypes.Radius Then
                                    If oGBBomList(i).GrilleBar.GrilleBarType <> GrilleBarTypes.Radius Then
                                        Dim a1, a2 As Single
                                        a1 = (oGrilleBar.DrawEndY - oGrilleBar.DrawStartY) / (oGrilleBar.DrawEndX - oGrilleBar.DrawStartX)
                                        a2 = (oGBBomList(i).GrilleBar.DrawEndY - oGBBomList(i).GrilleBar.DrawStartY) / (oGBBomList(i).GrilleBar.DrawEndX - oGBBomList(i).GrilleBar.DrawStartX)
                                        Dim tan1, tan2 As Double
                                        ' CutAngle is set only when both bars are straight; it is
                                        ' 90° minus the difference in direction (taken mod π), in
                                        ' degrees. For example, a 90° crossing gives 0 and a 60°
                                        ' difference gives 30.
                                        tan1 = Math.Atan2(oGrilleBar.DrawEndY - oGrilleBar.DrawStartY, oGrilleBar.DrawEndX - oGrilleBar.DrawStartX)
                                        tan2 = Math.Atan2(oGBBomList(i).GrilleBar.DrawEndY - oGBBomList(i).GrilleBar.DrawStartY, oGBBomList(i).GrilleBar.DrawEndX - oGBBomList(i).GrilleBar.DrawStartX)
                                        If tan1 > tan2 Then
                                            Notch.CutAngle = CSng(((Math.PI / 2 - ((tan1 - tan2) Mod Math.PI)) * 180) / Math.PI)
                                        Else
                                            Notch.CutAngle = CSng(((Math.PI / 2 - ((tan2 - tan1) Mod Math.PI)) * 180) / Math.PI)
                                        End If
                                        Notch.CutAngle = Math.Abs(Notch.CutAngle)
                                    End If
                                End If

                                ' db and da are reused here as distances from the crossing to the
                                ' other bar's start and end. The notch stays full unless the
                                ' crossing lies within BarT of one of those ends.
                                db = Math.Sqrt(Math.Pow(oGBBomList(i).GrilleBar.DrawStartX - temp(0), 2) + Math.Pow(oGBBomList(i).GrilleBar.DrawStartY - temp(1), 2))
                                da = Math.Sqrt(Math.Pow(oGBBomList(i).GrilleBar.DrawEndX - temp(0), 2) + Math.Pow(oGBBomList(i).GrilleBar.DrawEndY - temp(1), 2))
                                Notch.NotchType = NotchTypes.FullNotch
                                If db > BarT And da > BarT Then
                                    Notch.NotchType = NotchTypes.FullNotch
                                Else
                                    'added 3/17/2008
                                    If GBBom.BarType <> GrilleBarTypes.Radius Then
                                        ' NotchP is the midpoint of this bar. Since GBBom does not
                                        ' change inside the loop, NotchP stays Nothing for a
                                        ' radius BOM bar, so that case keeps FullNotch below.
                                        NotchP = New Point(CSng(GBBom.StartX + (GBBom.EndX - GBBom.StartX) / 2), CSng(GBBom.StartY + (GBBom.EndY - GBBom.StartY) / 2))
                                    End If
                                    If oGBBomList(i).GrilleBar.GrilleBarType = GrilleBarTypes.Radius Then
                                        If Not NotchP Is Nothing Then
                                            ' The midpoint's side of the other bar's arc decides
                                            ' the half: outside the radius gives right, and on or
                                            ' inside gives left.
                                            da = Math.Sqrt(Math.Pow(NotchP.X - oGBBomList(i).GrilleBar.CenterX, 2) + Math.Pow(NotchP.Y - oGBBomList(i).GrilleBar.CenterY, 2))
                                            If da > oGBBomList(i).GrilleBar.Radius Then
                                                Notch.NotchType = NotchTypes.HalfNotchRight
                                            Else
                                                Notch.NotchType = NotchTypes.HalfNotchLeft
                                            End If
                                        End If
                                    Else
                                        If GBBom.GrilleBar.GrilleBarType <> GrilleBarTypes.Radius Then
                                            'Next we are detecting for a straight-to-arc half notch case
                                            'Determine the angle following the right hand rule
                                            Dim cutA1, cutA2 As Double

                                            ' cutA2 takes the other bar's direction start-to-end
                                            ' when the crossing is near its start, else
                                            ' end-to-start. Either way it points from the crossing
                                            ' into the other bar.
                                            cutA1 = GetAngle(GBBom.GrilleBar) 'Current grille bar
                                            If db <= BarT Then
                                                cutA2 = GetAngle(oGBBomList(i).GrilleBar) 'Checked arc notch bar
                                            Else '2nd checking type code for break point cases
                                                cutA2 = GetAngle(oGBBomList(i).GrilleBar.DrawEndX, oGBBomList(i).GrilleBar.DrawEndY, oGBBomList(i).GrilleBar.DrawStartX, oGBBomList(i).GrilleBar.DrawStartY) 'Checked arc notch bar
                                            End If
                                            'Normalize the 2 angles to be in the same range following the right hand rule
                                            If cutA2 > cutA1 Then
                                                ' Steps of π bring cutA2 within π of cutA1 before
                                                ' the comparison. For example, cutA1 = 0.5 and cutA2
                                                ' = 4.0 become 0.5 and about 0.858, giving
                                                ' HalfNotchLeft.
                                                Do While (cutA2 - cutA1 > Math.PI)
                                                    cutA2 -= Math.PI
                                                Loop
                                            Else
                                                Do While (cutA1 - cutA2 > Math.PI)
                                                    cutA2 = cutA2 + Math.PI
                                                Loop
                                            End If

                                            If cutA2 > cutA1 Then
                                                Notch.NotchType = NotchTypes.HalfNotchLeft
                                            Else
                                                Notch.NotchType = NotchTypes.HalfNotchRight
                                            End If
                                        Else
                                            'DO NOT change this without checking first. The left vs right cut has to be calculated
                                            'checked This is made to change the notch side. We need to calculate it with out changing the left/right guy
                                            Notch.NotchType = NotchTypes.HalfNotchLeft
                                        End If
                                    End If
                                End If


                                ' Each notch keeps a reference to the bar that cuts it.
                                Notch.GrilleBar = oGBBomList(i).GrilleBar

                                Notches.Add(Notch)

                                ' The four distances run from the crossing to each drawn end of
                                ' both bars; any under BarT counts the joint as a butt joint.
                                dist = New Double() {0, 0, 0, 0}
                                dist(0) = Math.Sqrt(Math.Pow(oGrilleBar.DrawStartX - temp(0), 2) + Math.Pow(oGrilleBar.DrawStartY - temp(1), 2))
                                dist(1) = Math.Sqrt(Math.Pow(oGrilleBar.DrawEndX - temp(0), 2) + Math.Pow(oGrilleBar.DrawEndY - temp(1), 2))
                                dist(2) = Math.Sqrt(Math.Pow(oGBBomList(i).GrilleBar.DrawStartX - temp(0), 2) + Math.Pow(oGBBomList(i).GrilleBar.DrawStartY - temp(1), 2))
                                dist(3) = Math.Sqrt(Math.Pow(oGBBomList(i).GrilleBar.DrawEndX - temp(0), 2) + Math.Pow(oGBBomList(i).GrilleBar.DrawEndY - temp(1), 2))
                                IsNotchEndTouching = False
                                If dist(0) < BarT Or dist(1) < BarT Or dist(2) < BarT Or dist(3) < BarT Then
                                    IsNotchEndTouching = True
                                End If

                                'Determine out of how many notches there are in the BOM
                                If oGrilleBar.GrilleBarType <> GrilleBarTypes.Radius And oGBBomList(i).GrilleBar.GrilleBarType <> GrilleBarTypes.Radius Then
                                    Dim currBarAngle, notchBarAngle As Double
                                    Dim isReminder90 As Boolean
                                    currBarAngle = GetAngle(oGrilleBar) * 180 / Math.PI
                                    notchBarAngle = GetAngle(oGBBomList(i).GrilleBar) * 180 / Math.PI
                                    ' True when the angle difference in degrees is within
                                    ' 0.0001·90 of a multiple of 90, including 0 and 180. For
                                    ' example, 89.995° gives 0.99994, within 0.0001 of 1, so it
                                    ' counts as 90, while 89.9° does not.
                                    isReminder90 = (Math.Abs(currBarAngle - notchBarAngle) / 90 + 0.0001 >= CInt(Math.Abs(currBarAngle - notchBarAngle) / 90)) _
                                        And (Math.Abs(currBarAngle - notchBarAngle) / 90 - 0.0001 <= CInt(Math.Abs(currBarAngle - notchBarAngle) / 90))
                                    If isReminder90 Then
                                        If IsNotchEndTouching Then
                                            GBBom.NumberOfNotches.StraightStraight90ButtJoint += 1
                                        Else
                                            GBBom.NumberOfNotches.StraightStraight90 += 1
                                        End If
                                    Else
                                        If IsNotchEndTouching Then
                                            GBBom.NumberOfNotches.StraightStraightNon90ButtJoint += 1
                                        Else
                                            GBBom.NumberOfNotches.StraightStraightNon90 += 1
                                        End If
                                    End If
                                ElseIf oGrilleBar.GrilleBarType <> GrilleBarTypes.Radius Or oGBBomList(i).GrilleBar.GrilleBarType <> GrilleBarTypes.Radius Then
                                    If IsNotchEndTouching Then
                                        GBBom.NumberOfNotches.StraightRadiusButtJoint += 1
                                    Else
                                        GBBom.NumberOfNotches.StraightRadius += 1
                                    End If
                                Else
                                    GBBom.NumberOfNotches.RadiusRadius += 1
                                End If
                            End If
                        End If
                    End If


                End If
            Next
        End If

        ' The list always holds at least the blank notch, so the sort always runs.
        If Not Notches Is Nothing AndAlso Notches.Count > 0 Then
            Notches.Sort(New NotchCompare(eSortOrder.Ascending))
        End If

        ' Replaces any earlier notch list on the entry.
        GBBom.Notches = Notches
    End Sub

    ''' <summary>
    ''' Counts the bar's radius segments whose centre matches, within 0.0001, some glass radius
    ''' segment's centre but not the bar's own centre, and reports a scallop at two or more. One bar
    ''' segment matching several glass segments counts once per match. Nothing, a non-radius bar or
    ''' glass with no segments gives False.
    ''' </summary>
    Private Function IsRadiusScallop(ByVal oGB As GrilleBar, ByVal oGlass As Glass) As Boolean
        Dim dTolerance As Double = 0.0001
        Dim iNumberOfConcentricArc As Integer = 0
        If oGB IsNot Nothing AndAlso oGB.GrilleBarType = GrilleBarTypes.Radius Then
            If oGlass IsNot Nothing Then
                If oGlass.GlassSegments.Count > 0 Then
                    Dim oSegment As ISegment
                    Dim oGlassRadiusSegment As RadiusSegment
                    For Each oSegment In oGlass.GlassSegments
                        If oSegment.SegmentType = SegmentTypes.Radius Then
                            oGlassRadiusSegment = DirectCast(oSegment, RadiusSegment)
                            Dim oSegmentGrilleBar As ISegment
                            Dim oGrilleBarRadiusSegment As RadiusSegment
                            For Each oSegmentGrilleBar In oGB.GrilleBarSegments
                                If oSegmentGrilleBar.SegmentType = SegmentTypes.Radius Then
                                    oGrilleBarRadiusSegment = DirectCast(oSegmentGrilleBar, RadiusSegment)
                                    If System.Math.Abs(oGlassRadiusSegment.CenterX - oGrilleBarRadiusSegment.CenterX) <= dTolerance And System.Math.Abs(oGlassRadiusSegment.CenterY - oGrilleBarRadiusSegment.CenterY) <= dTolerance Then
                                        If System.Math.Abs(oGB.CenterX - oGrilleBarRadiusSegment.CenterX) <= dTolerance And System.Math.Abs(oGB.CenterY - oGrilleBarRadiusSegment.CenterY) <= dTolerance Then
                                            ' Skips only this bar segment; the inner loop goes on
                                            ' with the next one.
                                            Continue For
                                        End If
                                        iNumberOfConcentricArc += 1

                                    End If

                                End If
                            Next

                        End If

                    Next
                End If
            End If
        End If

        If iNumberOfConcentricArc >= 2 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Unlike IsRadiusScallop, oGB is used without a Nothing check. Non-radius bars get NA, and
    ''' radius bars get Radius unless IsRadiusScallop upgrades them to Scallop.
    ''' </summary>
    Private Function GetRadiusGrilleBarBOMType(ByVal oGB As GrilleBar, ByVal oGlass As Glass) As RadiusGrilleBarBOMType
        Dim oType As RadiusGrilleBarBOMType = RadiusGrilleBarBOMType.NA
        If oGB.GrilleBarType = GrilleBarTypes.Radius Then
            oType = RadiusGrilleBarBOMType.Radius
            If IsRadiusScallop(oGB, oGlass) Then
                oType = RadiusGrilleBarBOMType.Scallop
            End If
        End If
        Return oType
    End Function

#End Region

End Class
