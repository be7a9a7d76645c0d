' Offsets each segment of a SegmentList by a distance and fillets neighbouring offset segments
' together, including the last one back to the first, so the result closes. OffsetSegments offsets
' every segment, fillets it to the one before, and keeps that previous segment only if it still
' has a positive length. If a line was dropped, it calls itself again with a distance of 0 to
' re-fillet what remains. A second overload of GetConfigurationsCompSegs supplies default flags.
Partial Class SharedLibrary
    Inherits VSAPKLibrary

    Partial Public Class CalcComLengthHelpers
        Inherits VSACommon

        ' Accepts a single SegmentList, and Returns a new SegmentList with the offset LineSegments Filleted together
        Public Shared Function OffsetSegments(ByVal SegList As SegmentList, ByVal OffsetDist As Single) As SegmentList

            Dim OSegList As New ParadigmPlus.SegmentList
            Dim Seg As ISegment
            Dim UseSeg As Boolean = True
            Dim OffsetSeg As ISegment = Nothing
            Dim LastOffsetLine As ISegment = Nothing
            Dim FirstOffsetLine As ISegment = Nothing
            Dim segD As Double()
            Dim LineLength As Double
            Dim Linese As LineSegment
            Dim i As Integer = 0

            ' Holds one angle per source segment. Only line segments store their offset angle, so
            ' slots for radius segments stay 0.
            ReDim segD(SegList.Count - 1)

            For Each Seg In SegList

                If Seg.SegmentType = SegmentTypes.LineSegment Then

                    LastOffsetLine = OffsetLine((DirectCast(Seg, LineSegment)), OffsetDist)
                    segD(i) = DrawingHelpers.GetAngle(DirectCast(LastOffsetLine, LineSegment))

                ElseIf Seg.SegmentType = SegmentTypes.RadiusSegment Then

                    LastOffsetLine = OffsetRadius((DirectCast(Seg, RadiusSegment)), OffsetDist)

                End If

                ' On the first pass there is no previous segment. After that, each segment is
                ' filleted to its successor and only then measured and kept, so the output trails
                ' the loop by one.
                If (Not OffsetSeg Is Nothing) Then

                    Fillet(OffsetSeg, LastOffsetLine)

                    If OffsetSeg.SegmentType = SegmentTypes.LineSegment Then

                        Linese = DirectCast(OffsetSeg, LineSegment)

                        ' Signed length along the line's own angle. For example, a line at angle 0
                        ' that goes from X=4 to X=2 after filleting gives (2-4)/cos 0 = -2, so it
                        ' is dropped.
                        If Linese.EndX = Linese.StartX Then
                            LineLength = (Linese.EndY - Linese.StartY) / System.Math.Sin(segD(i - 1))
                        Else
                            LineLength = (Linese.EndX - Linese.StartX) / System.Math.Cos(segD(i - 1))
                        End If

                        If LineLength > 0 Then
                            OSegList.Add(OffsetSeg)
                        Else
                            UseSeg = False
                        End If

                    Else
                        OSegList.Add(OffsetSeg)
                    End If

                End If

                OffsetSeg = LastOffsetLine

                If FirstOffsetLine Is Nothing Then
                    FirstOffsetLine = OffsetSeg
                End If

                i += 1
            Next

            ' Closes the shape by filleting the last offset segment to the first one.
            Fillet(OffsetSeg, FirstOffsetLine)

            If Not IsNothing(OffsetSeg) Then

                If OffsetSeg.SegmentType = SegmentTypes.LineSegment Then

                    Linese = DirectCast(OffsetSeg, LineSegment)

                    If Linese.EndX = Linese.StartX Then
                        LineLength = (Linese.EndY - Linese.StartY) / System.Math.Sin(segD(i - 1))
                    Else
                        LineLength = (Linese.EndX - Linese.StartX) / System.Math.Cos(segD(i - 1))
                    End If

                    If LineLength > 0 Then OSegList.Add(OffsetSeg) Else UseSeg = False

                Else
                    OSegList.Add(OffsetSeg)
                End If

            End If

            ' The first segment was measured before the closing fillet, so it is measured again
            ' and removed if its length is no longer positive.
            If (Not IsNothing(FirstOffsetLine)) Then

                If FirstOffsetLine.SegmentType = SegmentTypes.LineSegment Then

                    Dim testline As LineSegment = DirectCast(FirstOffsetLine, LineSegment)

                    If testline.EndX = testline.StartX Then
                        LineLength = (testline.EndY - testline.StartY) / System.Math.Sin(segD(0))
                    Else
                        LineLength = (testline.EndX - testline.StartX) / System.Math.Cos(segD(0))
                    End If

                    If Not (LineLength > 0) Then
                        UseSeg = False
                        OSegList.Remove(FirstOffsetLine)
                    End If

                End If

            End If

            ' Re-runs the whole process with distance 0 to fillet the remaining segments across
            ' the gaps. Passing 0 also stops this from recursing more than once.
            If UseSeg = False And OffsetDist <> 0 Then

                OSegList = CalcComLengthHelpers.OffsetSegments(OSegList, 0)

            End If

            Return OSegList
        End Function

#Region "WindowList Helper Functions"

        ''' <summary>
        ''' Calls the three-argument overload with both flags set to False.
        ''' </summary>
        Public Shared Function GetConfigurationsCompSegs(ByVal oWindows As WindowList) As CompSegment()
            Return GetConfigurationsCompSegs(oWindows, False, False)
        End Function

#End Region

    End Class

End Class
