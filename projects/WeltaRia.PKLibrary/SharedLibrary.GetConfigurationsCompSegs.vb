' Turns a set of windows into an ordered loop of comp segments tracing their combined outline,
' then passes that loop to CalcCompLengths. GetOuterSegments collects layers for each window: its
' frame or outside layers, or its parametric drawing layers. It adds the mulls that
' IncludeMullInOuterSegment accepts and lets PrimeHelper reduce everything to outer primes.
' GetConfigurationsCompSegs then combines and sorts those primes and converts each one to a line
' or radius segment. It reverses lines whose ends meet neither neighbour and merges collinear
' neighbours until none remain. Option Strict Off is relied on for the implicit casts from
' ArrayList items that drive the line-or-arc detection.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.ApplicationControl
Imports ZALDETIA.DataAccessLibrary
Imports System.Math
Imports ZALDETIA.Controls.RenderControl

Partial Public Class SharedLibrary
    Inherits VSAPKLibrary

    Partial Public Class CalcComLengthHelpers
        Inherits VSACommon


        ''' <summary>
        ''' Gets the configuration component segments.
        ''' </summary>
        ''' <param name="oWindows">A windows collection.</param>
        ''' <param name="SortClockwise">A boolean value indicating if the prime lines should be sorted in a clockwise direction.</param>
        ''' <param name="UseADPIfAvailable">A value indicating if the ADP should be used if available.</param>
        ''' <returns>Returns the component segments.</returns>
        Public Shared Function GetConfigurationsCompSegs(ByVal oWindows As WindowList, ByVal SortClockwise As Boolean, ByVal UseADPIfAvailable As Boolean) As CompSegment()
            ' The windows are copied into an ArrayList because GetOuterSegments and
            ' IncludeMullInOuterSegment take an ArrayList and index into it.
            Dim ListOfWindows As New ArrayList
            For Each oWin As Window In oWindows
                ListOfWindows.Add(oWin)
            Next

            ' Primes come back uncombined and are combined and sorted here with a 0.126 tolerance,
            ' looser than the 0.02 that GetOuterSegments hands to GetOuterPrimes. The sort here is
            ' always called with True; SortClockwise only reaches GetOuterSegments.
            Dim oPrimes As ArrayList = GetOuterSegments(ListOfWindows, False, SortClockwise, UseADPIfAvailable)
            Primes.PrimeHelper.CombinePrimes(oPrimes, 0.126F)
            Primes.PrimeHelper.SortPrimesClockWise(oPrimes, True, 0.126F)

            ' One CompSegment per prime to start with; the array shrinks below if a prime turns
            ' out to be neither a line nor an arc.
            Dim oSegs(-1 + oPrimes.Count) As CompSegment
            Dim oPrimeLine As Primes.DrawLine
            Dim oPrimeArc As Primes.DrawArc
            Dim i As Int32
            For i = 0 To oPrimes.Count - 1
                Try
                    ' Under Option Strict Off this assignment throws when the item is not a
                    ' DrawLine, and the Catch below retries it as a DrawArc, so the exception is
                    ' the line-or-arc test.
                    oPrimeLine = oPrimes(i)
                    oSegs(i).Seg = New LineSegment(oPrimeLine.X1, oPrimeLine.Y1, oPrimeLine.X2, oPrimeLine.Y2)
                    ' Ends within 1/64 in X count as vertical and within 1/64 in Y as horizontal.
                    ' For example, X1 = 5.00 and X2 = 5.01 differ by 0.01, under 0.015625, so the
                    ' line is Up or Down by comparing Y1 with Y2. Slanted lines fall through to
                    ' Right.
                    If Math.Abs(oPrimeLine.X1 - oPrimeLine.X2) <= (1 / 64) Then
                        If oPrimeLine.Y1 < oPrimeLine.Y2 Then
                            oSegs(i).Orientation = Orientation.Up
                        Else
                            oSegs(i).Orientation = Orientation.Down
                        End If
                    ElseIf Math.Abs(oPrimeLine.Y1 - oPrimeLine.Y2) <= (1 / 64) Then
                        If oPrimeLine.X1 < oPrimeLine.X2 Then
                            oSegs(i).Orientation = Orientation.Right
                        Else
                            oSegs(i).Orientation = Orientation.Left
                        End If
                    Else
                        oSegs(i).Orientation = Orientation.Right
                    End If
                Catch
                    Try
                        oPrimeArc = oPrimes(i)

                        ' Width is treated as the arc's diameter, so half of it is the radius.
                        ' StartAngleRaw is in degrees and converted to radians, while EndAngleR is
                        ' passed as is.
                        Dim radw As Single = CSng(oPrimeArc.Width / 2)
                        Dim oSeg As WeltaRia.RadiusSegment

                        ' A negative Group moves the start by the sweep and negates the sweep. For
                        ' example, StartAngleRaw = 30 and EndAngleR = 1.0 give start 0.5236 + 1.0
                        ' = 1.5236 rad and sweep −1.0, instead of start 0.5236 and sweep 1.0.
                        If oPrimeArc.Group < 0 Then
                            oSeg = New RadiusSegment(radw, oPrimeArc.CenterX, oPrimeArc.CenterY, CSng(oPrimeArc.StartAngleRaw * Math.PI / 180 + oPrimeArc.EndAngleR), -oPrimeArc.EndAngleR)
                        Else
                            oSeg = New RadiusSegment(radw, oPrimeArc.CenterX, oPrimeArc.CenterY, CSng(oPrimeArc.StartAngleRaw * Math.PI / 180), oPrimeArc.EndAngleR)
                        End If
                        ' If this arc's end lies within 1/8 of the previous segment's end, the arc
                        ' is flipped the same way again. The LineSegment cast throws when the
                        ' previous segment is an arc, which sends control to the RadiusSegment
                        ' version below. For i = 0 the index −1 throws in both versions, and the
                        ' arc is kept as built.
                        Try
                            'make sure the arc is not supposed to attach to the last arc.
                            'this is a hack job that means there are no arcs next to each other on the same radius
                            If Geometry.Distance(CType(oSegs(i - 1).Seg, WeltaRia.LineSegment).GetEndPoint, oSeg.GetEndPoint) < (1 / 8) Then
                                oSeg = New RadiusSegment(radw, oPrimeArc.CenterX, oPrimeArc.CenterY, oSeg.StartAngle + oSeg.EndAngle, -oSeg.EndAngle)
                            End If
                        Catch
                            Try
                                'make sure the arc is not supposed to attach to the last arc.
                                'this is a hack job that means there are no arcs next to each other on the same radius
                                If Geometry.Distance(CType(oSegs(i - 1).Seg, WeltaRia.RadiusSegment).GetEndPoint, oSeg.GetEndPoint) < (1 / 8) Then
                                    ' Same end-to-end check for a previous arc; any exception here
                                    ' is ignored and the arc stays as it was.
                                    oSeg = New RadiusSegment(radw, oPrimeArc.CenterX, oPrimeArc.CenterY, oSeg.StartAngle + oSeg.EndAngle, -oSeg.EndAngle)
                                End If
                            Catch

                            End Try
                        End Try
                        oSegs(i).Seg = oSeg
                        ' Arcs are always tagged Orientation.Right, whatever their direction.
                        oSegs(i).Orientation = Orientation.Right
                    Catch
                        ' A prime that is neither a DrawLine nor a DrawArc is removed and the
                        ' array shrunk to match. i is stepped back so the item that slid into slot
                        ' i is read on the next pass. The loop exits here when the removed prime
                        ' was the last one in the list.
                        oPrimes.RemoveAt(i)
                        ReDim Preserve oSegs(oPrimes.Count - 1)
                        i -= 1
                        If i >= oPrimes.Count - 1 Then Exit For
                    End Try
                End Try
            Next

            'add in zipper stripes if needed
            Dim oLines(1) As WeltaRia.LineSegment
            Dim dAngle(1) As Double
            Dim bSameSeg() As Boolean
            Dim oSeg1XMod As Single
            Dim oSeg1YMod As Single
            Dim oSeg2XMod As Single
            Dim oSeg2YMod As Single
            Dim o2th As Int32
            ' bSameSeg(i) records whether segment i starts where the previous segment ends, within
            ' 1/64 on both axes, wrapping from the first segment back to the last. For example, a
            ' previous end at (10, 0) and a start at (10, 0.5) differ by 0.5 in Y and give False.
            ' Arcs get −1 coordinates as a marker, so any pair involving an arc stays True.
            ReDim bSameSeg(UBound(oSegs))
            For i = 0 To UBound(oSegs)
                If i = 0 Then
                    o2th = UBound(oSegs)
                Else
                    o2th = i - 1
                End If
                If oSegs(o2th).Seg.SegmentType = WeltaRia.SegmentTypes.Line Then
                    oSeg1XMod = CType(oSegs(o2th).Seg, WeltaRia.LineSegment).EndX
                    oSeg1YMod = CType(oSegs(o2th).Seg, WeltaRia.LineSegment).EndY
                Else
                    oSeg1XMod = -1
                    oSeg1YMod = -1
                End If
                If oSegs(i).Seg.SegmentType = WeltaRia.SegmentTypes.Line Then
                    oSeg2XMod = CType(oSegs(i).Seg, WeltaRia.LineSegment).StartX
                    oSeg2YMod = CType(oSegs(i).Seg, WeltaRia.LineSegment).StartY
                Else
                    oSeg2XMod = -1
                    oSeg2YMod = -1
                End If
                bSameSeg(i) = True
                If oSeg1XMod <> -1 And oSeg1YMod <> -1 And oSeg2XMod <> -1 And oSeg2YMod <> -1 Then
                    If Math.Abs(oSeg2XMod - oSeg1XMod) < (1 / 64) And Math.Abs(oSeg2YMod - oSeg1YMod) < (1 / 64) Then
                    Else
                        bSameSeg(i) = False
                    End If
                End If
            Next


            For i = 0 To UBound(bSameSeg)
                If i = UBound(bSameSeg) Then
                    o2th = 0
                Else
                    o2th = i + 1
                End If
                ' When segment i is disconnected from the one before and the next segment is
                ' disconnected from i, a line i is reversed. For example, a line (0,0)→(10,0)
                ' sitting between a segment ending at (10,0) and one starting at (0,0) becomes
                ' (10,0)→(0,0) and then meets both. The flags are not recomputed after a reversal.
                If bSameSeg(i) = False And bSameSeg(o2th) = False Then
                    'check for zipper stripe
                    'make sure these segments are lines
                    If oSegs(i).Seg.SegmentType = WeltaRia.SegmentTypes.Line Then
                        oSegs(i).Seg = New LineSegment(CType(oSegs(i).Seg, WeltaRia.LineSegment).EndX, CType(oSegs(i).Seg, WeltaRia.LineSegment).EndY, CType(oSegs(i).Seg, WeltaRia.LineSegment).StartX, CType(oSegs(i).Seg, WeltaRia.LineSegment).StartY)
                    End If
                End If
            Next
            Dim bAnglesMatch As Boolean
            ' Each pass merges at most one pair of consecutive lines, wrapping from the last
            ' segment to the first, and then compacts the array and starts over. The loop ends
            ' after a pass with no merge. Arc pairs and line–arc pairs are never merged.
            Do
                bAnglesMatch = False
                For i = 0 To UBound(oSegs)
                    If i = UBound(oSegs) Then
                        o2th = 0
                    Else
                        o2th = i + 1
                    End If
                    If oSegs(i).Seg.SegmentType = WeltaRia.SegmentTypes.Line And oSegs(o2th).Seg.SegmentType = WeltaRia.SegmentTypes.Line Then
                        oLines(0) = oSegs(i).Seg
                        oLines(1) = oSegs(o2th).Seg
                        dAngle(0) = DrawingHelpers.GetAngle(oLines(0))
                        dAngle(1) = DrawingHelpers.GetAngle(oLines(1))


                        ' One degree is 2π/360 ≈ 0.01745 rad. Lines merge when their GetAngle
                        ' values differ by less than that, or when the difference lies within that
                        ' of π. For example, 0.30 and 3.44 differ by 3.14, about 0.0016 from π, so
                        ' they merge. The merged line runs from the first line's start to the
                        ' second line's end.
                        If Math.Abs(dAngle(0) - dAngle(1)) < (2 * Math.PI / 360) Or
                            Math.Abs(Math.Abs(dAngle(0) - dAngle(1)) - Math.PI) < (2 * Math.PI / 360) Then
                            'set the segment i
                            Dim oNewLine As New LineSegment(oLines(0).StartX, oLines(0).StartY, oLines(1).EndX, oLines(1).EndY)
                            oSegs(i).Seg = oNewLine
                            ' The absorbed line is blanked to (0,0,0,0) so the compaction below
                            ' can recognise and drop it. With only one segment, o2th is also 0, so
                            ' the merged line itself is blanked and the array ends up empty.
                            oSegs(o2th).Seg = New LineSegment(0, 0, 0, 0)
                            bAnglesMatch = True
                            Exit For
                        End If


                    ElseIf oSegs(i).Seg.SegmentType = WeltaRia.SegmentTypes.Arc And _
                        oSegs(o2th).Seg.SegmentType = WeltaRia.SegmentTypes.Arc Then

                    End If
                Next

                If bAnglesMatch = True Then
                    ' osegs2 is sized one element smaller, matching the single blanked line; arcs
                    ' are always copied across.
                    Dim osegs2(UBound(oSegs) - 1) As CompSegment
                    o2th = 0
                    For i = 0 To UBound(oSegs)
                        If oSegs(i).Seg.SegmentType = WeltaRia.SegmentTypes.Line Then

                            If CType(oSegs(i).Seg, WeltaRia.LineSegment).StartX = 0 And
                                CType(oSegs(i).Seg, WeltaRia.LineSegment).StartY = 0 And
                                CType(oSegs(i).Seg, WeltaRia.LineSegment).EndX = 0 And
                                CType(oSegs(i).Seg, WeltaRia.LineSegment).EndY = 0 Then
                            Else
                                osegs2(o2th) = oSegs(i)
                                o2th += 1
                            End If
                        Else
                            osegs2(o2th) = oSegs(i)
                            o2th += 1
                        End If
                    Next
                    oSegs = osegs2

                End If
            Loop Until bAnglesMatch = False

            Dim oTemp() As CompSegment = Nothing
            ' An empty segment list returns Nothing without calling CalcCompLengths. This covers
            ' both no primes at all and a list emptied by merging.
            If UBound(oSegs) >= 0 Then
                Dim oSettings As CompSettings
                oTemp = CalcCompLengths(oSegs, oSettings)
            End If

            Return oTemp
        End Function
        ''' <summary>
        ''' Shorthand that gathers outer primes without combining or sorting and without parametric
        ''' drawing layers.
        ''' </summary>
        Public Shared Function GetOuterSegments(ByVal ListOfWindows As ArrayList) As ArrayList
            Return GetOuterSegments(ListOfWindows, False, False, False)
        End Function


        ''' <summary>
        ''' Gets the figure drawing params for the frame primes.
        ''' </summary>
        ''' <param name="ListOfWindows">List of windows these windows should be top level parents with the entire registration elements in them</param>
        ''' <param name="CombinePrimes">Combined continoues primes </param>
        ''' <param name="SortClockwise">Sorted clockwise circular</param>
        ''' <returns>Arrylist of primelines</returns>
        Public Shared Function GetOuterSegments(ByVal ListOfWindows As ArrayList, ByVal CombinePrimes As Boolean, SortClockwise As Boolean, ByVal UseADPIfAvailable As Boolean) As ArrayList

            ' Each window adds one container for its own outline and possibly more for its mulls,
            ' and GetOuterPrimes receives them all in the order they were added.
            Dim oReturnList As New ArrayList
            Dim i As Int32
            For i = 0 To ListOfWindows.Count - 1
                Try
                    Dim oAwindow As WeltaRia.AWindow = ListOfWindows(i)
                    Dim RegExp As System.Text.RegularExpressions.Regex
                    Dim prmContain As New Primes.PrimeContainer
                    Dim prmLayer As Primes.LayerContainer
                    Dim LayerCount As Int32
                    Dim j As Int32

                    ' When allowed and present, parametric drawing layers replace the name-based
                    ' layer search entirely.
                    If UseADPIfAvailable And oAwindow.ADP IsNot Nothing Then
                        Dim oADP As AAdvacnedDrawingParametric = oAwindow.ADP
                        For Each prmLayer In oADP.DrawMeLayers(Nothing)
                            prmContain.AddLayer(prmLayer)
                        Next
                    Else
                        ' The match is case-insensitive and unanchored, so a layer whose name
                        ' merely contains "frame", such as "OuterFrame", is taken.
                        ' IgnorePatternWhitespace has no effect on these patterns because they
                        ' contain no spaces.
                        RegExp = _
                            New System.Text.RegularExpressions.Regex("frame", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.IgnorePatternWhitespace)
                        oAwindow = ListOfWindows(i)
                        LayerCount = 0
                        For j = 0 To CType(oAwindow, WeltaRia.AWindow).oPC.oLayers.Count - 1
                            prmLayer = CType(oAwindow, WeltaRia.AWindow).oPC.oLayers(j)
                            If RegExp.IsMatch(prmLayer.sLayerName) Then
                                prmContain.AddLayer(prmLayer)
                                LayerCount += 1
                            End If
                        Next
                        ' With more than one frame layer, the frame layers are discarded and only
                        ' layers containing "outside" are kept. If none match, the frame layers
                        ' are kept.
                        If LayerCount > 1 Then
                            'Check if outside layer exist and use it
                            Dim prmFrame As Primes.PrimeContainer = prmContain
                            prmContain = New Primes.PrimeContainer
                            RegExp = _
                            New System.Text.RegularExpressions.Regex("outside", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.IgnorePatternWhitespace)
                            For j = 0 To CType(oAwindow, WeltaRia.AWindow).oPC.oLayers.Count - 1
                                prmLayer = CType(oAwindow, WeltaRia.AWindow).oPC.oLayers(j)
                                If RegExp.IsMatch(prmLayer.sLayerName) Then prmContain.AddLayer(prmLayer)
                            Next
                            If prmContain.oLayers.Count = 0 Then prmContain = prmFrame
                        End If
                    End If
                    ' The outline container is added before the mull loops. An exception in those
                    ' loops therefore still leaves this window's outline in the result, while the
                    ' empty Catch skips the window's remaining mulls.
                    oReturnList.Add(prmContain)
                    Dim prContMulls As New Primes.PrimeContainer
                    Dim oMull As Mull
                    ' Only mulls that IncludeMullInOuterSegment accepts are used. Parametric mull
                    ' layers are pooled into one container per window, while a mull without one
                    ' adds its own oPC as a separate container.
                    For j = 0 To CType(oAwindow, WeltaRia.AWindow).LeftMulls.Count - 1
                        oMull = CType(oAwindow, WeltaRia.AWindow).LeftMulls(j)
                        If IncludeMullInOuterSegment(ListOfWindows, oMull) Then
                            If UseADPIfAvailable And oMull.ADP IsNot Nothing Then
                                Dim oADP As AAdvacnedDrawingParametric = oMull.ADP
                                For Each prmLayer In oADP.DrawMeLayers(Nothing)
                                    prContMulls.AddLayer(prmLayer)
                                Next
                            Else
                                oReturnList.Add(oMull.oPC())
                            End If
                        End If
                    Next
                    For j = 0 To CType(oAwindow, WeltaRia.AWindow).RightMulls.Count - 1
                        oMull = CType(oAwindow, WeltaRia.AWindow).RightMulls(j)
                        If IncludeMullInOuterSegment(ListOfWindows, oMull) Then
                            If UseADPIfAvailable And oMull.ADP IsNot Nothing Then
                                Dim oADP As AAdvacnedDrawingParametric = oMull.ADP
                                For Each prmLayer In oADP.DrawMeLayers(Nothing)
                                    prContMulls.AddLayer(prmLayer)
                                Next
                            Else
                                oReturnList.Add(oMull.oPC())
                            End If
                        End If
                    Next
                    For j = 0 To CType(oAwindow, WeltaRia.AWindow).TopMulls.Count - 1
                        oMull = CType(oAwindow, WeltaRia.AWindow).TopMulls(j)
                        If IncludeMullInOuterSegment(ListOfWindows, oMull) Then
                            If UseADPIfAvailable And oMull.ADP IsNot Nothing Then
                                Dim oADP As AAdvacnedDrawingParametric = oMull.ADP
                                For Each prmLayer In oADP.DrawMeLayers(Nothing)
                                    prContMulls.AddLayer(prmLayer)
                                Next
                            Else
                                oReturnList.Add(oMull.oPC())
                            End If
                        End If
                    Next
                    For j = 0 To CType(oAwindow, WeltaRia.AWindow).BottomMulls.Count - 1
                        oMull = CType(oAwindow, WeltaRia.AWindow).BottomMulls(j)
                        If IncludeMullInOuterSegment(ListOfWindows, oMull) Then
                            If UseADPIfAvailable And oMull.ADP IsNot Nothing Then
                                Dim oADP As AAdvacnedDrawingParametric = oMull.ADP
                                For Each prmLayer In oADP.DrawMeLayers(Nothing)
                                    prContMulls.AddLayer(prmLayer)
                                Next
                            Else
                                oReturnList.Add(oMull.oPC())
                            End If
                        End If
                    Next
                    If prContMulls.oLayers.Count > 0 Then
                        oReturnList.Add(prContMulls)
                        'so i place all mulls i all windows in one container
                        'this is because they should not be continues
                    End If
                Catch
                End Try
            Next
            ' The caller's combine and sort flags go to GetOuterPrimes along with a fixed 0.02
            ' tolerance.
            Return Primes.PrimeHelper.GetOuterPrimes(oReturnList, CombinePrimes, SortClockwise, 0.02F)
        End Function
        'GetOuterSegments
        Public Shared Function IncludeMullInOuterSegment(ByVal ListOfWindows As ArrayList, ByVal oMull As WeltaRia.Mull) As Boolean
            ' Returns True once the mull is found as a left mull of one window and a right mull of
            ' another, or as a top mull and a bottom mull. A mull seen on one side only gives
            ' False, as do a null or empty list.
            If ListOfWindows Is Nothing Then Return False
            If ListOfWindows.Count = 0 Then Return False
            Dim oCount As Int32
            Dim oWin As WeltaRia.AWindow

            Dim oCountLeft As Int32
            Dim oCountRight As Int32
            Dim oCountTop As Int32
            Dim oCountBottom As Int32
            For oCount = 0 To ListOfWindows.Count - 1
                oWin = ListOfWindows(oCount)
                If oWin Is Nothing = False Then
                    ' The ElseIf chain counts each window at most once, checking Left, Right, Top
                    ' and Bottom in that order, so a window listing the mull on two sides counts
                    ' only for the first match. Example: window A has mull M in RightMulls and
                    ' window B has M in LeftMulls; after B, left = 1 and right = 1, so the result
                    ' is True.
                    If oWin.LeftMulls.Contains(oMull) = True Then
                        oCountLeft += 1
                    ElseIf oWin.RightMulls.Contains(oMull) = True Then
                        oCountRight += 1
                    ElseIf oWin.TopMulls.Contains(oMull) = True Then
                        oCountTop += 1
                    ElseIf oWin.BottomMulls.Contains(oMull) = True Then
                        oCountBottom += 1
                    End If
                    If oCountLeft >= 1 AndAlso oCountRight >= 1 Then
                        Return True
                    ElseIf oCountTop >= 1 AndAlso oCountBottom >= 1 Then
                        Return True
                    End If
                End If
            Next
            ' Reached when no window pair holds the mull on opposite sides, including when every
            ' entry is Nothing.
            Return False

        End Function
        'IncludeMullInOuterSegment

    End Class

End Class
