' Works out the ladder-bar offsets for one glass lite of a prairie-style grille and returns them
' through the ByRef Offsets, along with support-bar X positions when the lite allows support bars.
' Head, sill, left and right spacings start from the lite's daylight-opening answers. They are
' then replaced, when bars are brought through, by distances measured from the bars or points of
' the previous glass, and each opposing pair is limited to half the lite. Each side's array is
' then built from its first offset, stepping outward by the grille bar spacing plus the bar
' thickness. The method can also write a new Grille Bar Spacing answer back to the glass before it
' reads that answer to build the steps.
Option Strict Off
Option Explicit On

Imports WeltaRia

Partial Public MustInherit Class PrairieBasePattern
    Inherits PatternLibrary

    ''' <summary>
    ''' Each side's array is allocated only when its ladder count is above zero, so a side with no
    ''' ladders reaches Offsets as Nothing. SupportBarLoc is only resized in the arch full-frame
    ''' branch when Jinfo allows support bars; in every other case it is left as passed.
    ''' </summary>
    Public Overridable Sub GetOffsets(ByVal oglass As Glass, ByVal DLOSegList As SegmentList, ByVal Ladders As LadderSegs, ByVal DivStartPoint As DivisionStartPointEnum, ByVal divEndPoint As BasePatternLibrary.DivisionType, ByRef Offsets As Offsets, ByRef SupportBarLoc() As Double)
        'Calculate the vertical offsets
        Dim grilletype As WindowTypes
        Dim XOffset As Single
        Dim YOffset As Single
        Dim BarWidth As Single
        Dim BarThick As Single
        Dim i As Integer
        Dim radiushead As RadiusSegment
        Dim currentseg As ISegment
        Dim arch As RadiusSegment
        Dim tempDOHeight As Single
        Dim tempDOWidth As Single
        Dim GlassHeight As Single
        Dim GlassWidth As Single
        Dim LiteStartX As Single
        Dim LiteStartY As Single
        Dim VertLoc As String
        Dim HorizLoc As String
        Dim tempOffsetSpacingY As Single
        Dim tempOffsetSpacingX As Single
        Dim Jinfo As JoineryInfoPrairie
        Dim BringThroughBars As Boolean
        Dim BringThroughVertBars As Boolean
        Dim BringThroughHorizBars As Boolean
        Dim VallBars As GrilleBarList
        Dim acs() As Single
        Dim midline As Single
        Dim Ladder_offsetside() As Single
        Dim Ladder_offsetside2() As Single
        Dim Ladder_DOLowerOffset() As Single
        Dim THMidoffset_Width As Single
        Dim TempOffsetVertSeg2_Width As Single
        Dim count As Integer
        Dim tempoffsetHeadTemp_GFA() As Single
        Dim firstGlass As Glass
        Dim secondGlass As Glass

        radiushead = Nothing
        arch = Nothing
        ' Jinfo supplies the head, sill and width offsets, the reorder flag, the pattern type and
        ' the bring-through option used throughout the method.
        Jinfo = GetJoineryTypeForPatternPrairie(oglass)


        ' This guarantees that the Head, LeftSide, RightSide and Sill checks near the end never
        ' dereference Nothing.
        If Ladders Is Nothing Then Ladders = New LadderSegs


        Dim bReorderGlass As Boolean
        bReorderGlass = False
        ' Reordering is considered only when the window has exactly two lites.
        If Me.window.glass.Count = 2 Then

            firstGlass = Me.window.glass(0)
            secondGlass = Me.window.glass(1)

            ' And binds tighter than Or, so this reads as "second lite AND (higher than the first
            ' OR (lower than the first AND Jinfo.ReorderGlass))". Lites with equal StartY never
            ' reorder. None of these operators short-circuit, so every operand is evaluated.
            If oglass Is secondGlass And (oglass.StartY > firstGlass.StartY Or oglass.StartY < firstGlass.StartY And Jinfo.ReorderGlass) Then

                bReorderGlass = True

            End If

        End If

        BarThick = Me.Grilleapp.BarThickness

        ' XOffset, YOffset, tempDOWidth and tempDOHeight are read after these two calls as the
        ' daylight-opening origin and size, so every bar-derived spacing below depends on what
        ' these calls leave in them.
        GetDOWidth(oglass, Me.window, XOffset, tempDOWidth, Jinfo)
        GetDOHeight(oglass, Me.window, YOffset, tempDOHeight, Jinfo)


        GlassHeight = oglass.Height
        LiteStartY = oglass.StartY

        ' When divisions start from the daylight opening, GlassHeight and GlassWidth use DO sizes;
        ' these halves drive the centred first ladder offsets further down.
        Select Case DivStartPoint
            Case DivisionStartPointEnum.Based_From_DaylightOpening
                GlassHeight = oglass.DOHeight
                LiteStartY = oglass.DOStartY
        End Select

        GlassWidth = oglass.Width
        LiteStartX = oglass.StartX

        Select Case DivStartPoint
            Case DivisionStartPointEnum.Based_From_DaylightOpening
                GlassWidth = oglass.DOWidth
                LiteStartX = oglass.DOStartX
        End Select


        ' If the daylight opening has several arc segments, the last one in the list wins.
        If Not IsNothing(DLOSegList) Then
            'Find the radius segment of the daylight opening
            For Each currentseg In DLOSegList
                If currentseg.SegmentType = SegmentTypes.Arc Then
                    arch = CType(currentseg, RadiusSegment)
                End If
            Next
        End If

        Dim Seg As ISegment

        ' The names are crossed over: HorizLoc holds the Vertical Bars answer and drives left-side
        ' centring, while VertLoc holds the Horizontal Bars answer and drives sill centring and
        ' the horizontal bring-through check.
        HorizLoc = oglass.Questions("Vertical Bars").CurrentStringValue
        VertLoc = oglass.Questions("Horizontal Bars").CurrentStringValue

        grilletype = oglass.GlassShape

        ' For the listed LightSpeed shapes the head spacing starts from the vertical-bar DO
        ' answer; every other shape starts from the horizontal-bar DO answer.
        Select Case grilletype
            Case WindowTypes.LightSpeed_ArchTop_FullFrame, WindowTypes.LightSpeed_Left_FullFrame, WindowTypes.LightSpeed_ArchTop_QuarterFrame, WindowTypes.LightSpeed_Right_FullFrame, WindowTypes.Prairie_LightSpeed_ArchTop_FullFrame, WindowTypes.Prairie_LightSpeed_Left_HalfFrame, WindowTypes.Prairie_LightSpeed_Left_FullFrame, WindowTypes.Prairie_LightSpeed_Left_QuarterFrame, WindowTypes.Prairie_LightSpeed_Left_Transom, WindowTypes.Prairie_LightSpeed_ArchTop_QuarterFrame
                tempOffsetSpacingY = oglass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue
            Case Else
                tempOffsetSpacingY = oglass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue
        End Select

        Dim templadderheaddol As Single
        Dim templaddersilldol As Single
        Dim SideLadderUpper As Single


        templadderheaddol = oglass.Questions("Vertical Bar Daylight Opening").CurrentFloatValue

        ' On a reordered lite both side spacings get the upper-glass offset added, e.g. a DO
        ' answer of 2.0 with upperGlassVertOffset 0.5 gives 2.5 for both left and right.
        If bReorderGlass = True Then

            tempOffsetSpacingX = CSng(templadderheaddol + Jinfo.upperGlassVertOffset)
            SideLadderUpper = CSng(templadderheaddol + Jinfo.upperGlassVertOffset)
        Else
            tempOffsetSpacingX = templadderheaddol
            SideLadderUpper = templadderheaddol
        End If

        templaddersilldol = oglass.Questions("Horizontal Bar Daylight Opening").CurrentFloatValue

        BringThroughHorizBars = False


        'If this is a transom grille and only the full frame has bars brought through then
        'the bars on the bottom will be brought up at a proportionally larger spacing
        If Not (oglass.Questions("Bring Horizontal Bars Through") Is Nothing) Then
            ' The answer must be "Yes" and the question must be visible; the Nothing check above
            ' has to come first because And does not short-circuit.
            If oglass.Questions("Bring Horizontal Bars Through").CurrentStringValue = "Yes" And oglass.Questions("Bring Horizontal Bars Through").Visible = True Then
                BringThroughHorizBars = True

            End If
        End If

        If BringThroughHorizBars Then

            Dim TopBarList As GrilleBarList
            TopBarList = GetPreviousHorizontalGrilleBars(oglass)
            ' acs starts at the full bar count, but each ReDim Preserve cuts it to the bars
            ' actually kept. If no bar qualifies it keeps its original zero-filled length, which
            ' is why every later read of acs here also requires count > 0.
            acs = New Single(TopBarList.Count - 1) {}

            count = 0

            For i = 0 To TopBarList.Count - 1

                If TopBarList(i).GrilleBarType = GrilleBarTypes.HorizontalGrilleBar Then

                    ' A plain horizontal bar counts only when it touches at both ends; arch
                    ' horizontal bars below are counted without that test.
                    If TopBarList(i).StartTouch And TopBarList(i).EndTouch Then
                        ReDim Preserve acs(count)

                        acs(count) = TopBarList(i).DrawStartY
                        count += 1

                    End If

                ElseIf TopBarList(i).GrilleBarType = GrilleBarTypes.ArchHorizontalGrilleBar Then

                    ReDim Preserve acs(count)

                    ' DrawStartY is raised to the higher end of the arch bar. Recording that same
                    ' value in acs lets the equality test against acs(UBound(acs)) further down
                    ' find this bar.
                    If TopBarList(i).DrawEndY > TopBarList(i).DrawStartY Then

                        TopBarList(i).DrawStartY = TopBarList(i).DrawEndY

                    End If

                    acs(count) = TopBarList(i).DrawStartY
                    count += 1

                End If

            Next

            Dim aboveHBIG As GrilleBarList
            Dim belowHBIG As GrilleBarList
            Dim numbartophalf As Integer
            Dim numbartophpalfHBIG As Integer

            aboveHBIG = New GrilleBarList()
            belowHBIG = New GrilleBarList()

            ' The midline is measured from the window's StartY, like the bar Y values below. Bars
            ' at or below it go to belowHBIG (counted in numbartophalf); bars above it go to
            ' aboveHBIG. All previous bars are sorted this way, including those left out of acs.
            midline = oglass.StartY + CSng(oglass.Height / 2) - Me.window.StartY

            For Each horbar As GrilleBar In TopBarList

                If horbar.DrawStartY - Me.window.StartY <= midline Then
                    numbartophalf += 1
                    belowHBIG.Add(horbar)

                ElseIf horbar.DrawStartY - Me.window.StartY > midline Then
                    numbartophpalfHBIG += 1

                    aboveHBIG.Add(horbar)
                End If

            Next

            ' After sorting, acs(0) is the lowest kept bar and acs(UBound(acs)) the highest.
            Array.Sort(acs)

            If numbartophalf > 0 AndAlso count > 0 Then

                ' The sill spacing becomes the gap from the DO bottom to the lowest bar, e.g. a
                ' bar at 5.0 with YOffset 1.5 gives 3.5.
                templaddersilldol = CSng(acs(0) - YOffset)

            End If

            'need to find the one bar in the half with a head and subtract from the head spacing

            If numbartophpalfHBIG > 0 AndAlso count > 0 Then

                ' The head spacing becomes the gap from the DO top to the highest bar, e.g.
                ' YOffset 1.5 plus DO height 30 minus a bar at 25 gives 6.5.
                tempOffsetSpacingY = CSng((YOffset + tempDOHeight) - acs(UBound(acs)))

                For Each horbar As GrilleBar In aboveHBIG

                    If horbar.DrawStartY = acs(UBound(acs)) Then

                        ' If that highest bar is an arch bar and the daylight opening has an arc,
                        ' the straight gap is replaced by a radial one: arch radius minus bar
                        ' radius minus the head offset.
                        If horbar.GrilleBarType = GrilleBarTypes.ArchHorizontalGrilleBar Then

                            If Not IsNothing(arch) Then
                                tempOffsetSpacingY = CSng(arch.Radius - horbar.Radius - Jinfo.LightSpeed_HeadOffset)
                            End If

                        End If
                    End If
                Next

            End If

            ' Reference-based division keeps the edge-to-bar distance. BrabeRen-based division
            ' takes off half a bar thickness, e.g. 3.5 - 0.375 / 2 = 3.3125.
            Select Case divEndPoint
                Case BasePatternLibrary.DivisionType.Reference_Based_Division
                Case BasePatternLibrary.DivisionType.BrabeRen_Based_Division

                    If numbartophalf > 0 AndAlso count > 0 Then
                        templaddersilldol = CSng(templaddersilldol - (BarThick / 2))
                    End If

                    If numbartophpalfHBIG > 0 AndAlso count > 0 Then
                        tempOffsetSpacingY = CSng(tempOffsetSpacingY - (BarThick / 2))
                    End If

            End Select

            ' midline is reused here as half the lite height, no longer relative to the window.
            ' When one spacing is above half and the other below, the larger is cut to the
            ' smaller. For example, with height 36, head 20 and sill 4, the head becomes 4. When
            ' both are on the same side, both are kept.
            midline = oglass.Height / 2

            If tempOffsetSpacingY > midline Then

                If templaddersilldol < midline Then

                    tempOffsetSpacingY = templaddersilldol

                End If

            ElseIf templaddersilldol > midline Then

                If tempOffsetSpacingY < midline Then

                    templaddersilldol = tempOffsetSpacingY

                End If


            End If

            Dim barspacing As Single
            Dim barspaceHBIG As Single
            Dim tempBarspace As Single

            ' 999 is a sentinel for "no pair measured". Only one list is scanned: the upper list
            ' if it has two or more bars, otherwise the lower one. Gaps are taken between
            ' neighbours in list order, not sorted order.
            barspacing = 999.0!
            barspaceHBIG = 999.0!

            If numbartophpalfHBIG > 1 Then

                For i = 0 To (aboveHBIG.Count - 2)

                    If Math.Abs((aboveHBIG(i + 1).DrawStartY - aboveHBIG(i).DrawStartY)) < barspacing Then
                        barspacing = Math.Abs((aboveHBIG(i + 1).DrawStartY - aboveHBIG(i).DrawStartY))
                    End If

                Next

            ElseIf numbartophalf > 1 Then

                For i = 0 To (belowHBIG.Count - 2)

                    If Math.Abs((belowHBIG(i + 1).DrawStartY - belowHBIG(i).DrawStartY)) < barspaceHBIG Then
                        barspaceHBIG = Math.Abs((belowHBIG(i + 1).DrawStartY - belowHBIG(i).DrawStartY))
                    End If

                Next

            End If

            ' The smaller measured gap wins. If both are still 999, neither branch runs and
            ' tempBarspace stays 0, so the value below goes negative and no answer is written.
            If barspaceHBIG > barspacing Then

                tempBarspace = barspacing

            ElseIf barspacing > barspaceHBIG Then

                tempBarspace = barspaceHBIG

            End If

            ' The clear spacing between bars is the centre gap less one bar thickness, e.g. 4.0 -
            ' 0.375 = 3.625.
            tempBarspace = tempBarspace - BarThick

            Select Case Jinfo.PatternType

                Case PatternTypes.DblPrairie, PatternTypes.Ladder

                    ' Only DblPrairie and Ladder patterns store the derived spacing, and only when
                    ' it falls strictly between 0 and 99.
                    If tempBarspace > 0.0! And tempBarspace < 99.0! Then

                        oglass.Questions("Grille Bar Spacing").SetCurrentFloatValueAndAnsweredBy(tempBarspace, AnsweredBy.Default_Value)

                    End If

            End Select


        End If

        BringThroughVertBars = False

        If Not (oglass.Questions("Bring Vertical Bars Through") Is Nothing) Then
            ' Both "Yes" and "Custom Aligned" bring vertical bars through, but only while the
            ' question is visible.
            If (oglass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Yes" Or oglass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Custom Aligned") And oglass.Questions("Bring Vertical Bars Through").Visible = True Then
                BringThroughVertBars = True
            End If
        End If

        If BringThroughVertBars Then

            If oglass.Questions("Bring Vertical Bars Through").CurrentStringValue = "Custom Aligned" Then
                'Get all the points above glass grid not just the bars
                VallBars = GetPreviousPoints(oglass)
            Else
                VallBars = GetPreviousVerticalGrilleBars(oglass)
            End If

            ' acs is rebuilt from the X positions of the previous bars or points. An empty list
            ' gives an empty array, which the Length check below skips.
            ReDim acs(VallBars.Count - 1)

            For i = 0 To VallBars.Count - 1
                acs(i) = VallBars(i).DrawStartX
            Next

            Array.Sort(acs)

            If acs.Length > 0 Then

                Select Case grilletype

                    ' For arch full frames, the head spacing is the arch radius, less the head
                    ' offset, less the distance from the arc centre to (leftmost bar X, YOffset).
                    ' For example, radius 20, offset 0.5, dx 6 and dy 8 give a distance of 10, so
                    ' the spacing is 9.5.
                    Case WindowTypes.LightSpeed_ArchTop_FullFrame, WindowTypes.ArchTop_FullFrame, WindowTypes.Prairie_LightSpeed_ArchTop_FullFrame


                        For Each Seg In DLOSegList
                            If Seg.SegmentType = SegmentTypes.Arc Then
                                radiushead = CType(Seg, RadiusSegment)
                            End If
                        Next

                        If Not IsNothing(radiushead) Then

                            'Force the distance for JLD Head to the center of the first mullion from the arch head
                            tempOffsetSpacingY = CSng(radiushead.Radius - Jinfo.LightSpeed_HeadOffset - System.Math.Sqrt((radiushead.CenterX - acs(0)) ^ 2 + (YOffset - radiushead.CenterY) ^ 2))

                            ' Oct 17, 2013 - JIRA CI-1030 : incorrect lond spacing for saddle arch diamond colonial grilles with real vertical ladder
                            '                                  test procs:
                            '                                    - ArchCollectionTest.LoadGrillesOnArchWindows_WithGlassQuestion_Test
                            '                                    - ArchCollectionTest.LoadGrillesWithGlassQuestionOnAllArchWindows_Test
                            '                                    - DiamondCollectionTest.SaddleDivisionSmartGrilleLoadFromDB_Test
                            '
                            '                                  Similar fix was implement when JIRA PRAIRIE-1 was fixed as well
                            '
                            '                                  Problem is due to not taking into account division end point
                            '
                            '                                  Example Grille Diamond
                            '                                      glass width: 19 ,height: 35.5
                            '                                      grille stile width: 1.5414996
                            '                                      grille bar thickness: 0.375
                            '
                            '                                      DefaultOffset A         = 1.4559991908073425
                            '                                      DefaultOffset B         = 1.0645000934600831
                            '                                      DefaultOffset C         = 1.375
                            '                                
                            '                                      JLD Head A              = 1.605899143218994
                            '                                      JLD Head B              = 0.7347994446754456
                            '    
                            '                                      No vertical ladder offset test:
                            '                                        LiteStyle.HeadOffset  = 2.0128009915026533
                            '
                            '                                        should be = JLD Head B + (BarThick / 2) = 0.7347994446754456 + (0.375 / 2) = 0.922299444675446
                            '                                        should be = JLD Head A - (BarThick / 2) = 1.605899143218994 - (0.375 / 2) = 1.418399143218994
                            '
                            '                                    - new lite style should match commented vertical ladder offsets
                            '                                        LiteStyle.HeadOffset should = 0.922299444675446
                            '                                        LiteStyle.HeadOffset should = 1.418399143218994
                            '                                    - LiteStyle.HeadOffset should not equal to 2.0128009915026533
                            If divEndPoint = BasePatternLibrary.DivisionType.BrabeRen_Based_Division Then
                                ' BrabeRen-based division measures to the bar's near edge, so half
                                ' a thickness comes off.
                                tempOffsetSpacingY -= CSng(BarThick / 2)
                            End If

                        End If

                        ' Support bars take the sorted bar X positions in order. When the
                        ' Horizontal Bars answer contains "Top", the first and last are dropped,
                        ' e.g. bars at 3, 6, 9 and 12 give {6, 9}. A single bar gives an empty
                        ' array and the loop does not run.
                        If Jinfo.SupportBarsValid = SupportBarsValid.StubSupports Or Jinfo.SupportBarsValid = SupportBarsValid.FullSupports Or Jinfo.SupportBarsValid = SupportBarsValid.OptionalSupports Then

                            Dim startindex As Integer
                            Dim endindex As Integer
                            Dim counter As Integer

                            startindex = 0
                            endindex = UBound(acs)
                            ReDim SupportBarLoc(UBound(acs))

                            Dim horizBars As Question
                            horizBars = oglass.Questions("Horizontal Bars")
                            If Not IsNothing(horizBars) Then

                                If InStr(horizBars.CurrentStringValue, "Top") > 0 Then

                                    startindex = 1
                                    endindex = UBound(acs) - 1

                                    '9/24/2010 Force end index to 1 less to match the following index, so top (down variable) is blank
                                    '         Check LSMM A- Toprail Throughbar Tab OBS
                                    ReDim SupportBarLoc(Math.Max(UBound(acs) - 2, -1))


                                End If

                            End If

                            If UBound(acs) >= 0 Then

                                counter = 0

                                For i = startindex To endindex

                                    SupportBarLoc(counter) = acs(i)

                                    counter = counter + 1
                                Next

                            End If

                        End If

                    ' For left full frames the facing decides which side comes from the bars.
                    ' Outward sets the right spacing and uses the leftmost bar X for the arc
                    ' distance; Inward sets the left spacing and uses the rightmost bar X.
                    Case WindowTypes.LightSpeed_Left_FullFrame, WindowTypes.Left_FullFrame, WindowTypes.Prairie_LightSpeed_Left_FullFrame

                        For Each Seg In DLOSegList
                            If Seg.SegmentType = SegmentTypes.Arc Then
                                radiushead = CType(Seg, RadiusSegment)
                            End If
                        Next

                        Select Case Me.window.Facing

                            Case FacingTypes.Outward

                                BarWidth = acs(0)
                                SideLadderUpper = CSng(XOffset + tempDOWidth - acs(UBound(acs)))

                                Select Case divEndPoint
                                    Case BasePatternLibrary.DivisionType.BrabeRen_Based_Division
                                        SideLadderUpper = CSng(SideLadderUpper - (BarThick / 2))
                                End Select

                            Case FacingTypes.Inward

                                tempOffsetSpacingX = CSng(acs(0) - XOffset)

                                BarWidth = acs(UBound(acs))

                                Select Case divEndPoint
                                    Case BasePatternLibrary.DivisionType.BrabeRen_Based_Division
                                        tempOffsetSpacingX = CSng(tempOffsetSpacingX - (BarThick / 2))
                                End Select

                        End Select

                        If Not IsNothing(radiushead) Then

                            ' This is the same radial distance as the arch case but with
                            ' LightSpeedWidthOffset. If Facing matches neither case, BarWidth is
                            ' still 0 and the distance is measured from X = 0.
                            tempOffsetSpacingY = CSng(radiushead.Radius - Jinfo.LightSpeedWidthOffset - System.Math.Sqrt((radiushead.CenterX - BarWidth) ^ 2 + (YOffset - radiushead.CenterY) ^ 2))

                            Select Case divEndPoint
                                Case BasePatternLibrary.DivisionType.BrabeRen_Based_Division
                                    tempOffsetSpacingY = CSng(tempOffsetSpacingY - (BarThick / 2))
                            End Select


                        End If

                    Case Else

                        ' Left spacing runs from the DO left edge to the leftmost bar, and right
                        ' spacing from the rightmost bar to the DO right edge. For example,
                        ' XOffset 1.5, DO width 20 and bars at 6 and 15 give 4.5 and 6.5.
                        tempOffsetSpacingX = CSng(acs(0) - XOffset)

                        SideLadderUpper = CSng((XOffset + tempDOWidth) - acs(UBound(acs)))

                        Select Case divEndPoint
                            Case BasePatternLibrary.DivisionType.BrabeRen_Based_Division
                                tempOffsetSpacingX = CSng(tempOffsetSpacingX - (BarThick / 2))
                                SideLadderUpper = CSng(SideLadderUpper - (BarThick / 2))
                            Case BasePatternLibrary.DivisionType.Reference_Based_Division
                        End Select


                        ' This applies the same half-size limit as the horizontal spacings, now
                        ' against half the lite width.
                        midline = oglass.Width / 2

                        If tempOffsetSpacingX > midline Then

                            If SideLadderUpper < midline Then

                                tempOffsetSpacingX = SideLadderUpper

                            End If

                        ElseIf SideLadderUpper > midline Then

                            If tempOffsetSpacingX < midline Then

                                SideLadderUpper = tempOffsetSpacingX

                            End If


                        End If

                End Select

            End If

        End If

        'Catch if Bar Daylight Opening = 0
        'Since we are bringing the vertical bars through of a head JLD
        'CI-1767 (surface.5)
        If templadderheaddol > 0 And tempOffsetSpacingX <= 0 And SideLadderUpper <= 0 Then

            tempOffsetSpacingX = templadderheaddol
            SideLadderUpper = templadderheaddol

        End If

        ' This is read after the possible write of Grille Bar Spacing above, so a spacing derived
        ' from brought-through bars is the one used for every ladder step.
        TempOffsetVertSeg2_Width = oglass.Questions("Grille Bar Spacing").CurrentFloatValue

        Select Case grilletype

            ' Quarter-frame arch tops use the left spacing for the right and head as well.
            ' LightSpeed right full frames copy the head spacing from the right side when facing
            ' inward and from the left when facing outward.
            Case WindowTypes.LightSpeed_ArchTop_QuarterFrame, WindowTypes.Prairie_LightSpeed_ArchTop_QuarterFrame
                SideLadderUpper = tempOffsetSpacingX
                tempOffsetSpacingY = tempOffsetSpacingX

            Case WindowTypes.LightSpeed_Right_FullFrame

                Select Case Me.window.Facing

                    Case FacingTypes.Inward

                        tempOffsetSpacingY = SideLadderUpper


                    Case FacingTypes.Outward

                        tempOffsetSpacingY = tempOffsetSpacingX


                End Select

        End Select


        BringThroughBars = False
        ' Bars come through when the whole grille is brought through, or when the division type
        ' contains "Typical" and the option is NoBringThrough.
        If Jinfo.BringThroughOption = BasePatternLibrary.BringThroughOptions.BringThroughEntireGrille Then
            BringThroughBars = True

        End If

        If InStr(oglass.Questions("Grille Division Type").CurrentStringValue, "Typical") > 0 Then
            If Jinfo.BringThroughOption = BasePatternLibrary.BringThroughOptions.NoBringThrough Then
                BringThroughBars = True
            End If
        End If

        If BringThroughBars Then

            ' The spacings are copied across only when exactly one direction was brought through;
            ' with both or neither, nothing here changes.
            If Not (BringThroughVertBars AndAlso BringThroughHorizBars) Then

                If BringThroughVertBars Then

                    Select Case grilletype

                        Case WindowTypes.LightSpeed_ArchTop_FullFrame, WindowTypes.ArchTop_FullFrame, WindowTypes.Prairie_LightSpeed_ArchTop_FullFrame

                            ' With only vertical bars brought through, the sill takes the spacing
                            ' derived from those bars: the head value for arch tops, the
                            ' facing-dependent side for left frames, and the left spacing
                            ' otherwise (the head also takes it there).
                            templaddersilldol = tempOffsetSpacingY

                        Case WindowTypes.LightSpeed_Left_FullFrame, WindowTypes.Left_FullFrame, WindowTypes.Prairie_LightSpeed_Left_FullFrame

                            Select Case Me.window.Facing

                                Case FacingTypes.Outward

                                    THMidoffset_Width = SideLadderUpper

                                Case FacingTypes.Inward

                                    THMidoffset_Width = tempOffsetSpacingX

                            End Select

                            templaddersilldol = THMidoffset_Width

                        Case Else

                            templaddersilldol = tempOffsetSpacingX
                            tempOffsetSpacingY = tempOffsetSpacingX

                    End Select

                ElseIf BringThroughHorizBars AndAlso VertLoc <> "Centered" Then

                    ' With only horizontal bars brought through, and the horizontal bars not
                    ' centred, both sides take the sill spacing. The reorder offset is re-added
                    ' because the sill value never included it.
                    tempOffsetSpacingX = templaddersilldol
                    SideLadderUpper = templaddersilldol

                    If bReorderGlass Then
                        tempOffsetSpacingX += CSng(Jinfo.upperGlassVertOffset)
                        SideLadderUpper += CSng(Jinfo.upperGlassVertOffset)
                    End If

                End If

            End If

        End If

        If Ladders.Head > 0 Then

            ' Offsets grow negative from the edge. The first head bar sits at minus (head offset +
            ' head spacing), less half a thickness for BrabeRen. Each further bar steps by the
            ' grille spacing plus a thickness. For example, 0.5, 3.0, spacing 4.0 and thickness
            ' 0.375 under Reference give -3.5, -7.875, -12.25.
            ReDim tempoffsetHeadTemp_GFA(Ladders.Head - 1)

            If divEndPoint = BasePatternLibrary.DivisionType.BrabeRen_Based_Division Then
                tempoffsetHeadTemp_GFA(0) = -Jinfo.LightSpeed_HeadOffset - tempOffsetSpacingY - (Me.Grilleapp.BarThickness / 2)
            Else
                tempoffsetHeadTemp_GFA(0) = -Jinfo.LightSpeed_HeadOffset - tempOffsetSpacingY
            End If

            For i = 1 To UBound(tempoffsetHeadTemp_GFA)
                '9/26/2011 Use grille bar spacing and bar thickness for all bars except the first one. The first bar uses the logic above
                tempoffsetHeadTemp_GFA(i) = tempoffsetHeadTemp_GFA(i - 1) - TempOffsetVertSeg2_Width - BarThick

            Next

        End If

        If Ladders.LeftSide > 0 Then

            ReDim Ladder_offsetside(Ladders.LeftSide - 1)


            If divEndPoint = BasePatternLibrary.DivisionType.BrabeRen_Based_Division Then
                Ladder_offsetside(0) = -Jinfo.LightSpeedWidthOffset - tempOffsetSpacingX - (Me.Grilleapp.BarThickness / 2)
            Else
                Ladder_offsetside(0) = -Jinfo.LightSpeedWidthOffset - tempOffsetSpacingX
            End If

            ' Centring is matched with InStr, so "Centered" also qualifies, and it overrides the
            ' first offset chosen above for either division type. For example, width 20, three
            ' bars, spacing 4 and thickness 0.375 give -5.625, -10 and -14.375, so the middle bar
            ' sits on -10, half the width.
            If InStr(HorizLoc, "Center") > 0 Then

                Dim DOGlassWidth As Single
                DOGlassWidth = GlassWidth / 2

                'Symmetrical centering puts the end of the bars just before the axis.

                Ladder_offsetside(0) = -DOGlassWidth + (TempOffsetVertSeg2_Width / 2) * (Ladders.LeftSide - 1) + (BarThick / 2) * (Ladders.LeftSide - 1)

            End If

            For i = 1 To UBound(Ladder_offsetside)
                '9/26/2011 Use grille bar spacing and bar thickness for all bars except the first one. The first bar uses the logic above
                Ladder_offsetside(i) = Ladder_offsetside(i - 1) - TempOffsetVertSeg2_Width - BarThick

            Next

        End If

        If Ladders.RightSide > 0 Then


            ' The right side steps from SideLadderUpper the same way as the left, but has no
            ' centring branch.
            ReDim Ladder_offsetside2(Ladders.RightSide - 1)

            If divEndPoint = BasePatternLibrary.DivisionType.BrabeRen_Based_Division Then
                Ladder_offsetside2(0) = -Jinfo.LightSpeedWidthOffset - SideLadderUpper - (Me.Grilleapp.BarThickness / 2)
            Else
                Ladder_offsetside2(0) = -Jinfo.LightSpeedWidthOffset - SideLadderUpper
            End If


            For i = 1 To UBound(Ladder_offsetside2)

                '9/26/2011 Use grille bar spacing and bar thickness for all bars except the first one. The first bar uses the logic above
                Ladder_offsetside2(i) = Ladder_offsetside2(i - 1) - TempOffsetVertSeg2_Width - BarThick

            Next

        End If

        If Ladders.Sill > 0 Then

            ReDim Ladder_DOLowerOffset(Ladders.Sill - 1)



            If divEndPoint = BasePatternLibrary.DivisionType.BrabeRen_Based_Division Then
                Ladder_DOLowerOffset(0) = -Jinfo.LightSpeed_SillOffset - templaddersilldol - (Me.Grilleapp.BarThickness / 2)
            Else
                ' The sill starts from the sill offset plus templaddersilldol. It is centred on
                ' half of GlassHeight when the Horizontal Bars answer contains "Center", using the
                ' same formula as the left side.
                Ladder_DOLowerOffset(0) = -Jinfo.LightSpeed_SillOffset - templaddersilldol
            End If


            If InStr(VertLoc, "Center") > 0 Then

                Dim DOGlassHeight As Single
                DOGlassHeight = GlassHeight / 2

                'Symmetrical centering puts the end of the bars just before the axis.

                Ladder_DOLowerOffset(0) = -DOGlassHeight + (TempOffsetVertSeg2_Width / 2) * (Ladders.Sill - 1) + (BarThick / 2) * (Ladders.Sill - 1)

            End If


            For i = 1 To UBound(Ladder_DOLowerOffset)
                '9/26/2011 Use grille bar spacing and bar thickness for all bars except the first one. The first bar uses the logic above
                Ladder_DOLowerOffset(i) = Ladder_DOLowerOffset(i - 1) - TempOffsetVertSeg2_Width - BarThick

            Next

        End If

        If BringThroughVertBars Then

            Select Case grilletype

                Case WindowTypes.LightSpeed_ArchTop_FullFrame

                    ' On a LightSpeed arch full frame with vertical bars brought through, both
                    ' side arrays are replaced by the head array. Because VB arrays are reference
                    ' types, all three Offsets fields then share one array, and a change to one
                    ' shows in the others.
                    If Not (IsNothing(tempoffsetHeadTemp_GFA)) Then
                        If tempoffsetHeadTemp_GFA.Length > 0 Then
                            Ladder_offsetside = tempoffsetHeadTemp_GFA
                            Ladder_offsetside2 = tempoffsetHeadTemp_GFA
                        End If
                    End If

            End Select

        End If


        ' A side whose ladder count was not above zero is assigned Nothing here.
        Offsets.HeadOffsets = tempoffsetHeadTemp_GFA
        Offsets.SillOffsets = Ladder_DOLowerOffset
        Offsets.LeftOffsets = Ladder_offsetside
        Offsets.RightOffsets = Ladder_offsetside2

    End Sub


End Class
