' Reshapes a closed loop of offset outline segments so that each horn becomes a small two-segment
' step, and works out horn sizes from the wrapping's Casing-Jambs-Trim answers. GetHornOffset
' gathers a bottom segment's windows through GetAllWindowsFromCompSegmentWithOffset and sorts
' them. It then writes LeftHornOffset, RightHornOffset and the horn thicknesses onto that segment.
' DrawHorn reads those values for one segment, moves the end of a neighbouring segment, trims the
' current segment and appends two short step segments to the final list. ValidateSegments
' separately filters a segment list down to the segments whose end points lie inside a padded
' boundary box.
Imports WeltaRia
Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

    ''' <summary>
    ''' Treats alCompSegmentsWithOffset as a closed loop: C is the segment before iCurrentSeg and B
    ''' the one after, both wrapping around the list ends. The direction of the current segment
    ''' decides which neighbour each horn attaches to. When it runs from larger to smaller X, the
    ''' left horn sits at its end against B and the right horn at its start against C; otherwise the
    ''' sides swap. Any non-zero offset draws a step, so a negative cut-back offset moves the step
    ''' the opposite way in X. Neighbours and the current segment are changed in place, so later
    ''' calls on the same list see the moved points.
    ''' </summary>
    Private Sub DrawHorn(ByVal iCurrentSeg As Integer, ByVal alCompSegmentsWithOffset As List(Of CompSegmentWithOffset), ByVal FinalCompSegments As List(Of CompSegmentWithOffset))

        'Identify all of the interacting segments
        Dim oCompSegment As CompSegmentWithOffset = Nothing
        Dim oCompSegmentB As CompSegmentWithOffset = Nothing
        Dim oCompSegmentC As CompSegmentWithOffset = Nothing
        Dim oCompSegmentConnPoint As Point = Nothing

        oCompSegment = alCompSegmentsWithOffset(iCurrentSeg)

        ' Index 0 wraps to the last segment, so with three segments C is index 2 for iCurrentSeg 0
        ' and index 1 for iCurrentSeg 2.
        If iCurrentSeg = 0 Then
            'Get the last segment
            oCompSegmentC = alCompSegmentsWithOffset(alCompSegmentsWithOffset.Count - 1)
        Else
            oCompSegmentC = alCompSegmentsWithOffset(iCurrentSeg - 1)
        End If

        ' The last index likewise wraps to 0; with a single segment, B, C and the current segment
        ' are all the same object.
        If iCurrentSeg = alCompSegmentsWithOffset.Count - 1 Then
            'Get the first segment
            oCompSegmentB = alCompSegmentsWithOffset(0)
        Else
            oCompSegmentB = alCompSegmentsWithOffset(iCurrentSeg + 1)
        End If

        'Determine which side to draw Left Horn on
        If (oCompSegment.OffsetSegment.StartPoint.X > oCompSegment.OffsetSegment.EndPoint.X) Then

            'Left Horn
            If oCompSegment.LeftHornOffset <> 0 Then

                'Calculate coordinates of points 
                oCompSegmentConnPoint = SharedLibrary.CalcComLengthHelpers.GetConnectionLoc(oCompSegment.OffsetSegment, oCompSegmentB.OffsetSegment, -oCompSegment.LeftHornThickness, 0)
                ' When B is a straight line with both ends at smaller Y than the connection point,
                ' B is dropped from the final output and the horn is joined to the segment after
                ' it instead.
                If oCompSegmentB.OffsetSegment.Seg.SegmentType = SegmentTypes.Line AndAlso oCompSegmentB.OffsetSegment.StartPoint.Y < oCompSegmentConnPoint.Y AndAlso oCompSegmentB.OffsetSegment.EndPoint.Y < oCompSegmentConnPoint.Y Then
                    FinalCompSegments.Remove(oCompSegmentB) 'Remove CompSegment B
                    ' The replacement is two places past iCurrentSeg with wrap-around, so from the
                    ' last index it is index 1. When iCurrentSeg is the second-to-last index,
                    ' neither branch matches and B stays the segment just removed.
                    If iCurrentSeg = alCompSegmentsWithOffset.Count - 1 AndAlso alCompSegmentsWithOffset.Count > 1 Then
                        oCompSegmentB = alCompSegmentsWithOffset(1)
                    ElseIf (alCompSegmentsWithOffset.Count - 1) >= (iCurrentSeg + 2) Then
                        oCompSegmentB = alCompSegmentsWithOffset(iCurrentSeg + 2)
                    End If
                    ' Recomputed so that the horn meets the replacement segment rather than the
                    ' removed one.
                    oCompSegmentConnPoint = SharedLibrary.CalcComLengthHelpers.GetConnectionLoc(oCompSegment.OffsetSegment, oCompSegmentB.OffsetSegment, -oCompSegment.LeftHornThickness, 0)
                End If
                ' A found connection point becomes B's new start; if none is found, B's start is
                ' only shifted by LeftHornThickness in Y, so the step height still matches the
                ' thickness.
                If Not oCompSegmentConnPoint Is Nothing Then
                    oCompSegmentB.OffsetSegment.StartPoint = oCompSegmentConnPoint
                    Select Case oCompSegmentB.OffsetSegment.Seg.SegmentType 'this code is needed because if the segment is a radius we need to calculate radius end angle 
                        Case SegmentTypes.Radius
                            ' The angle from the arc centre to the new start point is stored as
                            ' RadiusEndAngle; straight lines need no angle update.
                            Dim RadiusEnd As Double = SharedLibrary.DrawingHelpers.GetAngle(CType(oCompSegmentB.OffsetSegment.RadSeg.CenterX, Single), CType(oCompSegmentB.OffsetSegment.RadSeg.CenterY, Single), CType(oCompSegmentConnPoint.X, Single), CType(oCompSegmentConnPoint.Y, Single))
                            oCompSegmentB.OffsetSegment.RadiusEndAngle = RadiusEnd
                    End Select
                Else
                    oCompSegmentB.OffsetSegment.StartPoint.Y += oCompSegment.LeftHornThickness
                End If

                ' Builds the step backwards from B's start: ThirdSplitSeg runs LeftHornOffset in X
                ' up to B, and SecondSplitSeg runs LeftHornThickness in Y up to ThirdSplitSeg's
                ' start. For B start (10, 20), offset 2 and thickness 1.5, Third is (8, 20)-(10,
                ' 20), Second is (8, 18.5)-(8, 20), and the current segment ends at (8, 18.5).
                Dim ThirdSplitSeg As CompSegmentWithOffset = oCompSegment.Copy()
                ThirdSplitSeg.OffsetSegment.EndPoint = oCompSegmentB.OffsetSegment.StartPoint
                ThirdSplitSeg.OffsetSegment.StartPoint = New Point(oCompSegmentB.OffsetSegment.StartPoint.X - oCompSegment.LeftHornOffset, oCompSegmentB.OffsetSegment.StartPoint.Y)
                Dim SecondSplitSeg As CompSegmentWithOffset = ThirdSplitSeg.Copy()
                SecondSplitSeg.OffsetSegment.EndPoint = ThirdSplitSeg.OffsetSegment.StartPoint
                SecondSplitSeg.OffsetSegment.StartPoint = New Point(ThirdSplitSeg.OffsetSegment.StartPoint.X, ThirdSplitSeg.OffsetSegment.StartPoint.Y - oCompSegment.LeftHornThickness)
                ' FirstSplitSeg is not added to the final list; its end point only supplies the
                ' new end of the current segment, which closes the gap to SecondSplitSeg.
                Dim FirstSplitSeg As CompSegmentWithOffset = SecondSplitSeg.Copy()
                FirstSplitSeg.OffsetSegment.EndPoint = SecondSplitSeg.OffsetSegment.StartPoint
                FirstSplitSeg.OffsetSegment.StartPoint = oCompSegment.OffsetSegment.EndPoint

                ' Only the two step pieces are appended; the current segment is trimmed in place
                ' rather than appended again.
                FinalCompSegments.Add(ThirdSplitSeg)
                FinalCompSegments.Add(SecondSplitSeg)

                'Place the new point onto the current original segment and resize
                oCompSegment.OffsetSegment.EndPoint = FirstSplitSeg.OffsetSegment.EndPoint


            End If

            'Right Horn
            If oCompSegment.RightHornOffset <> 0 Then


                'Calculate coordinates of points 
                oCompSegmentConnPoint = SharedLibrary.CalcComLengthHelpers.GetConnectionLoc(oCompSegmentC.OffsetSegment, oCompSegment.OffsetSegment, 0, -oCompSegment.RightHornThickness)


                ' Mirror of the B check: a straight C with both ends at smaller Y than the
                ' connection point is dropped, and the horn joins the segment two places before
                ' iCurrentSeg.
                If oCompSegmentC.OffsetSegment.Seg.SegmentType = SegmentTypes.Line AndAlso oCompSegmentC.OffsetSegment.StartPoint.Y < oCompSegmentConnPoint.Y AndAlso oCompSegmentC.OffsetSegment.EndPoint.Y < oCompSegmentConnPoint.Y Then
                    FinalCompSegments.Remove(oCompSegmentC) 'Remove CompSegment C
                    ' From index 0 the replacement wraps to Count - 2; with only two segments that
                    ' guard fails, and C stays the removed segment.
                    If iCurrentSeg = 0 AndAlso alCompSegmentsWithOffset.Count - 2 > 0 Then
                        'reset CompSegment C
                        oCompSegmentC = alCompSegmentsWithOffset(alCompSegmentsWithOffset.Count - 2)
                    ElseIf (iCurrentSeg - 2) >= 0 Then
                        'reset CompSegment C
                        oCompSegmentC = alCompSegmentsWithOffset(iCurrentSeg - 2)
                    End If
                    oCompSegmentConnPoint = SharedLibrary.CalcComLengthHelpers.GetConnectionLoc(oCompSegmentC.OffsetSegment, oCompSegment.OffsetSegment, 0, -oCompSegment.RightHornThickness)
                End If

                ' C's end moves onto the connection point, and for an arc the start angle is
                ' recomputed from the centre to that point; with no connection point, the end is
                ' shifted by RightHornThickness in Y.
                If Not oCompSegmentConnPoint Is Nothing Then
                    oCompSegmentC.OffsetSegment.EndPoint = oCompSegmentConnPoint
                    Select Case oCompSegmentC.OffsetSegment.Seg.SegmentType 'this code is needed because if the segment is a radius we need to calculate radius start angle 
                        Case SegmentTypes.Radius
                            oCompSegmentC.OffsetSegment.RadiusStartAngle = SharedLibrary.DrawingHelpers.GetAngle(CType(oCompSegmentC.OffsetSegment.RadSeg.CenterX, Single), CType(oCompSegmentC.OffsetSegment.RadSeg.CenterY, Single), CType(oCompSegmentConnPoint.X, Single), CType(oCompSegmentConnPoint.Y, Single))
                    End Select
                Else
                    oCompSegmentC.OffsetSegment.EndPoint.Y += oCompSegment.RightHornThickness
                End If

                ' Builds the step forwards from C's end: SecondSplitSeg runs RightHornOffset in X,
                ' ThirdSplitSeg runs back RightHornThickness in Y, and the current segment then
                ' starts where ThirdSplitSeg ends. For C end (30, 20), offset 2 and thickness 1.5,
                ' Second is (30, 20)-(32, 20), Third is (32, 20)-(32, 18.5), and the current
                ' segment starts at (32, 18.5).
                Dim SecondSplitSeg As CompSegmentWithOffset = oCompSegment.Copy()
                SecondSplitSeg.OffsetSegment.StartPoint = oCompSegmentC.OffsetSegment.EndPoint
                SecondSplitSeg.OffsetSegment.EndPoint = New Point(oCompSegmentC.OffsetSegment.EndPoint.X + oCompSegment.RightHornOffset, oCompSegmentC.OffsetSegment.EndPoint.Y)
                Dim ThirdSplitSeg As CompSegmentWithOffset = SecondSplitSeg.Copy()
                ThirdSplitSeg.OffsetSegment.StartPoint = SecondSplitSeg.OffsetSegment.EndPoint
                ThirdSplitSeg.OffsetSegment.EndPoint = New Point(SecondSplitSeg.OffsetSegment.EndPoint.X, SecondSplitSeg.OffsetSegment.EndPoint.Y - oCompSegment.RightHornThickness)
                Dim FirstSplitSeg As CompSegmentWithOffset = ThirdSplitSeg.Copy()
                FirstSplitSeg.OffsetSegment.StartPoint = ThirdSplitSeg.OffsetSegment.EndPoint
                FirstSplitSeg.OffsetSegment.EndPoint = oCompSegment.OffsetSegment.StartPoint

                FinalCompSegments.Add(SecondSplitSeg)
                FinalCompSegments.Add(ThirdSplitSeg)

                'Place the new point onto the current original segment and resize
                oCompSegment.OffsetSegment.StartPoint = FirstSplitSeg.OffsetSegment.StartPoint

            End If

        Else

            ' In this direction the left horn sits at the start of the current segment against C,
            ' no neighbour is ever removed, and the thickness is applied with the opposite Y sign.
            If oCompSegment.LeftHornOffset <> 0 Then

                'Calculate coordinates of points 
                oCompSegmentConnPoint = SharedLibrary.CalcComLengthHelpers.GetConnectionLoc(oCompSegmentC.OffsetSegment, oCompSegment.OffsetSegment, 0, -oCompSegment.LeftHornThickness)

                ' Without a connection point, C's end is reduced in Y by LeftHornThickness, the
                ' reverse of the shift used in the other direction.
                If Not oCompSegmentConnPoint Is Nothing Then
                    oCompSegmentC.OffsetSegment.EndPoint = oCompSegmentConnPoint
                Else
                    oCompSegmentC.OffsetSegment.EndPoint.Y -= oCompSegment.LeftHornThickness
                End If

                ' The step pieces copy C instead of the current segment. For C end (5, 40), offset
                ' 2 and thickness 1.5, First is (5, 40)-(3, 40), Second is (3, 40)-(3, 41.5), and
                ' the current segment starts at (3, 41.5).
                Dim FirstSplitSeg As CompSegmentWithOffset = oCompSegmentC.Copy()
                FirstSplitSeg.OffsetSegment.StartPoint = oCompSegmentC.OffsetSegment.EndPoint
                FirstSplitSeg.OffsetSegment.EndPoint = New Point(oCompSegmentC.OffsetSegment.EndPoint.X - oCompSegment.LeftHornOffset, oCompSegmentC.OffsetSegment.EndPoint.Y)
                Dim SecondSplitSeg As CompSegmentWithOffset = FirstSplitSeg.Copy()
                SecondSplitSeg.OffsetSegment.StartPoint = FirstSplitSeg.OffsetSegment.EndPoint
                SecondSplitSeg.OffsetSegment.EndPoint = New Point(FirstSplitSeg.OffsetSegment.EndPoint.X, FirstSplitSeg.OffsetSegment.EndPoint.Y + oCompSegment.LeftHornThickness)
                Dim ThirdSplitSeg As CompSegmentWithOffset = SecondSplitSeg.Copy()
                ThirdSplitSeg.OffsetSegment.StartPoint = SecondSplitSeg.OffsetSegment.EndPoint
                ThirdSplitSeg.OffsetSegment.EndPoint = oCompSegment.OffsetSegment.StartPoint

                FinalCompSegments.Add(FirstSplitSeg)
                FinalCompSegments.Add(SecondSplitSeg)

                'Place the new point onto the current original segment and resize
                oCompSegment.OffsetSegment.StartPoint = ThirdSplitSeg.OffsetSegment.StartPoint


            End If

            ' The right horn sits at the end of the current segment against B; GetConnectionLoc
            ' takes B first here, with the thickness as the last argument.
            If oCompSegment.RightHornOffset <> 0 Then


                'Calculate coordinates of points 
                oCompSegmentConnPoint = SharedLibrary.CalcComLengthHelpers.GetConnectionLoc(oCompSegmentB.OffsetSegment, oCompSegment.OffsetSegment, 0, -oCompSegment.RightHornThickness)
                If Not oCompSegmentConnPoint Is Nothing Then
                    oCompSegmentB.OffsetSegment.StartPoint = oCompSegmentConnPoint
                Else
                    oCompSegmentB.OffsetSegment.StartPoint.Y -= oCompSegment.RightHornThickness
                End If

                ' Step pieces copy B and are built backwards from B's start. For B start (50, 40),
                ' offset 2 and thickness 1.5, Third is (52, 40)-(50, 40), Second is (52,
                ' 41.5)-(52, 40), and the current segment ends at (52, 41.5).
                Dim ThirdSplitSeg As CompSegmentWithOffset = oCompSegmentB.Copy()
                ThirdSplitSeg.OffsetSegment.EndPoint = oCompSegmentB.OffsetSegment.StartPoint
                ThirdSplitSeg.OffsetSegment.StartPoint = New Point(oCompSegmentB.OffsetSegment.StartPoint.X + oCompSegment.RightHornOffset, oCompSegmentB.OffsetSegment.StartPoint.Y)
                Dim SecondSplitSeg As CompSegmentWithOffset = ThirdSplitSeg.Copy()
                SecondSplitSeg.OffsetSegment.EndPoint = ThirdSplitSeg.OffsetSegment.StartPoint
                SecondSplitSeg.OffsetSegment.StartPoint = New Point(ThirdSplitSeg.OffsetSegment.StartPoint.X, ThirdSplitSeg.OffsetSegment.StartPoint.Y + oCompSegment.RightHornThickness)
                Dim FirstSplitSeg As CompSegmentWithOffset = SecondSplitSeg.Copy()
                FirstSplitSeg.OffsetSegment.EndPoint = SecondSplitSeg.OffsetSegment.StartPoint
                FirstSplitSeg.OffsetSegment.StartPoint = oCompSegment.OffsetSegment.EndPoint

                FinalCompSegments.Add(ThirdSplitSeg)
                FinalCompSegments.Add(SecondSplitSeg)

                'Place the new point onto the current original segment and resize
                oCompSegment.OffsetSegment.EndPoint = FirstSplitSeg.OffsetSegment.EndPoint

            End If


        End If

    End Sub


    ''' <summary>
    ''' Computes the horn sizes for one segment and writes them back. The sizes stay 0 unless the
    ''' Extended Horns answer is non-empty, the segment's orientation is Bottom, and at least one of
    ''' its windows starts at the floor Y.
    ''' </summary>
    Private Sub GetHornOffset(ByVal alWindows As WindowList, ByVal SourceCommon As AVSACommon, ByRef SourceSegment As CompSegmentWithOffset, ByVal alCompSegmentsWithOffset As List(Of CompSegmentWithOffset))

        Dim iHornSizeLeft As Single = 0.0F
        Dim iHornSizeRight As Single = 0.0F

        Dim sExtHorns As String

        ' Answers are read from the first window's wrapping, so the whole segment is judged by
        ' that one wrapping's Casing-Jambs-Trim answers.
        sExtHorns = GetQuestionCurrentBackEndValue(SourceCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Extended Horns", True)

        If Not sExtHorns = "" AndAlso SourceSegment.OffsetSegment.Orientation = Orientation.Bottom Then
            'Issue 512: create a new collection designed to sort mulled windows
            Dim oWinList As New WeltaRia.WindowList
            ' Collects the windows of the segment and its OriginalSegments, then insertion-sorts
            ' them. Each window goes before the first listed window with a larger StartX (StartY
            ' when the orientation name contains Side), and ties keep their earlier order. StartX
            ' values 40, 10, 25 give [40], then [10, 40], then [10, 25, 40].
            GetAllWindowsFromCompSegmentWithOffset(SourceSegment, oWinList)
            If oWinList.Count > 0 Then
                Dim oSortedList As New WeltaRia.WindowList
                oSortedList.AddRange(oWinList)
                oWinList.Clear()
                For Each oWin As AWindow In oSortedList
                    Dim iIndex As Integer = oWinList.Count
                    For i As Integer = 0 To oWinList.Count - 1
                        If SourceSegment.OffsetSegment.Orientation.ToString.Contains("Side") Then
                            If oWin.StartY < oWinList.Item(i).StartY Then
                                iIndex = i
                                Exit For
                            End If
                        Else
                            If oWin.StartX < oWinList.Item(i).StartX Then
                                iIndex = i
                                Exit For
                            End If
                        End If

                    Next
                    oWinList.Insert(iIndex, oWin)
                Next

            End If

            Dim bShowExtHorns As Boolean = False
            ' Horns are drawn only when some window on the segment starts at the floor Y, compared
            ' with SinglesAreEqual rather than exact equality.
            Dim dStretchoutY As Double = CustomValue("ReturnFloorYCoordinate", SourceCommon, SourceCommon.Windows(0))

            'Loop through windows to check on the mulled end windows
            For Each oWin As AWindow In oWinList
                If CommonConstants.SinglesAreEqual(oWin.StartY, dStretchoutY) Then
                    bShowExtHorns = True
                    Exit For
                End If
            Next

            If bShowExtHorns AndAlso oWinList.Count > 0 Then

                'we used to go throught the windows in the segment to check the window series and the casing 
                'now we just acess the end windows in the wall list, this should allow different series units and cases to be mulled and still draw horns 

                Dim oFirstWinOnSegment As WeltaRia.AWindow = oWinList(0)
                ' After sorting, index 0 holds the smallest start coordinate and feeds the left
                ' horn, while the last index feeds the right horn.
                Dim oLastWinOnSegment As WeltaRia.AWindow = oWinList(oWinList.Count - 1)
                Dim sSillNosingType As String
                Dim sExtCasing As String
                Dim bLFIsdoor As Boolean
                Dim bRFIsDoor As Boolean
                Dim iStandardSideReveal As Single
                Dim sCutBackSize As String
                Dim sCustomHornSize As String

                sSillNosingType = GetQuestionCurrentBackEndValue(SourceCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True)
                'Issue 1951: Need to make sure that the horns are included even without an exterior casing
                sExtCasing = GetQuestionCurrentBackEndValue(SourceCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)

                bLFIsdoor = CC_IsDoor(oFirstWinOnSegment)
                bRFIsDoor = CC_IsDoor(oLastWinOnSegment)

                Select Case sExtHorns

                    Case "No"
                        'apply extendend horns on jambs
                        If sExtCasing = "No Casing" Then
                            ' With No extended horns, horns come only when there is no exterior
                            ' casing. The left side qualifies for a Heritage Series door, or for a
                            ' non-door Heritage or Ultra Series window with a sill nosing answer.
                            ' And binds tighter than OrElse, so an Ultra Series door gets no horn.
                            If bLFIsdoor And oFirstWinOnSegment.SeriesName = "Heritage Series" OrElse (bLFIsdoor = False And sSillNosingType <> "" And (oFirstWinOnSegment.SeriesName = "Heritage Series" Or oFirstWinOnSegment.SeriesName = "Ultra Series")) Then
                                If oFirstWinOnSegment.SeriesName = "Ultra Series" Then
                                    iHornSizeLeft = 1.3125
                                ElseIf oFirstWinOnSegment.SeriesName = "Heritage Series" Then
                                    ' The Heritage size is reduced by the standard side reveal;
                                    ' for example, a reveal of 0.5 gives 1.9375 - 0.5 = 1.4375.
                                    iHornSizeLeft = 1.9375
                                    iStandardSideReveal = CustomValue("ReturnStandardSideRevealForWindow", SourceCommon, oFirstWinOnSegment)
                                    iHornSizeLeft -= iStandardSideReveal
                                End If
                            End If

                            ' Same rule applied to the last window, feeding the right horn.
                            If bRFIsDoor And oLastWinOnSegment.SeriesName = "Heritage Series" OrElse (bRFIsDoor = False And sSillNosingType <> "" And (oLastWinOnSegment.SeriesName = "Heritage Series" Or oLastWinOnSegment.SeriesName = "Ultra Series")) Then
                                If oLastWinOnSegment.SeriesName = "Ultra Series" Then
                                    iHornSizeRight = 1.3125
                                ElseIf oLastWinOnSegment.SeriesName = "Heritage Series" Then
                                    iHornSizeRight = 1.9375
                                    iStandardSideReveal = CustomValue("ReturnStandardSideRevealForWindow", SourceCommon, oLastWinOnSegment)
                                    iHornSizeRight -= iStandardSideReveal
                                End If
                            End If
                        End If
                    Case "Cut Flush with Box"
                        'no Extended Horns, therefore nothing to draw
                    Case "Cut Sill Nosing Back from Box"
                        ' Cut back yields a negative size, which DrawHorn still draws because it
                        ' tests for non-zero. The door OrElse sill-nosing condition reduces to a
                        ' door end or any sill nosing answer.
                        sCutBackSize = GetQuestionCurrentBackEndValue(SourceCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing Cut Back Size", True)
                        If sCutBackSize <> "" Then
                            If bLFIsdoor OrElse (bLFIsdoor = False And sSillNosingType <> "") Then
                                iHornSizeLeft = -CommonConstants.Frac2Num(sCutBackSize)
                            End If
                            If bRFIsDoor OrElse (bRFIsDoor = False And sSillNosingType <> "") Then
                                iHornSizeRight = -CommonConstants.Frac2Num(sCutBackSize)
                            End If
                        End If
                    ' Fixed size of 6 on each qualifying end; answers not listed in the Select
                    ' leave both sizes at 0.
                    Case "6"" on Each Side"
                        If bLFIsdoor OrElse (bLFIsdoor = False And sSillNosingType <> "") Then
                            iHornSizeLeft = 6
                        End If
                        If bRFIsDoor OrElse (bRFIsDoor = False And sSillNosingType <> "") Then
                            iHornSizeRight = 6
                        End If
                    Case "Custom"
                        ' The custom size is parsed with Frac2Num; an empty answer leaves both
                        ' sides at 0.
                        sCustomHornSize = GetQuestionCurrentBackEndValue(SourceCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Custom Extended Horns Size", True)
                        If sCustomHornSize <> "" Then
                            If bLFIsdoor OrElse (bLFIsdoor = False And sSillNosingType <> "") Then
                                iHornSizeLeft = CommonConstants.Frac2Num(sCustomHornSize)
                            End If

                            If bRFIsDoor OrElse (bRFIsDoor = False And sSillNosingType <> "") Then
                                iHornSizeRight = CommonConstants.Frac2Num(sCustomHornSize)
                            End If
                        End If
                End Select
                'Issue 21: We have to reset the horn size to 0 for Left and Right seaments if there are bayed windows present
                If Not oFirstWinOnSegment.ParentWindowset.Dimensions("TipToTip Measurement Type") Is Nothing Then
                    ' Both the dimension and its Brickmould answer must exist before DisplayName
                    ' is read.
                    If Not oFirstWinOnSegment.ParentWindowset.Dimensions("TipToTip Measurement Type").Answers("Brickmould") Is Nothing Then
                        Dim sBrickMouldAnswer As String = oFirstWinOnSegment.ParentWindowset.Dimensions("TipToTip Measurement Type").Answers("Brickmould").DisplayName
                        ' For these answers, each non-rough mull beside an end window is checked.
                        ' A neighbouring window whose StartY minus its fin tip-to-tip BottomOffset
                        ' is below the end window's StartY plus 0.25 cancels that side's horn.
                        ' Neighbour StartY 10 with BottomOffset 1 gives 9, which is under 12 +
                        ' 0.25, so the horn becomes 0.
                        If sBrickMouldAnswer = "Unit Dimension" Or sBrickMouldAnswer.Contains("Brickmould") Then
                            For Each oMull As Mull In oFirstWinOnSegment.LeftMulls
                                If Not oMull.MullType = MullTypes.Rough Then
                                    For Each oWin As AWindow In oMull.LeftWindows
                                        Dim MullOffset As OffsetSettings = LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsetsWindow", New Object() {oWin.ParentWindowset, TipToTipTypes.Fin, oWin})
                                        If oWin.StartY - MullOffset.BottomOffset < oFirstWinOnSegment.StartY + 0.25 Then
                                            iHornSizeLeft = 0
                                        End If
                                    Next
                                End If
                            Next
                            ' The right side repeats the check with the last window's right mulls
                            ' and their right windows.
                            For Each oMull As Mull In oLastWinOnSegment.RightMulls
                                If Not oMull.MullType = MullTypes.Rough Then
                                    For Each oWin As AWindow In oMull.RightWindows
                                        Dim MullOffset As OffsetSettings = LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsetsWindow", New Object() {oWin.ParentWindowset, TipToTipTypes.Fin, oWin})
                                        If oWin.StartY - MullOffset.BottomOffset < oLastWinOnSegment.StartY + 0.25 Then
                                            iHornSizeRight = 0
                                        End If
                                    Next
                                End If

                            Next

                        End If
                    End If
                End If

            End If
        End If

        'Issue 110: Need to set horn thickness in order to make clips
        SourceSegment.LeftHornOffset = iHornSizeLeft
        ' Offsets are written on every call, so a segment that fails any earlier check has its
        ' horns reset to 0.
        SourceSegment.RightHornOffset = iHornSizeRight
        ' Thickness is set only for positive sizes, as OffSet + 0.25, so OffSet 1.25 gives 1.5.
        ' Zero or negative sizes leave the segment's previous thickness in place.
        If iHornSizeLeft > 0 Then
            SourceSegment.LeftHornThickness = SourceSegment.OffSet + 0.25
        End If
        If iHornSizeRight > 0 Then
            SourceSegment.RightHornThickness = SourceSegment.OffSet + 0.25
        End If

    End Sub

    ''' <summary>
    ''' Depth-first walk over OriginalSegments: a segment's own SourceWindow is added before those
    ''' of its children. Contains skips windows already listed, so a window reached through several
    ''' segments appears once, at its first position.
    ''' </summary>
    Private Sub GetAllWindowsFromCompSegmentWithOffset(ByVal SourceSegment As CompSegmentWithOffset, ByRef oWList As WindowList)
        'Get all windows in the SourceSegment and add just the start/end coords in case this segment is mulled.

        If Not SourceSegment.SourceWindow Is Nothing Then
            If Not oWList.Contains(SourceSegment.SourceWindow) Then
                oWList.Add(SourceSegment.SourceWindow)
            End If
        End If
        For Each oCompSeg As CompSegmentWithOffset In SourceSegment.OriginalSegments
            Call GetAllWindowsFromCompSegmentWithOffset(oCompSeg, oWList)
        Next

    End Sub

    ''' <summary>
    ''' Keeps only segments whose start and end points both lie inside the boundary box widened on
    ''' every side. A null or empty input returns an empty list; kept segments are the same
    ''' instances, in their original order.
    ''' </summary>
    Private Function ValidateSegments(ByVal oCompSegmentsWithOffset As List(Of CompSegmentWithOffset), ByVal BoundaryLeft As System.Drawing.PointF, ByVal boundaryRight As System.Drawing.PointF, ByVal MaxOffset As Single) As List(Of CompSegmentWithOffset)

        'Check to make sure the coordinates are within the conditions/parameters of the outer
        'boundary of the building.  This function could be expanded to enlarge or reduce the
        'boundaries (i.e. buffers, etc...)
        Dim CheckPoint As Point
        Dim bInvalidOrientation As Boolean = False
        Dim AllComponentSegments As New List(Of CompSegmentWithOffset)

        If Not oCompSegmentsWithOffset Is Nothing AndAlso oCompSegmentsWithOffset.Count > 0 Then

            ' Single.MinValue means no offset was given and becomes 50. The value is then scaled
            ' by 50, so the default pads by 2500 and MaxOffset 2 pads by 100.
            If MaxOffset = Single.MinValue Then MaxOffset = 50
            'Need to calculate the Appropriate Buffer for the screen
            MaxOffset *= 50
            'Adjust the boundaries for Offset
            BoundaryLeft.X -= MaxOffset
            ' PointF is a structure passed ByVal, so widening the corners here leaves the caller's
            ' points unchanged. With padding 100, corners (0, 0) and (500, 300) become (-100,
            ' -100) and (600, 400).
            BoundaryLeft.Y -= MaxOffset
            boundaryRight.X += MaxOffset
            boundaryRight.Y += MaxOffset

            For i As Integer = 0 To oCompSegmentsWithOffset.Count - 1

                'Start with the movement segments
                bInvalidOrientation = False

                'End Point
                CheckPoint = oCompSegmentsWithOffset(i).OffsetSegment.EndPoint
                ' Comparisons are strict, so a point exactly on the widened edge still counts as
                ' inside.
                If CheckPoint.X < BoundaryLeft.X Or CheckPoint.Y < BoundaryLeft.Y Then
                    bInvalidOrientation = True
                End If
                If CheckPoint.X > boundaryRight.X OrElse CheckPoint.Y > boundaryRight.Y Then
                    bInvalidOrientation = True
                End If
                'Start Point
                CheckPoint = oCompSegmentsWithOffset(i).OffsetSegment.StartPoint
                If CheckPoint.X < BoundaryLeft.X Or CheckPoint.Y < BoundaryLeft.Y Then
                    bInvalidOrientation = True
                End If
                If CheckPoint.X > boundaryRight.X OrElse CheckPoint.Y > boundaryRight.Y Then
                    bInvalidOrientation = True
                End If

                ' A segment is rejected whole if either end falls outside; nothing is clipped.
                If bInvalidOrientation = False Then
                    'Valid
                    AllComponentSegments.Add(oCompSegmentsWithOffset(i))
                End If

            Next

        End If

        Return AllComponentSegments

    End Function

End Class
