' Locates and builds grille bars for prairie patterns. FindPrairieBar narrows a list of existing
' bars to the candidates for one glass segment, fixes a reference point on that segment, and steps
' outward by distance to pick the bar that the ladder counts ask for. GetBarLocs runs two passes,
' horizontal then vertical, over the glass's comp segments. For each side named in the direction
' strings it adds an offset line or radius bar, and it can also add a centered bar.
' ValidateDuplicateBar tests a new bar against a list for coincidence, and GetSupportBarType
' resolves the support-bar setting from the joinery info and the glass's question answer.
Imports WeltaRia
Imports WeltaRia.BasePatternLibrary

Partial Public MustInherit Class PrairieBasePattern
    Inherits PatternLibrary

    ''' <summary>
    ''' Returns the bar at the ladder count's position from the segment, counting the nearest first.
    ''' It returns Nothing when the count is zero, when the orientation has no count, or when the
    ''' bar is not reached within the pass limit. AllPrairieBars is iterated for orientations 1 to
    ''' 6, so it must not be Nothing there.
    ''' </summary>
    Public Overridable Function FindPrairieBar(ByVal oGlass As Glass, ByVal CurrentSegment As DrawSurroundRoutines.CompSegment, ByVal AllPrairieBars As GrilleBarList, ByVal ForDivisionPoint As Boolean) As GrilleBar

        Dim oGBList As GrilleBarList
        ' GetLadderCount fills this. Its Head, Sill, LeftSide and RightSide values decide how many
        ' bars are stepped over.
        Dim oLadder As New LadderSegs

        Dim oGB As GrilleBar
        ' This is both the result and the loop's stop flag: the search runs until it is set.
        Dim oNoSBarGB As GrilleBar = Nothing

        Dim dRadX As Single
        Dim dRadY As Single
        ' When set, the distance measure switches from perpendicular distance to distance from the
        ' bar midpoint to the reference point.
        Dim bSloped As Boolean = False

        GetLadderCount(oGlass, oLadder)

        oGBList = New GrilleBarList

        ' Orientations 1, 3, 5 and 6 gather verticals, boundaries and diagonals; 2 and 4 gather
        ' horizontals and diagonals. Any other orientation leaves the list empty and the reference
        ' point at zero.
        Select Case CurrentSegment.Orientation
            Case 1, 3, 5, 6
                For Each oGB In AllPrairieBars
                    Select Case oGB.GrilleBarType
                        ' Inside this branch the bar type is always eVertical, so the bar is added
                        ' for a line segment and never for a rake segment.
                        Case WeltaRia.GrilleBarTypes.eVertical
                            Select Case CurrentSegment.Seg.SegmentType
                                Case WeltaRia.SegmentTypes.eLine
                                    Select Case oGB.GrilleBarType
                                        Case WeltaRia.GrilleBarTypes.eBoundary
                                        Case Else
                                            oGBList.Add(oGB)
                                    End Select
                                Case WeltaRia.SegmentTypes.eRake
                                    Select Case oGB.GrilleBarType
                                        Case WeltaRia.GrilleBarTypes.eBoundary
                                            oGBList.Add(oGB)
                                    End Select
                            End Select

                        Case WeltaRia.GrilleBarTypes.eBoundary
                            ' Boundary bars depend on the shape code. The first group always
                            ' qualifies and the second only passes the vertical-count test; 20,
                            ' 21, 25, 26 and every other code add nothing.
                            Select Case oGlass.GlassShape
                                Case 12, 13, 15, 18, 19, 23
                                    oGBList.Add(oGB)

                                Case 14, 16, 17, 22, 24, 27
                                    'I know the following none of the prairie patterns.  No yet anyways

                                    Dim iVertBarCount As Integer = 0
                                    Dim oGBCheckVert As GrilleBar
                                    For Each oGBCheckVert In AllPrairieBars
                                        Select Case oGBCheckVert.GrilleBarType
                                            Case WeltaRia.GrilleBarTypes.eVertical
                                                iVertBarCount += 1
                                        End Select
                                    Next
                                    ' Example: with 3 vertical bars and oLadder.Sill = 3 the
                                    ' boundary is kept; with Sill = 2 it is kept only when
                                    ' ForDivisionPoint is False.
                                    If iVertBarCount = oLadder.Sill Or (ForDivisionPoint = False) Then
                                        'we need to have the same number of horizonal and vertical bars to do this on a prairie window
                                        oGBList.Add(oGB)
                                    End If

                                Case 20, 21, 25, 26

                                Case Else
                                    'Do nothing yet

                            End Select

                        Case WeltaRia.GrilleBarTypes.eDiagonal
                            ' Diagonals count only when both ends touch. They are then added for
                            ' line segments and, as with verticals, never for rake segments.
                            If oGB.StartTouch AndAlso oGB.EndTouch Then
                                Select Case CurrentSegment.Seg.SegmentType
                                    Case WeltaRia.SegmentTypes.eLine
                                        Select Case oGB.GrilleBarType
                                            Case WeltaRia.GrilleBarTypes.eBoundary
                                            Case Else
                                                oGBList.Add(oGB)
                                        End Select
                                    Case WeltaRia.SegmentTypes.eRake
                                        Select Case oGB.GrilleBarType
                                            Case WeltaRia.GrilleBarTypes.eBoundary
                                                oGBList.Add(oGB)
                                        End Select
                                End Select
                            End If
                    End Select
                Next

                ' A level segment keeps the reference at (0, start Y). A line segment whose ends
                ' differ in Y by more than 1/128 is treated as sloped, e.g. (0,40) to (30,46)
                ' gives a reference of (15,43).
                dRadX = 0.0
                dRadY = CurrentSegment.StartPoint.Y

                If Math.Abs(CurrentSegment.StartPoint.Y - CurrentSegment.EndPoint.Y) > 1 / 128 AndAlso CurrentSegment.Seg.SegmentType = WeltaRia.SegmentTypes.eLine Then
                    bSloped = True
                    dRadY = (CurrentSegment.StartPoint.Y + CurrentSegment.EndPoint.Y) / 2.0
                    dRadX = (CurrentSegment.StartPoint.X + CurrentSegment.EndPoint.X) / 2.0
                End If

                ' These top-side overrides run after the sloped midpoint step, so they win over
                ' it.
                Select Case CurrentSegment.Orientation
                    Case 3 'top
                        Select Case oGlass.GlassShape
                            Case 13, 19, 23    'Trapezoid, Spring
                                ' For shapes 13, 19 and 23 the end point replaces a lower
                                ' reference Y. In the sloped example above, 43 < 46, so the
                                ' reference becomes (30,46).
                                If dRadY < CurrentSegment.EndPoint.Y Then
                                    dRadY = CurrentSegment.EndPoint.Y
                                    dRadX = CurrentSegment.EndPoint.X
                                End If

                            Case 12, 18   'Circle Bottom, Eyebrow
                                ' For 12 and 18 with an inside radius the reference is the point
                                ' ISRadius above the arc center, e.g. center (20,10) and ISRadius
                                ' 15 give (20,25).
                                If CurrentSegment.ISRadius > 0 Then
                                    dRadX = CurrentSegment.RadSeg.CenterX
                                    dRadY = CurrentSegment.RadSeg.CenterY + CurrentSegment.ISRadius
                                End If

                            Case Else 'Queen Anne, Hexagon, Heptagon, Octagon, Half Octagon
                                ' Other shapes with an inside radius keep the current Y and take
                                ' the start point's X.
                                If CurrentSegment.ISRadius > 0 Then
                                    dRadX = CurrentSegment.StartPoint.X
                                End If
                        End Select
                End Select

            ' Side segments ignore boundaries and verticals entirely.
            Case 2, 4   'Left and Right 
                For Each oGB In AllPrairieBars
                    Select Case oGB.GrilleBarType
                        Case WeltaRia.GrilleBarTypes.eHorizontal
                            oGBList.Add(oGB)
                        Case WeltaRia.GrilleBarTypes.eDiagonal
                            If oGB.StartTouch AndAlso oGB.EndTouch Then
                                oGBList.Add(oGB)
                            End If
                    End Select
                Next
                ' Sides use (start X, 0). A lean of more than 1/128 in X moves only X to the
                ' midpoint while Y stays 0, and it turns on midpoint distance.
                dRadX = CurrentSegment.StartPoint.X
                dRadY = 0.0
                If Math.Abs(CurrentSegment.StartPoint.X - CurrentSegment.EndPoint.X) > 1 / 128 Then
                    bSloped = True
                    dRadX = (CurrentSegment.StartPoint.X + CurrentSegment.EndPoint.X) / 2.0
                End If
        End Select


        ' Orientations 5 and 6 get no count here, so iBarCount stays 0 and the method returns
        ' Nothing.
        Dim iBarCount As Integer
        Select Case CurrentSegment.Orientation
            Case 3  'Top
                iBarCount = oLadder.Head
            Case 1  'Bottom
                iBarCount = oLadder.Sill
            Case 2  'Left
                iBarCount = oLadder.LeftSide
            Case 4  'Right
                iBarCount = oLadder.RightSide
        End Select

        Dim oNewList As New GrilleBarList
        Dim iCount As Integer = 0
        Dim dTestLength As Single


        ' Each pass moves the nearest remaining candidate into oNewList. The pass in which
        ' oNewList already holds iBarCount - 1 bars returns that pass's nearest, giving the
        ' iBarCount-th nearest. With iBarCount 3, passes 1 and 2 set aside the two nearest and
        ' pass 3 returns the third.
        Do Until Not (oNoSBarGB Is Nothing)
            If iBarCount = 0 Then
                'We have returned the sill or jack bar so exit routine
                Return Nothing
            Else
                Dim dLength As Single
                Dim oLenBar As GrilleBar = Nothing
                ' Ties go to the later bar in the list because the comparison below uses <=.
                For Each oGB In oGBList
                    dTestLength = DrawSurroundRoutines.Calculate_Perpendicular_Distance(oGB.DrawStartX, oGB.DrawStartY, oGB.DrawEndX, oGB.DrawEndY,
                                dRadX, dRadY)

                    Select Case oGlass.GlassShape
                        Case WeltaRia.WindowTypes.eCircleTop, WeltaRia.WindowTypes.eEyebrow
                            If oGB.GrilleBarType = GrilleBarTypes.eBoundary Then
                                ' For circle-top and eyebrow boundary bars, the point (CenterX,
                                ' CenterY + Radius) is passed as both ends of the measured line.
                                dTestLength = DrawSurroundRoutines.Calculate_Perpendicular_Distance(oGB.CenterX, oGB.CenterY + oGB.Radius, oGB.CenterX, oGB.CenterY + oGB.Radius,
                                    dRadX, dRadY)
                            End If
                    End Select

                    ' On a sloped segment this midpoint distance replaces both measures above.
                    If bSloped Then
                        dTestLength = DrawSurroundRoutines.CalcLength((oGB.DrawStartX + oGB.DrawEndX) / 2.0, (oGB.DrawStartY + oGB.DrawEndY) / 2.0, dRadX, dRadY)
                    End If
                    If (oLenBar Is Nothing) OrElse dTestLength <= dLength Then
                        dLength = dTestLength
                        oLenBar = oGB
                        ' A candidate within 1/128 of the reference ends the search after this
                        ' pass. It is returned whatever the count, because the loop condition then
                        ' sees oNoSBarGB set.
                        If dTestLength <= 1 / 128 Then
                            oNoSBarGB = oLenBar
                        End If
                    End If
                Next

                ' Once the candidates run out, oLenBar stays Nothing and the pass changes nothing.
                ' The loop then ends only at the pass cap and returns Nothing.
                If Not oLenBar Is Nothing Then
                    If oNewList.Count = iBarCount - 1 Then
                        'Return this bar
                        oNoSBarGB = oLenBar
                    Else
                        oNewList.Add(oLenBar)
                        oGBList.Remove(oLenBar)
                    End If
                End If
            End If

            ' Passes are capped at five (iCount 0 to 4). An iBarCount of 5 is returned on the last
            ' pass, but 6 or more yields Nothing unless a bar lies within 1/128 of the reference.
            If iCount < 4 Then
                iCount = iCount + 1
            Else
                Exit Do
            End If
        Loop

        Return oNoSBarGB

    End Function

    ''' <summary>
    ''' Starts from the joinery's SupportBarsValid value. Only when that value is OptionalSupports
    ''' and the "Support Bars" question is found does the answer's backend name override it. Any
    ''' other answer keeps OptionalSupports, and a Nothing glass keeps the joinery value.
    ''' </summary>
    Private Function GetSupportBarType(ByVal oGlass As Glass, ByVal joineryI As JoineryInfoPrairie) As SupportBarsValid
        GetSupportBarType = joineryI.SupportBarsValid

        If Not oGlass Is Nothing Then
            Dim oQuesSupport As Question = oGlass.Questions.Item("Support Bars")
            If Not oQuesSupport Is Nothing Then
                If joineryI.SupportBarsValid = SupportBarsValid.OptionalSupports Then
                    Select Case oQuesSupport.CurrentAnswer.BackendName
                        Case "Stub Supports"
                            GetSupportBarType = SupportBarsValid.StubSupports
                        Case "Full Supports"
                            GetSupportBarType = SupportBarsValid.FullSupports
                    End Select
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Returns True when oNewGB coincides with a bar in oGBList. Bar types other than boundary,
    ''' horizontal, vertical and diagonal always give False.
    ''' </summary>
    Private Function ValidateDuplicateBar(ByVal oGBList As GrilleBarList, ByVal oNewGB As GrilleBar) As Boolean
        Dim oGB As GrilleBar

        Select Case oNewGB.GrilleBarType
            Case WeltaRia.GrilleBarTypes.eBoundary
                For Each oGB In oGBList
                    If oGB.GrilleBarType = oNewGB.GrilleBarType Then
                        ' A boundary matches only another boundary whose start, end and center
                        ' each agree within 1/32 per coordinate; Radius is not compared.
                        If Math.Abs(oGB.DrawStartX - oNewGB.DrawStartX) < 1 / 32 _
AndAlso Math.Abs(oGB.DrawStartY - oNewGB.DrawStartY) < 1 / 32 _
AndAlso Math.Abs(oGB.DrawEndX - oNewGB.DrawEndX) < 1 / 32 _
AndAlso Math.Abs(oGB.DrawEndY - oNewGB.DrawEndY) < 1 / 32 _
AndAlso Math.Abs(oGB.CenterX - oNewGB.CenterX) < 1 / 32 _
AndAlso Math.Abs(oGB.CenterY - oNewGB.CenterY) < 1 / 32 Then
                            Return True
                        End If
                    End If
                Next

            ' The stored bar's type is not checked for line types, so a horizontal can match a
            ' diagonal lying on the same line.
            Case WeltaRia.GrilleBarTypes.eHorizontal, WeltaRia.GrilleBarTypes.eVertical, WeltaRia.GrilleBarTypes.eDiagonal
                Dim dLength As Single
                Dim dTestLength As Single
                Dim dTestLength2 As Single
                ' Both ends of the stored bar must lie within 0.001 of the line through the new
                ' bar, which makes the two collinear.
                dLength = 0.001
                For Each oGB In oGBList
                    dTestLength = DrawSurroundRoutines.Calculate_Perpendicular_Distance(oNewGB.DrawStartX, oNewGB.DrawStartY, oNewGB.DrawEndX, oNewGB.DrawEndY,
                        oGB.DrawStartX, oGB.DrawStartY)

                    dTestLength2 = DrawSurroundRoutines.Calculate_Perpendicular_Distance(oNewGB.DrawStartX, oNewGB.DrawStartY, oNewGB.DrawEndX, oNewGB.DrawEndY,
                    oGB.DrawEndX, oGB.DrawEndY)

                    ' Collinear bars count only if an endpoint of one lies on the other. New
                    ' (0,5)-(10,5) against (12,5)-(20,5) shares no point, so the loop moves on.
                    ' Against (5,5)-(15,5), the point (5,5) lies on the new bar and True is
                    ' returned.
                    If dTestLength < dLength And dTestLength2 < dLength Then
                        If Not DrawSurroundRoutines.IsPointOnGrilleBar(oGB, New Point(oNewGB.DrawStartX, oNewGB.DrawStartY)) Then
                            If Not DrawSurroundRoutines.IsPointOnGrilleBar(oGB, New Point(oNewGB.DrawEndX, oNewGB.DrawEndY)) Then
                                If Not DrawSurroundRoutines.IsPointOnGrilleBar(oNewGB, New Point(oGB.DrawStartX, oGB.DrawStartY)) Then
                                    If Not DrawSurroundRoutines.IsPointOnGrilleBar(oNewGB, New Point(oGB.DrawEndX, oGB.DrawEndY)) Then
                                        Continue For
                                    End If
                                End If
                            End If
                        End If

                        Return True
                    End If
                Next
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Pass n = 0 handles "Bottom" and "Top" in HorzStr, and n = 1 handles "Left" and "Right" in
    ''' VertStr. Each pass may also add a centered bar when its string contains "Centered". The
    ''' offset arguments are subtracted from the negated joinery offsets.
    ''' </summary>
    Private Function GetBarLocs(ByVal oGlass As Glass, ByVal oSurroundGlass As Glass, ByVal oSpacerGlass As Glass, ByVal VertStr As String, ByVal HorzStr As String,
ByVal SillOffset As Single, ByVal SideOffset As Single, ByVal HeadOffset As Single) As GrilleBarList

        Dim oGBList As New GrilleBarList
        Dim i As Integer
        Dim n As Integer
        Dim sinning As Boolean
        Dim CompO As DrawSurroundRoutines.CompSettings
        Dim dAngle As Double
        'to keep it so I minus boundary bar thickness but I need to also minus half bar

        'This will go through twice for horzstr and vertstr
        Dim joineryI As JoineryInfoPrairie = GetJoineryTypeForPatternPrairie(oGlass)

        ' Both DO-segment start points read the opening segments; any other start point reads the
        ' glass segments.
        Dim arSegments() As DrawSurroundRoutines.CompSegment
        Select Case joineryI.DivisionStartPoint
            Case BasePatternLibrary.DivisionStartPointEnum.StartOnDOSegments
                arSegments = DrawSurroundRoutines.GetCompSegments(oGlass.DOSegments, oGlass.GlassShape, oGlass.GlassFacing)
            Case BasePatternLibrary.DivisionStartPointEnum.StartOnOpening
                arSegments = DrawSurroundRoutines.GetCompSegments(oGlass.DOSegments, oGlass.GlassShape, oGlass.GlassFacing)
            Case Else
                arSegments = DrawSurroundRoutines.GetCompSegments(oGlass.GlassSegments, oGlass.GlassShape, oGlass.GlassFacing)
        End Select

        arSegments = DrawSurroundRoutines.CalcCompLengths(arSegments, CompO)

        For n = 0 To 1
            For i = 0 To UBound(arSegments)
                ' In pass 0 any orientation other than 1, 2 and 4 counts as a top, so 3, 5 and 6
                ' all follow "Top".
                sinning = False
                If n = 0 Then
                    Select Case arSegments(i).Orientation
                        Case 1
                            If InStr(HorzStr, "Bottom") > 0 Then sinning = True
                        Case 2
                        Case 4
                        Case Else
                            If InStr(HorzStr, "Top") > 0 Then sinning = True
                    End Select
                ElseIf n = 1 Then
                    Select Case arSegments(i).Orientation
                        Case 1
                        Case 2
                            If InStr(VertStr, "Left") > 0 Then sinning = True
                        Case 4
                            If InStr(VertStr, "Right") > 0 Then sinning = True
                    End Select
                End If

                If sinning Then
                    'Need to recalc arSegments using the correct offset
                    With arSegments(i)
                        ' All three offsets are reset before each segment, so only the current
                        ' side's offset feeds CalcCompLengths.
                        CompO.HeadO = 0
                        CompO.SideO = 0
                        CompO.SillO = 0
                        Select Case arSegments(i).Orientation
                            Case 3, 5, 6
                                'Top tops, diagional tops, etc
                                If joineryI.DivisionEndPoint = BasePatternLibrary.DivisionType.NoDivision Then
                                    CompO.HeadO = joineryI.LightSpeed_HeadOffset * -1 - HeadOffset - Grilleapp.BarThickness / 2.0
                                Else
                                    CompO.HeadO = joineryI.LightSpeed_HeadOffset * -1 - HeadOffset
                                End If
                            Case 2, 4
                                If joineryI.DivisionEndPoint = BasePatternLibrary.DivisionType.NoDivision Then
                                    CompO.SideO = joineryI.LightSpeedWidthOffset * -1 - SideOffset - Grilleapp.BarThickness / 2.0
                                Else
                                    CompO.SideO = joineryI.LightSpeedWidthOffset * -1 - SideOffset
                                End If
                            Case 1
                                If joineryI.DivisionEndPoint = BasePatternLibrary.DivisionType.NoDivision Then
                                    CompO.SillO = joineryI.LightSpeed_SillOffset * -1 - SillOffset - Grilleapp.BarThickness / 2.0
                                Else
                                    CompO.SillO = joineryI.LightSpeed_SillOffset * -1 - SillOffset
                                End If
                        End Select

                        Dim arCompSeg() As DrawSurroundRoutines.CompSegment
                        arCompSeg = DrawSurroundRoutines.CalcCompLengths(arSegments, CompO)

                        Dim j As Integer
                        ' Every comp segment sharing segment i's orientation gets a bar, so
                        ' several tops each receive one.
                        For j = 0 To UBound(arCompSeg)
                            If arCompSeg(j).Orientation = arSegments(i).Orientation Then
                                'We need to get a radius grille bar
                                If arCompSeg(j).OSRadius > 0 Then
                                    Dim arSegmentsDO() As DrawSurroundRoutines.CompSegment
                                    ' Radius bars are built from the opening segments instead,
                                    ' offset by the head value copied into CompO2.
                                    arSegmentsDO = DrawSurroundRoutines.GetCompSegments(oGlass.DOSegments, oGlass.GlassShape, oGlass.GlassFacing)

                                    'Now I need to offset the opening radius


                                    Dim CompO2 As DrawSurroundRoutines.CompSettings
                                    CompO2.HeadO = CompO.HeadO
                                    Dim arCompSeg2() As DrawSurroundRoutines.CompSegment
                                    ' The correction runs only when both arrays have the same
                                    ' length, because index i is used in both. Filling RadSeg from
                                    ' Seg also changes arSegments for later iterations.
                                    If UBound(arSegments) = UBound(arSegmentsDO) Then
                                        If arSegments(i).RadSeg Is Nothing And Not (arSegments(i).Seg Is Nothing) Then
                                            arSegments(i).RadSeg = arSegments(i).Seg
                                        End If
                                        If arSegmentsDO(i).RadSeg Is Nothing And Not (arSegmentsDO(i).Seg Is Nothing) Then
                                            arSegmentsDO(i).RadSeg = arSegmentsDO(i).Seg
                                        End If

                                        ' Following the note below, a glass radius of 6 and an
                                        ' opening radius of 5.99960693 add 0.00039307 to HeadO, so
                                        ' the offset opening arc lands on the offset glass arc.
                                        If Not arSegments(i).RadSeg Is Nothing And Not arSegmentsDO(i).RadSeg Is Nothing Then
                                            'in prairie patterns do not assume same radius
                                            'if DO radius is like 5.99960693 and IS radius is 6 the offset from the DO center is wrong
                                            CompO2.HeadO += arSegments(i).RadSeg.Radius - arSegmentsDO(i).RadSeg.Radius
                                        End If
                                    End If
                                    arCompSeg2 = DrawSurroundRoutines.CalcCompLengths(arSegmentsDO, CompO2)

                                    Dim dStartAng As Single
                                    Dim dEndAng As Single



                                    Select Case oGlass.GlassShape
                                        Case 22, 16, 27, 14, 24
                                    End Select

                                    ' Any exception here, such as i falling outside arCompSeg2 or
                                    ' a missing RadSeg, skips the radius bar and the loop
                                    ' continues.
                                    Try
                                        dStartAng = SharedLibrary.DrawingHelpers.GetAngle(arCompSeg2(i).RadSeg.CenterX, arCompSeg2(i).RadSeg.CenterY, arCompSeg2(i).StartPoint.X, arCompSeg2(i).StartPoint.Y)
                                        dEndAng = SharedLibrary.DrawingHelpers.GetAngle(arCompSeg2(i).RadSeg.CenterX, arCompSeg2(i).RadSeg.CenterY, arCompSeg2(i).EndPoint.X, arCompSeg2(i).EndPoint.Y)

                                        ' Straight rake top and straight rake bottom shapes never
                                        ' get a radius bar here.
                                        If oGlass.GlassShape = WeltaRia.WindowTypes.eStraight_Rake_Top Or oGlass.GlassShape = WeltaRia.WindowTypes.eStraight_Rake_Bottom Then
                                        Else
                                            oGBList.Add(GetGrilleBarRoutines.GetRadiusGrilleBar(oGlass, arCompSeg2(i).RadSeg.CenterX, arCompSeg2(i).RadSeg.CenterY, arCompSeg2(i).OSRadius, dEndAng, Grilleapp.BarThickness))

                                            ' The new bar's draw start and end are taken from the
                                            ' comp segment's end and start points, in that
                                            ' reversed order.
                                            oGBList(oGBList.Count - 1).DrawStartX = arCompSeg2(i).EndPoint.X
                                            oGBList(oGBList.Count - 1).DrawStartY = arCompSeg2(i).EndPoint.Y
                                            oGBList(oGBList.Count - 1).DrawEndX = arCompSeg2(i).StartPoint.X
                                            oGBList(oGBList.Count - 1).DrawEndY = arCompSeg2(i).StartPoint.Y
                                        End If

                                    Catch ex As Exception

                                    End Try
                                    ' Rebuilt so that later j iterations read comp segments
                                    ' computed after arSegments(i).RadSeg may have been filled in.
                                    arCompSeg = DrawSurroundRoutines.CalcCompLengths(arSegments, CompO)
                                Else
                                    dAngle = SharedLibrary.DrawingHelpers.GetAngle(arCompSeg(j).StartPoint.X, arCompSeg(j).StartPoint.Y,
                                        arCompSeg(j).EndPoint.X, arCompSeg(j).EndPoint.Y)

                                    Dim dX As Single
                                    Dim dY As Single

                                    'Get the new center point after the division has been offset
                                    dX = arCompSeg(j).StartPoint.X + (arCompSeg(j).EndPoint.X - arCompSeg(j).StartPoint.X) / 2.0
                                    dY = arCompSeg(j).StartPoint.Y + (arCompSeg(j).EndPoint.Y - arCompSeg(j).StartPoint.Y) / 2.0

                                    ' Segments within 1/16 of vertical or horizontal snap to an
                                    ' exact angle, e.g. (10,0) to (10.03,40) gives π/2 rather than
                                    ' a slight tilt.
                                    If Math.Abs(arCompSeg(j).StartPoint.X - arCompSeg(j).EndPoint.X) < 1 / 16 Then
                                        dAngle = Math.PI / 2
                                    ElseIf Math.Abs(arCompSeg(j).StartPoint.Y - arCompSeg(j).EndPoint.Y) < 1 / 16 Then
                                        dAngle = 0
                                    End If
                                    oGBList.Add(GetGrilleBarRoutines.GetLineGrilleBar(oGlass, dX, dY, dAngle, Grilleapp.BarThickness))
                                End If
                            End If
                        Next
                    End With
                End If
            Next

            ' The centered bar uses the uncompensated arSegments, so none of the side offsets
            ' apply to it.
            If (n = 0 And InStr(HorzStr, "Centered") > 0) Or (n = 1 And 0 < InStr(VertStr, "Centered")) Then
                Dim arPoints(1) As Point
                Dim iCounter As Integer = -1

                For i = 0 To UBound(arSegments)
                    If (n = 1 And (arSegments(i).Orientation = 2 Or arSegments(i).Orientation = 4)) _
                    Or (n = 0 And (arSegments(i).Orientation = 3 Or arSegments(i).Orientation = 1)) Then
                        ' Only the first two straight (OSRadius = 0) matching segments supply
                        ' points, since arPoints has two slots.
                        If arSegments(i).OSRadius = 0 Then
                            iCounter = iCounter + 1
                            If iCounter <= 1 Then
                                'Make sure you do not get more than two points
                                arPoints(iCounter) = New Point
                                arPoints(iCounter).X = arSegments(i).StartPoint.X + (arSegments(i).EndPoint.X - arSegments(i).StartPoint.X) / 2.0
                                arPoints(iCounter).Y = arSegments(i).StartPoint.Y + (arSegments(i).EndPoint.Y - arSegments(i).StartPoint.Y) / 2.0

                                ' dAngle keeps the angle of the last segment collected, so the
                                ' centered bar follows the second segment's direction.
                                dAngle = SharedLibrary.DrawingHelpers.GetAngle(arSegments(i).StartPoint.X, arSegments(i).StartPoint.Y,
                                    arSegments(i).EndPoint.X, arSegments(i).EndPoint.Y)
                            End If
                        End If
                    End If
                Next

                ' Fewer than two straight matching segments means no centered bar. Midpoints
                ' (20,0) and (20,40) give a bar through (20,20).
                If Not arPoints(0) Is Nothing And Not arPoints(1) Is Nothing Then
                    Dim dX As Single
                    Dim dY As Single

                    'Get the new center point after the division has been offset
                    dX = arPoints(0).X + (arPoints(1).X - arPoints(0).X) / 2.0
                    dY = arPoints(0).Y + (arPoints(1).Y - arPoints(0).Y) / 2.0

                    oGBList.Add(GetGrilleBarRoutines.GetLineGrilleBar(oGlass, dX, dY, dAngle, Grilleapp.BarThickness))
                End If
            End If

        Next

        ' Bars come out in pass order: horizontal sides and their centered bar first, then
        ' vertical sides and theirs.
        Return oGBList

    End Function

End Class
