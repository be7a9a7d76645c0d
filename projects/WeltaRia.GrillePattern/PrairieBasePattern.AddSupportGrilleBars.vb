Imports GlassLib2
Imports System.Math


Partial Public MustInherit Class PrairieBasePattern
    Inherits PatternLibrary


    ''' <summary>
    ''' Works out the support-bar positions for one edge segment and creates a bar for each.
    ''' Head and sill segments get positions along X, and LHRail and RHRail segments get
    ''' positions along Y. Any other orientation produces no bars. The new bars go into a new
    ''' list that is returned. oGBList and oOffsets are only read here.
    ''' </summary>
    Private Function AddSupportGrilleBars(ByVal oGlass As Glass, ByVal CurrentTempCSeg As DrawSurroundRoutines.CompSegment,
        ByVal TempCSegs() As DrawSurroundRoutines.CompSegment, ByRef oGBList As GrilleBarList, ByRef oOffsets As PrairieBasePattern.Offsets, ByVal JoineryType As BasePatternLibrary.JoineryInfo, ByVal BPrevVertT As Boolean, ByVal bPrevHorzT As Boolean) As GrilleBarList

        'This function determines the layout of the support bars, calls GetGrilleBarRoutines to instantiate them, and adds them to the
        'glass's grille bar list

        Dim JoineryTypePrairie As PrairieBasePattern.JoineryInfoPrairie = GetJoineryTypeForPatternPrairie(oGlass)

        'The methods below take the DO shape and size based on the shape of the glass
        'This cuts down on segment overlap
        Dim DOStartY, DOHeight, DOStartX, DOWidth As Single
        ' These ByRef calls return the DO extents adjusted for the glass shape. They are the
        ' default span when no other division applies.
        Me.GetDOHeight(oGlass, Me.window, DOStartY, DOHeight, JoineryTypePrairie)
        Me.GetDOWidth(oGlass, Me.window, DOStartX, DOWidth, JoineryTypePrairie)

        'determine how many support bars are needed, if any
        Dim SupportBarCount As Single
        ' BarCount is the next free index when earlier bars are copied in, so it must start at
        ' 0.
        Dim BarCount, GBCount As New Integer
        Dim QuestionForSupports, Answer As String
        Dim Qt As Question
        Dim MidBarXPos, MidBarYPos As Single
        Dim SupportBarVal As PrairieBasePattern.SupportBarsValid
        ' Nothing means no positions were found. The creation step below checks for this
        ' before building any bars.
        Dim TempSupportBars() As Double = Nothing
        Dim Increment As Single
        Dim AvailableVertDOSpace, AvailableHorzDOSpace As Single
        Dim AvailableHorzStartOffset, AvailableVertStartOffset As Single
        Dim GB As GrilleBar
        Dim bRemoveRightOffsets As Boolean

        'The bar center will always be the same

        MidBarXPos = CurrentTempCSeg.StartPoint.X + (CurrentTempCSeg.EndPoint.X - CurrentTempCSeg.StartPoint.X) / 2.0
        MidBarYPos = CurrentTempCSeg.StartPoint.Y + (CurrentTempCSeg.EndPoint.Y - CurrentTempCSeg.StartPoint.Y) / 2.0

        'Determine if either horizontal or vertical supports exist
        'Everything else is based of the number of vertical or horizontal bars that are needed
        'There is only as many vertical/horizontal bars needed as needed to support divisions
        QuestionForSupports = oGlass.Questions("Vertical Bars").CurrentStringValue
        Answer = oGlass.Questions("Horizontal Bars").CurrentStringValue
        SupportBarVal = GetSupportBarType(oGlass, JoineryTypePrairie)

        Select Case CurrentTempCSeg.Orientation
            Case DrawSurroundRoutines.Orientation.Sill, DrawSurroundRoutines.Orientation.Head

                'Determine if horizontal bars need to be added to this segment
                Dim bAddHSB As Boolean = False

                ' SillAndSides gives sill supports here and rail supports in the rail branch.
                ' Headonly and SillOnly each allow only their own edge.
                Select Case JoineryTypePrairie.SupportBarPurpose
                    Case PrairieBasePattern.SupportBarOrientations.AllComponents, PrairieBasePattern.SupportBarOrientations.HorizontalComponentsOnly
                        bAddHSB = True
                    Case PrairieBasePattern.SupportBarOrientations.Headonly
                        Select Case CurrentTempCSeg.Orientation
                            Case DrawSurroundRoutines.Orientation.Head
                                bAddHSB = True
                        End Select
                    Case PrairieBasePattern.SupportBarOrientations.SillOnly, PrairieBasePattern.SupportBarOrientations.SillAndSides
                        Select Case CurrentTempCSeg.Orientation
                            Case DrawSurroundRoutines.Orientation.Sill
                                bAddHSB = True
                        End Select
                End Select

                If bAddHSB Then
                    ' If the "Number Wide" question is missing, the count stays 0 and no bars
                    ' are made, unless sill support forces 1 below.
                    Qt = oGlass.Questions("Number Wide")
                    If Not IsNothing(Qt) Then
                        SupportBarCount = Qt.CurrentFloatValue
                    End If

                    'If there is more than one head segment, and this head segment is not level, set the support bar count to 0
                    'The Graffito glass (and most likely others) doesn't use vertical support bars, they are only used in the head
                    'when the bars are connected, and that positioning works out to draw twice as many segments as needed

                    Dim VCnt As Integer
                    For i As Integer = 0 To UBound(TempCSegs, 1)
                        Select Case TempCSegs(i).Orientation
                            Case DrawSurroundRoutines.Orientation.Head
                                VCnt += 1
                        End Select
                    Next

                    ' A head segment counts as level when its end points differ in Y by no
                    ' more than 0.0078125. VCnt includes the current segment, so this needs at
                    ' least one other head segment.
                    If VCnt > 1 And CurrentTempCSeg.Orientation = DrawSurroundRoutines.Orientation.Head AndAlso Abs(CurrentTempCSeg.StartPoint.Y - CurrentTempCSeg.EndPoint.Y) > 0.0078125 Then
                        SupportBarCount = 0
                    End If

                    'If the sill support option selected that support, and the current segment is sill, draw a single support bar
                    If JoineryTypePrairie.SillSupport And CurrentTempCSeg.Orientation = DrawSurroundRoutines.Orientation.Sill Then
                        SupportBarCount = 1
                    End If

                    ' A count of 0 or less leaves TempSupportBars as Nothing, so an empty list
                    ' is returned.
                    If SupportBarCount > 0 Then

                        'If some of the bars have been created and some not, delete the ones that exist
                        'Reset the flag to false, so we calculate.  Also we have to check for # of support bars
                        'In the appropriate way - what side or does it go all the way across

                        'If we added some vertical bars and some horizontal on the same edge, or if we added some on the same edge for different configured glasses, then we have to count how many there are now
                        'Because the previous one will count them all no matter what edge
                        If BPrevVertT Then
                            Dim NewGB As New GrilleBarList
                            Dim VGB As GrilleBarList, TempGB As GrilleBar
                            VGB = GetPreviousVerticalGrilleBars(oGlass)
                            If Not VGB Is Nothing Then
                                For Each TempGB In VGB
                                    ' Only bars that IsSupportBar accepts are counted, so
                                    ' other vertical bars in the earlier list do not block
                                    ' reuse.
                                    If IsSupportBar(oGlass, TempGB, JoineryTypePrairie) Then
                                        NewGB.Add(TempGB)
                                    End If
                                Next
                            End If

                            ' Earlier support bars are reused only when their count matches
                            ' the requested count. Otherwise the positions are recalculated.
                            ' BPrevVertT is passed ByVal, so resetting it affects only this
                            ' call.
                            If SupportBarCount <> NewGB.Count Then
                                BPrevVertT = False
                            End If
                        End If


                        ' Sill support ignores the support type and any earlier bars, and
                        ' places one bar at the middle X of the segment.
                        If JoineryTypePrairie.SillSupport And CurrentTempCSeg.Orientation = DrawSurroundRoutines.Orientation.Sill Then
                            ReDim TempSupportBars(0)
                            TempSupportBars(0) = MidBarXPos
                        ElseIf (SupportBarVal = PrairieBasePattern.SupportBarsValid.MidBarSupport Or SupportBarVal = PrairieBasePattern.SupportBarsValid.StubSupports _
                                Or SupportBarVal = PrairieBasePattern.SupportBarsValid.FullSupports Or SupportBarVal = PrairieBasePattern.SupportBarsValid.OptionalSupports) _
                            AndAlso Not BPrevVertT Then

                            'Frist we need to find region between bars as this region needs to get split by the number of support bars evenly across.
                            AvailableVertDOSpace = DOWidth
                            AvailableVertStartOffset = DOStartX

                            Select Case JoineryTypePrairie.HorizontalSupportBarDivision
                                Case PrairieBasePattern.SupportBarDivision.BetweenPrairieBars
                                    'Loop through the list of grillebars and find the largest prairie from the left and right
                                    Dim gbLeft As WeltaRia.GrilleBar = Nothing
                                    Dim gbRight As WeltaRia.GrilleBar = Nothing

                                    Dim AvailableVertStartOffsetL As Single = DOStartX
                                    Dim AvailableVertStartOffsetR As Single = DOStartX + DOWidth

                                    'In ExtEyeBrow shapes, the GBs are placed to the left of the CSEG -- in these cases, we need to set a CSEG that is left of the window's DOStartX
                                    Dim NewCSeg As DrawSurroundRoutines.CompSegment = Nothing

                                    'Find the left limit
                                    'For the Usage and the Blocks shapes (which this option is used for), there is only one horizontal segment to draw the bar over
                                    For i As Integer = 0 To UBound(TempCSegs)
                                        ' Later matches overwrite earlier ones, so the last
                                        ' LHRail segment, or the last qualifying head segment,
                                        ' is the one used. For flat and quarter-eyebrow
                                        ' shapes, the head counts for the left limit only when
                                        ' the glass faces right.
                                        Select Case TempCSegs(i).Orientation
                                            Case DrawSurroundRoutines.Orientation.LHRail
                                                NewCSeg = TempCSegs(i)
                                            Case DrawSurroundRoutines.Orientation.Head
                                                Select Case oGlass.GlassShape
                                                    Case WindowTypes.Flat, WindowTypes.ExtQuarterEyebrowTallSideVisible, WindowTypes.QuarterEyebrowShortSideVisible
                                                        If oGlass.GlassFacing = FacingTypes.Right Then
                                                            NewCSeg = TempCSegs(i)
                                                        End If
                                                    Case WindowTypes.BlockFour
                                                        NewCSeg = TempCSegs(i)
                                                    Case WindowTypes.BlockFive
                                                        NewCSeg = TempCSegs(i)
                                                    Case WindowTypes.USageFour
                                                        NewCSeg = TempCSegs(i)
                                                    Case WindowTypes.USageFive
                                                        NewCSeg = TempCSegs(i)
                                                End Select
                                        End Select
                                    Next
                                    gbLeft = FindPrairieBar(oGlass, NewCSeg, oGBList, True)

                                    'Find the right limit
                                    For i As Integer = 0 To UBound(TempCSegs)
                                        ' For flat and quarter-eyebrow shapes, the head counts
                                        ' for the right limit only when the glass faces left.
                                        Select Case TempCSegs(i).Orientation
                                            Case DrawSurroundRoutines.Orientation.RHRail
                                                NewCSeg = TempCSegs(i)
                                            Case DrawSurroundRoutines.Orientation.Head
                                                Select Case oGlass.GlassShape
                                                    Case WindowTypes.Flat, WindowTypes.ExtQuarterEyebrowTallSideVisible, WindowTypes.QuarterEyebrowShortSideVisible
                                                        If oGlass.GlassFacing = FacingTypes.Left Then
                                                            NewCSeg = TempCSegs(i)
                                                        End If
                                                    Case WindowTypes.BlockFour
                                                        NewCSeg = TempCSegs(i)
                                                    Case WindowTypes.BlockFive
                                                        NewCSeg = TempCSegs(i)
                                                    Case WindowTypes.USageFour
                                                        NewCSeg = TempCSegs(i)
                                                    Case WindowTypes.USageFive
                                                        NewCSeg = TempCSegs(i)
                                                End Select
                                        End Select
                                    Next

                                    gbRight = FindPrairieBar(oGlass, NewCSeg, oGBList, True)

                                    If Not gbLeft Is Nothing Then
                                        AvailableVertStartOffsetL = gbLeft.DrawStartX
                                        ' A bar may be drawn in either direction, so the
                                        ' smaller X end is taken as the left limit.
                                        If gbLeft.DrawStartX > gbLeft.DrawEndX Then
                                            AvailableVertStartOffsetL = gbLeft.DrawEndX
                                        End If
                                    End If

                                    If Not gbRight Is Nothing Then
                                        AvailableVertStartOffsetR = gbRight.DrawStartX
                                        ' The larger X end of the right bar is taken as the
                                        ' right limit. If no bar is found, the DO edge set
                                        ' above stays.
                                        If gbRight.DrawStartX < gbRight.DrawEndX Then
                                            AvailableVertStartOffsetR = gbRight.DrawEndX
                                        End If
                                    End If

                                    AvailableVertDOSpace = AvailableVertStartOffsetR - AvailableVertStartOffsetL
                                    AvailableVertStartOffset = AvailableVertStartOffsetL

                                Case Else
                                    'Do not need to loop through the list as the head segments do not overlap in these shapes
                                    Select Case oGlass.GlassShape
                                        ' U-shape glass keeps the full DO width starting at
                                        ' DOStartX.
                                        Case WindowTypes.USageFive, WindowTypes.USageSix

                                        Case Else
                                            For Each GB In oGBList
                                                If GB.GrilleBarType = GrilleBarTypes.PrairieBar Then
                                                    Select Case oGlass.GlassShape
                                                        Case WindowTypes.Flat, WindowTypes.ExtQuarterEyebrowTallSideVisible, WindowTypes.QuarterEyebrowShortSideVisible
                                                            ' The space restarts at the prairie bar's radius for
                                                            ' each prairie bar in the list, so the last prairie
                                                            ' bar in oGBList sets the base span.
                                                            AvailableVertDOSpace = GB.Radius


                                                            ' This path keys on the window's facing, while the
                                                            ' BetweenPrairieBars path above keys on the glass's
                                                            ' facing.
                                                            Select Case Me.window.Facing
                                                                Case FacingTypes.Right
                                                                    If Not IsNothing(oOffsets.RightOffsets) Then
                                                                        For i As Integer = 0 To UBound(oOffsets.RightOffsets)
                                                                            AvailableVertDOSpace += oOffsets.RightOffsets(i)
                                                                        Next
                                                                    End If

                                                                    If Not IsNothing(oOffsets.HeadOffsets) Then
                                                                        For i As Integer = 0 To UBound(oOffsets.HeadOffsets)
                                                                            AvailableVertDOSpace += oOffsets.HeadOffsets(i)
                                                                            ' Head offsets widen the span to the left. The start
                                                                            ' moves back by the same amount the space grows, so
                                                                            ' the far end stays where it was.
                                                                            AvailableVertStartOffset -= oOffsets.HeadOffsets(i)
                                                                        Next
                                                                    End If

                                                                    'subtract problem glass offsets
                                                                    Select Case JoineryType.DivisionStartPoint
                                                                        Case BasePatternLibrary.DivisionStartPointEnum.GlassDOStart
                                                                            ' Subtracts the gap between the right edge of the
                                                                            ' glass daylight opening and the right edge of the
                                                                            ' window. For example, window StartX 0 and Width 100
                                                                            ' with glass DOStartX 10 and DOWidth 60 give (100 -
                                                                            ' 60) - (10 - 0) = 30.
                                                                            AvailableVertDOSpace -= ((Me.window.Width - oGlass.DOWidth) - (oGlass.DOStartX - Me.window.StartX))
                                                                        Case BasePatternLibrary.DivisionStartPointEnum.GlassRBStart
                                                                            AvailableVertDOSpace -= ((Me.window.Width - oGlass.Width) - (oGlass.StartX - Me.window.StartX))
                                                                        Case BasePatternLibrary.DivisionStartPointEnum.GlassRBEnd, BasePatternLibrary.DivisionStartPointEnum.GlassDOEnd
                                                                            'do nothing
                                                                    End Select

                                                                Case FacingTypes.Left
                                                                    If Not IsNothing(oOffsets.LeftOffsets) Then
                                                                        For i As Integer = 0 To UBound(oOffsets.LeftOffsets)
                                                                            AvailableVertDOSpace += oOffsets.LeftOffsets(i)
                                                                            AvailableVertStartOffset -= oOffsets.LeftOffsets(i)
                                                                        Next
                                                                    End If


                                                                    'subtract problem glass offsets
                                                                    Select Case JoineryType.DivisionStartPoint
                                                                        Case BasePatternLibrary.DivisionStartPointEnum.GlassDOStart
                                                                            ' With left facing, only the gap on the left side is
                                                                            ' removed: from the window start to the glass start.
                                                                            AvailableVertDOSpace -= (oGlass.DOStartX - Me.window.StartX)
                                                                        Case BasePatternLibrary.DivisionStartPointEnum.GlassRBStart
                                                                            AvailableVertDOSpace -= (oGlass.StartX - Me.window.StartX)
                                                                        Case BasePatternLibrary.DivisionStartPointEnum.GlassRBEnd
                                                                        Case BasePatternLibrary.DivisionStartPointEnum.GlassDOEnd
                                                                    End Select

                                                                    ' With left facing, the span is measured back from
                                                                    ' the arc's right extent (CenterX + Radius). This
                                                                    ' overwrites the start shift made by the LeftOffsets
                                                                    ' loop above, so only the space keeps those offsets.
                                                                    ' The increment is negated below.
                                                                    AvailableVertStartOffset = GB.CenterX + GB.Radius
                                                                    bRemoveRightOffsets = True
                                                            End Select

                                                        Case Else
                                                            'Account for previous support bars
                                                            'In the extraquaad case, if an RH seg is drawn over an offset, the offset may have a small bar segment, and we account for it
                                                            If Not IsNothing(oOffsets.RightOffsets) Then
                                                                For i As Integer = 0 To UBound(oOffsets.RightOffsets)
                                                                    AvailableVertDOSpace += oOffsets.RightOffsets(i)
                                                                Next
                                                            End If

                                                            If Not IsNothing(oOffsets.LeftOffsets) Then
                                                                For i As Integer = 0 To UBound(oOffsets.LeftOffsets)
                                                                    AvailableVertDOSpace += oOffsets.LeftOffsets(i)
                                                                    AvailableVertStartOffset -= oOffsets.LeftOffsets(i)
                                                                Next
                                                            End If
                                                    End Select
                                                End If
                                            Next
                                    End Select

                            End Select


                            'Make this Increment the variable to store the ratio for the amount to increment when drawing the lineSeg
                            Increment = AvailableVertDOSpace / (SupportBarCount + 1)
                            ' bRemoveRightOffsets is set only in the left-facing flat-shape
                            ' path, so only that path walks right to left. For example,
                            ' CenterX 10, Radius 30, space 30 and two bars give an increment
                            ' of -10 and positions 30 and 20.
                            If bRemoveRightOffsets Then
                                Select Case Me.window.Facing
                                    Case FacingTypes.Left
                                        Increment = -(Increment)
                                End Select
                            End If
                            ' ReDim converts the Single count to an Integer bound by rounding,
                            ' while Increment divides by the unrounded count. For example, a
                            ' count of 2.5 gives 3 entries spaced by space / 3.5. This line is
                            ' reached only when the count is above 0.
                            ReDim TempSupportBars(SupportBarCount - 1)
                            TempSupportBars(0) = AvailableVertStartOffset + Increment

                            ' With a single bar the loop does not run, and the only position
                            ' is start + Increment.
                            For GBCount = 1 To UBound(TempSupportBars)
                                TempSupportBars(GBCount) = TempSupportBars(GBCount - 1) + Increment
                            Next
                        ElseIf (SupportBarVal = PrairieBasePattern.SupportBarsValid.MidBarSupport Or SupportBarVal = PrairieBasePattern.SupportBarsValid.StubSupports _
                                Or SupportBarVal = PrairieBasePattern.SupportBarsValid.FullSupports Or SupportBarVal = PrairieBasePattern.SupportBarsValid.OptionalSupports) _
                            And BPrevVertT Then


                            'Redim TempSupportBars so we can add to it(the mid bar)
                            Dim VGB = GetPreviousVerticalGrilleBars(oGlass)
                            If Not VGB Is Nothing Then
                                ' Reuse takes each earlier support bar's DrawStartX as the new
                                ' X. The flag check above guarantees there are as many of
                                ' these as SupportBarCount.
                                For Each TempGB As GrilleBar In VGB
                                    If IsSupportBar(oGlass, TempGB, JoineryTypePrairie) Then
                                        ReDim Preserve TempSupportBars(BarCount)
                                        TempSupportBars(BarCount) = TempGB.DrawStartX
                                        BarCount += 1
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            Case DrawSurroundRoutines.Orientation.RHRail, DrawSurroundRoutines.Orientation.LHRail

                'Determine if horizontal bars need to be added to this segment
                Dim bAddVSB As Boolean = False

                Select Case JoineryTypePrairie.SupportBarPurpose
                    Case PrairieBasePattern.SupportBarOrientations.AllComponents, PrairieBasePattern.SupportBarOrientations.VerticalComponentsOnly, PrairieBasePattern.SupportBarOrientations.SillAndSides
                        bAddVSB = True
                End Select

                If bAddVSB Then
                    ' If the "Number High" question is missing, the count stays 0 and this
                    ' rail gets no bars.
                    Qt = oGlass.Questions("Number High")

                    If Not IsNothing(Qt) Then
                        SupportBarCount = Qt.CurrentFloatValue
                    End If

                    'If we are dealing with one of the extra-quad glass configurations, look at the join type in the UI
                    'so that the user can configure this segment operation
                    'When we take the attributes in the UI and create the joinerytype class, we account for the fact
                    'how we draw these even though it isn't a prairie base.  However, testing to determine if this is
                    'an extra-quad basepattern is a bit tricky - so we do the alternate check

                    Select Case oGlass.GlassShape
                        Case WindowTypes.Flat, WindowTypes.ExtFlat, WindowTypes.ExtUSageFour, WindowTypes.ExtQuarterEyebrowTallSideVisible, WindowTypes.QuarterEyebrowShortSideVisible, WindowTypes.ExtUSageFive
                            Select Case JoineryTypePrairie.VerticalSupportBarDivision

                                'If we are drawing a flat with the tall side visible, and the vertical support is the full bar length, do not remove one bar
                                'If we add support bars, account for widths that do not extend over the full length
                                Case PrairieBasePattern.SupportBarDivision.ShortSide

                                ' These divisions keep the count on both rails.
                                Case PrairieBasePattern.SupportBarDivision.ExtQuarterEyebrowTallSideVisible, PrairieBasePattern.SupportBarDivision.ExtEyebrowShortSideVisible

                                Case Else
                                    Dim UseBothHorizontalSB As Boolean = False

                                    ' The option has an effect only for ExtFlat, ExtUSageFour
                                    ' and ExtUSageFive.
                                    If JoineryTypePrairie.SupportBarCustomization.ExtendedQuarterShapes_DrawBothHorizontalSupports Then
                                        Select Case oGlass.GlassShape
                                            Case WindowTypes.ExtFlat, WindowTypes.ExtUSageFour, WindowTypes.ExtUSageFive
                                                UseBothHorizontalSB = True
                                        End Select
                                    End If

                                    ' Without the both-supports option, only one rail of an
                                    ' extra-quad shape gets supports. Left facing zeroes the
                                    ' RHRail, and right facing zeroes the LHRail.
                                    If Not UseBothHorizontalSB Then
                                        'For extra-quad type shapes, if the glass hinges to the right, then all LHRail segments are extended; only skip extended CSegs, and vice versa for glass hinging to right
                                        Select Case Me.window.Facing
                                            Case FacingTypes.Left
                                                If CurrentTempCSeg.Orientation = DrawSurroundRoutines.Orientation.RHRail Then
                                                    SupportBarCount = 0
                                                End If
                                            Case FacingTypes.Right
                                                If CurrentTempCSeg.Orientation = DrawSurroundRoutines.Orientation.LHRail Then
                                                    SupportBarCount = 0
                                                End If
                                        End Select
                                    End If
                            End Select
                    End Select

                    Select Case JoineryTypePrairie.SupportBarPurpose
                        Case PrairieBasePattern.SupportBarOrientations.AllComponents, PrairieBasePattern.SupportBarOrientations.VerticalComponentsOnly, PrairieBasePattern.SupportBarOrientations.SillAndSides

                        Case Else
                            SupportBarCount = 0
                    End Select

                    If SupportBarCount > 0 Then


                        'If some of the bars have been created and some not, delete the ones that exist
                        'Reset the flag to false, so we calculate.  Also we have to check for # of support bars
                        'In the appropriate way - what side or does it go all the way across
                        If bPrevHorzT Then
                            Dim NewGB As New GrilleBarList
                            Dim HGB As GrilleBarList, TempGB As GrilleBar
                            HGB = GetPreviousHorizontalGrilleBars(oGlass)
                            If Not HGB Is Nothing Then
                                For Each TempGB In HGB
                                    If IsSupportBar(oGlass, TempGB, JoineryTypePrairie) Then
                                        NewGB.Add(TempGB)
                                    End If
                                Next
                            End If


                            ' Same reuse rule as for the head and sill: a count mismatch
                            ' forces recalculation, and the reset is local to this call.
                            If SupportBarCount <> NewGB.Count Then
                                bPrevHorzT = False
                            End If
                        End If


                        If (SupportBarVal = PrairieBasePattern.SupportBarsValid.MidBarSupport Or SupportBarVal = PrairieBasePattern.SupportBarsValid.StubSupports _
                            Or SupportBarVal = PrairieBasePattern.SupportBarsValid.FullSupports Or SupportBarVal = PrairieBasePattern.SupportBarsValid.OptionalSupports) And Not bPrevHorzT Then

                            'Account for the barLength
                            'there could be a case where the sill is just slightly shorter than the head -
                            'if we draw this as the full length of the head in the case of four lite, the support bar will not appear

                            If oGlass.GlassShape = WindowTypes.QuarterEyebrowTallSideVisible Then
                                ' For this shape, half the DO width and half a bar thickness
                                ' are removed from the height. For example, DOHeight 50,
                                ' DOWidth 20 and thickness 1 give 50 - 10 - 0.5 = 39.5.
                                AvailableHorzDOSpace = DOHeight - (DOWidth / 2) - (Grilleapp.BarThickness / 2)
                            Else
                                AvailableHorzDOSpace = DOHeight
                            End If

                            AvailableHorzStartOffset = DOStartY

                            'Frist we need to find region between bars as this region needs to get split by the number of support bars evenly across.
                            'Loop through the list of grillebars and find the largest prairie from the left and right

                            Select Case JoineryTypePrairie.VerticalSupportBarDivision
                                ' For rails, the division type comes from
                                ' VerticalSupportBarDivision. The head and sill use
                                ' HorizontalSupportBarDivision.
                                Case PrairieBasePattern.SupportBarDivision.BetweenPrairieBars
                                    Dim gbTop As WeltaRia.GrilleBar = Nothing
                                    Dim gbBottom As WeltaRia.GrilleBar = Nothing

                                    Dim AvailableHorzStartOffsetT As Single = DOStartY + DOHeight
                                    Dim AvailableHorzStartOffsetB As Single = DOStartY

                                    Dim CSegTop As DrawSurroundRoutines.CompSegment = Nothing

                                    For i As Integer = 0 To UBound(TempCSegs)
                                        Select Case TempCSegs(i).Orientation
                                            Case DrawSurroundRoutines.Orientation.Head
                                                CSegTop = TempCSegs(i)
                                        End Select
                                    Next

                                    gbTop = FindPrairieBar(oGlass, CSegTop, oGBList, True)

                                    For i As Integer = 0 To UBound(TempCSegs)
                                        Select Case TempCSegs(i).Orientation
                                            Case DrawSurroundRoutines.Orientation.Sill
                                                CSegTop = TempCSegs(i)
                                        End Select
                                    Next

                                    gbBottom = FindPrairieBar(oGlass, CSegTop, oGBList, True)
                                    If Not gbBottom Is Nothing Then
                                        AvailableHorzStartOffsetB = gbBottom.DrawStartY
                                        ' The lower Y end of the bottom bar and the higher Y
                                        ' end of the top bar bound the span. If either bar is
                                        ' missing, the matching DO edge is kept.
                                        If gbBottom.DrawStartY > gbBottom.DrawEndY Then
                                            AvailableHorzStartOffsetB = gbBottom.DrawEndY
                                        End If
                                    End If

                                    If Not gbTop Is Nothing Then
                                        AvailableHorzStartOffsetT = gbTop.DrawStartY
                                        If gbTop.DrawStartY < gbTop.DrawEndY Then
                                            AvailableHorzStartOffsetT = gbTop.DrawEndY
                                        End If
                                    End If

                                    AvailableHorzDOSpace = AvailableHorzStartOffsetT - AvailableHorzStartOffsetB
                                    AvailableHorzStartOffset = AvailableHorzStartOffsetB

                                Case PrairieBasePattern.SupportBarDivision.ShortSide
                                    Dim barLength As Single
                                    Call GetDOShortSide(oGlass, window, barLength, JoineryTypePrairie)

                                    ' A short-side length of zero or less leaves the full DO
                                    ' height in place.
                                    If barLength > 0 Then
                                        AvailableHorzDOSpace = barLength
                                    End If

                                    'In extra-quad shapes when the distance from the interior jamb line to the DS is different at the head and sill, we need to make 
                                    'adjustments for barlength at head/sill because a support bar will be drawn along all head/sill CSegs.
                                    Dim barLengthDO As Single = oGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue

                                    Dim ladderInfo As New PrairieBasePattern.LadderSegs
                                    GetLadderCount(oGlass, ladderInfo)
                                Case PrairieBasePattern.SupportBarDivision.ExtQuarterEyebrowTallSideVisible, PrairieBasePattern.SupportBarDivision.ExtEyebrowShortSideVisible
                                    'look for radius and center of interior line

                                    Dim interiorGb As WeltaRia.GrilleBar = Nothing

                                    For Each GB In oGBList
                                        If GB.GrilleBarType = GrilleBarTypes.PrairieBar Then
                                            interiorGb = GB
                                            Exit For
                                        End If
                                    Next

                                    If Not interiorGb Is Nothing Then
                                        Dim barLengthDO As Single
                                        If JoineryTypePrairie.VerticalSupportBarDivision = PrairieBasePattern.SupportBarDivision.ExtQuarterEyebrowTallSideVisible Then
                                            ' The glass is treated as right-facing if either the
                                            ' glass or the window faces right. The distance is
                                            ' then measured to the opposite DO edge, which is
                                            ' why the two branches use different edges.
                                            If oGlass.GlassFacing = FacingTypes.Right Or Me.window.Facing = FacingTypes.Right Then
                                                'facing right
                                                barLengthDO = Abs(interiorGb.CenterX - DOStartX - DOWidth) + oGlass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue + Grilleapp.BarThickness
                                            Else
                                                barLengthDO = Abs(DOStartX - interiorGb.CenterX) + oGlass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue + Grilleapp.BarThickness
                                            End If
                                        Else
                                            If oGlass.GlassFacing = FacingTypes.Right Or Me.window.Facing = FacingTypes.Right Then
                                                'facing right
                                                barLengthDO = Abs(interiorGb.CenterX - DOStartX) - oGlass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue
                                            Else
                                                barLengthDO = Abs((DOStartX + DOWidth) - interiorGb.CenterX) - oGlass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue
                                            End If
                                        End If

                                        ' Finds the height above the arc centre of the arc's
                                        ' inner edge at horizontal distance barLengthDO, as
                                        ' sqrt((Radius - BarThickness/2)^2 - barLengthDO^2).
                                        ' For example, Radius 50.5, thickness 1 and distance
                                        ' 30 give sqrt(2500 - 900) = 40. If barLengthDO is
                                        ' larger than Radius - BarThickness/2, the root is
                                        ' NaN, and so are the space and every position made
                                        ' from it.
                                        AvailableHorzDOSpace = CType(System.Math.Sqrt((interiorGb.Radius - Grilleapp.BarThickness / 2) ^ 2 - barLengthDO ^ 2), Single)

                                        ' The start is raised by the horizontal bar daylight
                                        ' opening plus one bar thickness above DOStartY, so
                                        ' the first support clears that bar.
                                        AvailableHorzStartOffset = (DOStartY + oGlass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue + Grilleapp.BarThickness)
                                        ' The span runs from just above the horizontal bar's
                                        ' daylight opening up to the arc edge. For example,
                                        ' CenterY 0, arc height 40 and start 10 give a space
                                        ' of 30.
                                        AvailableHorzDOSpace = AvailableHorzDOSpace + interiorGb.CenterY - AvailableHorzStartOffset
                                    End If
                                ' Any other division spreads the bars over the DO height from
                                ' DOStartY.
                                Case Else

                            End Select


                            'make this increment the variable to store the ratio for the amount to increment when drawing the lineSeg
                            Increment = AvailableHorzDOSpace / (SupportBarCount + 1)
                            ReDim TempSupportBars(SupportBarCount - 1)
                            TempSupportBars(0) = AvailableHorzStartOffset + Increment

                            For GBCount = 1 To UBound(TempSupportBars)
                                TempSupportBars(GBCount) = TempSupportBars(GBCount - 1) + Increment
                            Next
                        ElseIf (SupportBarVal = PrairieBasePattern.SupportBarsValid.MidBarSupport Or SupportBarVal = PrairieBasePattern.SupportBarsValid.StubSupports Or SupportBarVal = PrairieBasePattern.SupportBarsValid.FullSupports _
                                Or SupportBarVal = PrairieBasePattern.SupportBarsValid.OptionalSupports) And bPrevHorzT Then

                            'Redim SupportBars so we can add to it(the offset support points)
                            Dim HGB = GetPreviousHorizontalGrilleBars(oGlass)
                            If Not HGB Is Nothing Then
                                ' Reuse takes each earlier support bar's DrawStartY as the new
                                ' Y.
                                For Each TempGB As GrilleBar In HGB
                                    If IsSupportBar(oGlass, TempGB, JoineryTypePrairie) Then
                                        ReDim Preserve TempSupportBars(BarCount)
                                        TempSupportBars(BarCount) = TempGB.DrawStartY
                                        BarCount += 1
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
        End Select


        Dim oTempList As New GrilleBarList
        Dim subGb As GrilleBar

        'TempSupportBars is the array that determines which bars are drawn for support
        If Not IsNothing(TempSupportBars) AndAlso TempSupportBars.Length > 0 Then
            'Now add the grille bars that the arraylist determines
            If oGBList.Count >= 1 Then
                subGb = oGBList.Item(oGBList.Count - 1)
            End If
            ' The prairie bar on the current segment is passed to the non-full bar calls.
            subGb = FindPrairieBar(oGlass, CurrentTempCSeg, oGBList, False)

            If Not IsNothing(TempSupportBars) AndAlso TempSupportBars.Length > 0 Then
                For GBCount = 0 To UBound(TempSupportBars)
                    'FOR EACH SEG, REQUIRE
                    '1. Daylight OR X/Y value
                    '2. VSB or HSB

                    Dim DaylightOpening As Single
                    Dim xOrY As Single

                    Select Case CurrentTempCSeg.Orientation

                        Case DrawSurroundRoutines.Orientation.Sill, DrawSurroundRoutines.Orientation.Head
                            xOrY = TempSupportBars(GBCount)
                            ' Head and sill bars start at the glass's own DOStartY, or
                            ' DOStartY + DOHeight for the head. They do not use the
                            ' shape-adjusted DOStartY from GetDOHeight.
                            DaylightOpening = oGlass.DOStartY
                            If CurrentTempCSeg.Orientation = DrawSurroundRoutines.Orientation.Head Then
                                DaylightOpening += oGlass.DOHeight
                            End If

                            Dim bIsMidBar As Boolean = False
                            ' Only an odd count has a middle bar, at index Truncate(n / 2).
                            ' For example, three bars give index 1, and four bars give no
                            ' middle bar.
                            If GBCount = Truncate(TempSupportBars.Length / 2) And TempSupportBars.Length Mod 2 <> 0 Then
                                bIsMidBar = True
                            End If

                            Dim CurrentSupportBarVal As PrairieBasePattern.SupportBarsValid = SupportBarVal
                            ' Under MidBarSupport, only the middle bar is drawn full length.
                            ' The other bars, and every bar under StubSupports or
                            ' OptionalSupports, take the Case Else path below.
                            If bIsMidBar And CurrentSupportBarVal = PrairieBasePattern.SupportBarsValid.MidBarSupport Then
                                CurrentSupportBarVal = PrairieBasePattern.SupportBarsValid.FullSupports
                            End If
                            Select Case CurrentSupportBarVal
                                Case PrairieBasePattern.SupportBarsValid.FullSupports
                                    ' PI/2 makes a vertical bar at the computed X, and 0 at
                                    ' the rail calls makes a horizontal bar at the computed Y.
                                    GB = GetGrilleBarRoutines.GetLineGrilleBar(CType(xOrY, Single), CType(DaylightOpening, Single), CType(PI / 2, Single), Grilleapp.BarThickness, _
                                            oGlass, JoineryType.InteriorGrilles.Glass, JoineryType.InteriorGrilles.Glass, JoineryType)
                                    oTempList.Add(GB)
                                Case Else

                                    Select Case CurrentTempCSeg.Orientation
                                        Case DrawSurroundRoutines.Orientation.Head
                                            ' The Boolean passed here differs by edge: True for
                                            ' Sill and LHRail, and False for Head and RHRail.
                                            ' Keep this pairing if edges are added.
                                            GB = GetGrilleBarRoutines.GetLineGrilleBar(CType(xOrY, Single), CType(DaylightOpening, Single), CType(PI / 2, Single), Grilleapp.BarThickness, _
                                                    False, subGb, oGlass, JoineryType.InteriorGrilles.Glass, JoineryType.InteriorGrilles.Glass, JoineryTypePrairie)
                                            oTempList.Add(GB)
                                        Case DrawSurroundRoutines.Orientation.Sill
                                            GB = GetGrilleBarRoutines.GetLineGrilleBar(CType(xOrY, Single), CType(DaylightOpening, Single), CType(PI / 2, Single), Grilleapp.BarThickness, _
                                                    True, subGb, oGlass, JoineryType.InteriorGrilles.Glass, JoineryType.InteriorGrilles.Glass, JoineryTypePrairie)
                                            oTempList.Add(GB)
                                    End Select
                            End Select
                        Case DrawSurroundRoutines.Orientation.LHRail, DrawSurroundRoutines.Orientation.RHRail
                            ' Rail bars all start at the shape-adjusted DOStartX from
                            ' GetDOWidth, whichever rail they belong to.
                            xOrY = DOStartX
                            DaylightOpening = TempSupportBars(GBCount)

                            Dim bIsMidBar As Boolean = False
                            If GBCount = Truncate(TempSupportBars.Length / 2) And TempSupportBars.Length Mod 2 <> 0 Then
                                bIsMidBar = True
                            End If

                            Dim CurrentSupportBarVal As PrairieBasePattern.SupportBarsValid = SupportBarVal
                            If bIsMidBar And CurrentSupportBarVal = PrairieBasePattern.SupportBarsValid.MidBarSupport Then
                                CurrentSupportBarVal = PrairieBasePattern.SupportBarsValid.FullSupports
                            End If
                            Select Case CurrentSupportBarVal
                                Case PrairieBasePattern.SupportBarsValid.FullSupports
                                    GB = GetGrilleBarRoutines.GetLineGrilleBar(CType(xOrY, Single), CType(DaylightOpening, Single), CType(0, Single), Grilleapp.BarThickness, _
                                            oGlass, JoineryType.InteriorGrilles.Glass, JoineryType.InteriorGrilles.Glass, JoineryTypePrairie)
                                    oTempList.Add(GB)

                                Case Else
                                    Select Case CurrentTempCSeg.Orientation
                                        Case DrawSurroundRoutines.Orientation.RHRail
                                            GB = GetGrilleBarRoutines.GetLineGrilleBar(CType(xOrY, Single), CType(DaylightOpening, Single), CType(0, Single), Grilleapp.BarThickness, _
                                                        False, subGb, oGlass, JoineryType.InteriorGrilles.Glass, JoineryType.InteriorGrilles.Glass, JoineryTypePrairie)
                                            oTempList.Add(GB)
                                        Case DrawSurroundRoutines.Orientation.LHRail
                                            GB = GetGrilleBarRoutines.GetLineGrilleBar(CType(xOrY, Single), CType(DaylightOpening, Single), CType(0, Single), Grilleapp.BarThickness, _
                                                        True, subGb, oGlass, JoineryType.InteriorGrilles.Glass, JoineryType.InteriorGrilles.Glass, JoineryTypePrairie)
                                            oTempList.Add(GB)
                                    End Select
                            End Select

                    End Select

                Next GBCount
                Array.Clear(TempSupportBars, 0, TempSupportBars.Length)
            End If
        End If

        ' Empty when the orientation is not handled, the count is 0, or the support type is
        ' not one of the listed values.
        Return oTempList
    End Function


End Class
