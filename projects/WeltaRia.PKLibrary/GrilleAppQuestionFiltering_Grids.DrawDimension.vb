' Builds dimension graphics and orders point sets for the grille calculations in this partial
' class. DrawDimension turns two end points into a labelled dimension line: when no text is given
' it measures the length itself and formats it, then offsets the line and wraps it in a new layer
' for the caller to add. SortPoints orders points by increasing distance from the first point.
' RunGrilleLimitations hands a window to CalcGrilleBom in its limitations mode.
Imports WeltaRia
Imports ZALDETIA.PKTables
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia.SharedLibrary.Enumerations
Imports WeltaRia.SharedLibrary.Calcs.Tolerance

Partial Public Class GrilleAppQuestionFiltering_Grids : Inherits ParadigmPlus.VSAPKLibrary

#Region "Drawing Functions"
    ''' <summary>
    ''' Draws a dimension line.
    ''' </summary>
    Private Function DrawDimension(ByVal StartX As Single, ByVal StartY As Single, ByVal EndX As Single, ByVal EndY As Single, ByVal DimOffset As Single, ByVal DimOrientation As DimOrient, ByVal TextHeight As Single, ByVal RoundOutput As Boolean, Optional ByVal DimText As String = "", Optional ByVal ShowLines As Boolean = True) As Controls.RenderControl.Primes.LayerContainer
        Dim TLayer As New Controls.RenderControl.Primes.LayerContainer("x")
        Dim Line As ParadigmPlus.LineSegment
        Dim Dist As Single
        Dim Orient As Controls.RenderControl.Primes.DimensionOrientation
        ' Supplied text is used unchanged. Otherwise the Euclidean length becomes the label, for
        ' example (0,0) to (1,1) gives 1.41421356.
        If Len(DimText) <= 0 Then
            Dist = Math.Sqrt((StartX - EndX) ^ 2 + (StartY - EndY) ^ 2)
            ' Snaps to the nearest sixteenth, so 1.1 becomes 17.6 sixteenths, then 18, then 1.125.
            ' CLng rounds exact halves to the even whole number.
            If RoundOutput = True Then Dist = CLng(Dist / 0.0625) * 0.0625
            Dist = Math.Round(Dist, 4)
            ' The separator is looked up from the current culture, so the split still works where
            ' the decimal mark is a comma.
            Dim iDecimalPos As Integer = InStr(CStr(Dist), System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            If iDecimalPos > 0 Then
                Dim Frac As String = Mid(CStr(Dist), iDecimalPos + 1)
                ' Cuts to three decimals instead of rounding: 1.4142 keeps "1.414". Shorter
                ' fractions go through Math.Round with three digits.
                If Len(Frac) > 3 Then
                    Dist = CSng(Mid(CStr(Dist), 1, iDecimalPos + 3))
                Else
                    Dist = Math.Round(Dist, 3)
                End If
            Else
                Dist = Math.Round(Dist, 0)
            End If
            DimText = CStr(Dist)
        End If
        ' Maps the library's orientation onto the render control's enum. Any other value leaves
        ' Orient at its default.
        If DimOrientation = DimOrient.Aligned Then
            Orient = Controls.RenderControl.Primes.DimensionOrientation.DimensionAligned
        ElseIf DimOrientation = DimOrient.Horizontal Then
            Orient = Controls.RenderControl.Primes.DimensionOrientation.DimensionHorizontal
        ElseIf DimOrientation = DimOrient.Vertical Then
            Orient = Controls.RenderControl.Primes.DimensionOrientation.DimensionVertical
        End If
        Line = New ParadigmPlus.LineSegment
        Line.StartX = StartX
        Line.StartY = StartY
        Line.EndX = EndX
        Line.EndY = EndY
        ' The drawn line is the measured segment moved by DimOffset. The label is still computed
        ' from the unmoved points.
        Line = SharedLibrary.CalcComLengthHelpers.OffsetLine(Line, DimOffset)
        TLayer.AddPrime(New Controls.RenderControl.Primes.DrawDimensionLine(Line.StartX, Line.StartY, Line.EndX, Line.EndY, 0, DimText, 10, Drawing.Color.White, "Arial", 0, Orient, ShowLines))
        Return TLayer
    End Function
#End Region

#Region "Functions"
    ''' <summary>
    ''' Sorts an array of points into a flow, so mini wires can be inserted.
    ''' </summary>
    ''' <param name="PointA">Array of points to be sorted.</param>
    ''' <param name="Orient">Direction to check from point to point.</param>
    ''' <returns>A sorted array of points.</returns>
    Public Function SortPoints(ByVal PointA() As Point, ByVal Orient As DimOrient) As Point()
        ' Assume that we always start with the first point.
        Dim NewPointA(0) As Point
        ' The first input point is always the anchor, and it is kept even if its X or Y is not
        ' positive.
        NewPointA(0) = PointA(0)
        Dim NewCurrentDist As Double = 0
        'Loop through until it doesn't find anything new.  Each time, loop through all points
        'and compare.
        For Index1 As Integer = 1 To UBound(PointA)
            ' BestDist of 0 means nothing has been found yet in this pass. A candidate must also
            ' be farther than the last point taken, so it replaces the current best only if it is
            ' closer.
            Dim BestDist As Double = 0
            Dim NewCurrentPoint As Point = Nothing
            For Index2 As Integer = 1 To UBound(PointA)
                Dim TestDist As Double
                ' Points whose X or Y is zero or negative are never chosen.
                If PointA(Index2).X > 0 And PointA(Index2).Y > 0 Then
                    If Orient = DimOrient.Aligned Then
                        TestDist = Math.Sqrt((NewPointA(0).X - PointA(Index2).X) ^ 2 + (NewPointA(0).Y - PointA(Index2).Y) ^ 2)
                    ElseIf Orient = DimOrient.Horizontal Then
                        ' Horizontal and vertical distances are signed, so points left of or below
                        ' the anchor never qualify.
                        TestDist = PointA(Index2).X - NewPointA(0).X
                    ElseIf Orient = DimOrient.Vertical Then
                        TestDist = PointA(Index2).Y - NewPointA(0).Y
                    End If
                    ' Horizontal example with anchor (1,1) and points (5,1) and (3,1): the first
                    ' pass takes (3,1) at 2 and the next takes (5,1) at 4. A point at the same
                    ' distance as one already taken fails the strict test and is dropped.
                    If TestDist > NewCurrentDist And (BestDist = 0 Or TestDist < BestDist) Then
                        NewCurrentPoint = PointA(Index2)
                        BestDist = TestDist
                    End If
                End If
            Next
            'If we found something new, we gotta redim the array, add the point,
            'and redefine newdist.  Otherwise, we just exit.
            If Not NewCurrentPoint Is Nothing Then
                ' Each pass adds at most one point, so the outer loop's UBound passes are enough
                ' to take every qualifying point.
                ReDim Preserve NewPointA(UBound(NewPointA) + 1)
                NewPointA(UBound(NewPointA)) = NewCurrentPoint
                If Orient = DimOrient.Aligned Then
                    NewCurrentDist = Math.Sqrt((NewPointA(0).X - NewCurrentPoint.X) ^ 2 + (NewPointA(0).Y - NewCurrentPoint.Y) ^ 2)
                ElseIf Orient = DimOrient.Horizontal Then
                    NewCurrentDist = NewCurrentPoint.X - NewPointA(0).X
                ElseIf Orient = DimOrient.Vertical Then
                    NewCurrentDist = NewCurrentPoint.Y - NewPointA(0).Y
                End If
            End If
        Next
        Return NewPointA
    End Function

    Public Sub RunGrilleLimitations(ByVal oWindow As ParadigmPlus.Window)
        ' All the work is done by CalcGrilleBom, called in its RunGrilleLimitations mode.
        CalcGrilleBom(oWindow, GrilleBOMTypes.RunGrilleLimitations)
    End Sub

#End Region

End Class
