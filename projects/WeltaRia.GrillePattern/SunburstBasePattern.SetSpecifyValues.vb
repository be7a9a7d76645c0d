' Turns the grille bars already laid out on one glass lite into the numeric answers of its
' "Vertical Specify N" and "Horizontal Specify N" questions, in the measuring style chosen by
' "Custom Specify Type". SetSpecifyValues keeps the bars that lie inside the lite's daylight
' opening, drops duplicates and radius bars centred outside the opening's arcs, and turns each
' remaining bar into X positions (GrillHorizPosArray) or Y positions (GrillVertPosArray).
' Mirrored, arched and triangular shapes each have their own rules for this step. The two arrays
' are de-duplicated, sorted and written out as offsets, gaps or hub widths, then rounded; for the
' continuous styles the rounding remainder is moved onto chosen questions. The joinery record may
' be switched to true daylight-opening settings for the run, and its start point and offsets are
' put back at the end.
Imports WeltaRia.BaseWindow
Imports WeltaRia.BaseGlass
Imports WeltaRia
Imports SharedLibrary.DrawingHelpers

Partial Public MustInherit Class SunburstBasePattern
  Inherits PatternLibrary

  ''' <summary>
  ''' All question writing happens inside the check for a "Custom Specify Type" question. Without
  ''' that question, only the joinery override and its restore run.
  ''' </summary>
  Public Overrides Sub SetSpecifyValues(ByVal SourceGlass As WeltaRia.Glass)

    Dim GlassTop As Single
    Dim GlassBottom As Single
    Dim GlassLeft As Single
    Dim GlassRight As Single
    ' GrillHorizPosArray collects X coordinates of vertical bars and GrillVertPosArray collects Y
    ' coordinates of horizontal bars. Index 0 of each holds a zero placeholder, and every output
    ' loop reads from index 1.
    Dim GrillHorizPosArray() As Single
    Dim GrillVertPosArray() As Single
    Dim c As Integer
    Dim bIsOnBar As Boolean
    Dim GrilleBarStartX As Single
    Dim GrilleBarStartY As Single
    Dim numradbars As Single
    Dim DivisionStartPoint As BasePatternLibrary.DivisionStartPointEnum
    Dim LightSpeed_HeadOffset As Single
    Dim LightSpeed_SillOffset As Single
    Dim LightSpeed_RightOffset As Single
    Dim LightSpeed_LeftOffset As Single

    Dim totalpos As Single


    Dim SageFlag As Boolean

    Dim wt As WindowTypes
    Dim dir As FacingTypes
    Dim glasswidth, glassheight As Single
    Dim gl As Single

    Dim segment_angle As Double
    Dim radius As Double

    Dim AngleStart As Double
    Dim AngleEnd As Double
    Dim radsegs(1) As WeltaRia.RadiusSegment

    Dim idealradius As Single
    Dim sS1 As WeltaRia.ISegment

    Dim totalholder As Single
    ' LastBarCoord is reused: the rounding passes use it for the highest visible specify index,
    ' and the horizontal output uses it for the question number being written.
    Dim LastBarCoord As Integer
    Dim Temp As Integer
    Dim loopindex As Integer
    Dim totalpos1 As Single
    Dim datestring As String
    Dim CustomStyle As String
    Dim specifydir As String

    ' FirstTurnAround and HorizontalLine always point at the next free slot of GrillHorizPosArray
    ' and GrillVertPosArray. Each store does a ReDim Preserve to that index and then increments
    ' it.
    Dim FirstTurnAround As Integer
    ' AdditionalRecBarsVOffsetOS counts how many radius bars have already produced extra position
    ' pairs. Once it reaches numradbars, further radius bars add nothing.
    Dim AdditionalRecBarsVOffsetOS As Single
    Dim UseTrueDLOs As Boolean
    Dim RoundOff As Single
    Dim Turnaround_Height As Single

    If Window.Dimensions.FindByType(MeasurementTypes.TurnAroundPosition) IsNot Nothing Then
      Turnaround_Height = Window.Dimensions.FindByType(MeasurementTypes.TurnAroundPosition).Value
    ElseIf (Window.WindowType = WindowTypes.AFrame Or Window.WindowType = WindowTypes.LeftTriangle_frontfacing) AndAlso Window.Dimensions.FindByType(MeasurementTypes.TallThickness) IsNot Nothing Then
      Turnaround_Height = Window.Dimensions.FindByType(MeasurementTypes.TallThickness).Value
    End If


    Dim SwitchBarCalc As Boolean

    Dim GrillWidth As Single
    Dim sortedgrilles As GrilleBarList = New GrilleBarList
    Dim VerticalLine As Integer
    Dim HorizontalLine As Integer
    Dim i As Integer

    ' wt and dir are read after this call to choose the shape-specific and facing-specific
    ' branches below. wt may be simplified further once the lower-rectangle answer is known.
    GetGlassShape(SourceGlass, wt, dir)

    ' SageFlag marks the shapes whose exact-centre vertical bar is dropped during filtering. The
    ' drop happens unless "Number Wide" is visible or a split, closed or solid hub is chosen.
    Select Case wt
      Case WindowTypes.Arch_th_rt, WindowTypes.AFrame, WindowTypes.AFrame_thin, WindowTypes.AFrame_30_long, WindowTypes.Arch_th_gable_cut, WindowTypes.Arch_th_lt, _
            WindowTypes.Arch_th_square_square_top, WindowTypes.AFrame_30_short, WindowTypes.Recangular_to_arch_th_rt, WindowTypes.Oriel_30_45, WindowTypes.Oriel_60
        SageFlag = True
    End Select


    ' The original start point and four offsets are copied into locals so the true-DLO override
    ' below can be undone at the end of the method.
    Dim jt As JoineryInfo = GetJoineryTypeForPatternSunburst(SourceGlass)
    DivisionStartPoint = jt.DivisionStartPoint
    LightSpeed_HeadOffset = jt.LightSpeed_HeadOffset
    LightSpeed_LeftOffset = jt.LightSpeed_LeftOffset
    LightSpeed_SillOffset = jt.LightSpeed_SillOffset
    LightSpeed_RightOffset = jt.LightSpeed_RightOffset
    UseTrueDLOs = False
    ' For true daylight openings, the joinery is switched for this run to the plain DO start point
    ' with zero offsets. The DO width and height measured next then carry none of those offsets.
    If ShouldCustomSpecifyDLOTypesUseTrueDLO(SourceGlass, jt) Then
      jt.DivisionStartPoint = BasePatternLibrary.DivisionStartPointEnum.DOSTARTX_DOSTARTY
      jt.LightSpeed_HeadOffset = 0.0F
      jt.LightSpeed_LeftOffset = 0.0F
      jt.LightSpeed_SillOffset = 0.0F
      jt.LightSpeed_RightOffset = 0.0F
      UseTrueDLOs = True
    End If
    ' GlassLeft and GlassBottom come back as absolute positions and are made window-relative here,
    ' so later code writes Window.StartX + GlassLeft for the DO left edge. GlassRight and GlassTop
    ' are used as extents added to those edges: Window.StartX + GlassLeft + GlassRight is the DO
    ' right edge.
    GetDOWidth(SourceGlass, Window, GlassLeft, GlassRight, jt)
    GetDOHeight(SourceGlass, Window, GlassBottom, GlassTop, jt)
    GlassBottom = GlassBottom - Window.StartY
    GlassLeft = GlassLeft - Window.StartX

    ' With no lower rectangle pattern, the shape is treated as its plain counterpart, so radius
    ' bars take the full A-frame or front-facing paths below. Both operands of And are evaluated,
    ' so the question must exist.
    If SourceGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "No" And SourceGlass.Questions.Item("Lower Rectangle Pattern").Visible Then
      Select Case wt
        Case WindowTypes.AFrame_thin
          wt = WindowTypes.AFrame
        Case WindowTypes.LeftTriangle_topfacing
          wt = WindowTypes.LeftTriangle_frontfacing
        Case WindowTypes.RightTriangle_topfacing
          wt = WindowTypes.RightTriangle_frontfacing
        Case WindowTypes.Trapezoid_frontfacing
          wt = WindowTypes.Rectangle_sc_top
      End Select
    End If

    ' The bar width serves as the half-width margin for the in-opening test and as the distance
    ' within which two bars of the same type count as one.
    GrillWidth = Grilleapp.BarThickness
    ' A missing question or an unreadable value falls back to zero. That turns off the arch
    ' vertical bars and every radius-bar pair capped by this count.
    Try
      numradbars = SourceGlass.Questions.Item("Number Of Radius Bars").CurrentFloatValue
    Catch
      numradbars = 0
    End Try


    If SourceGlass.Questions.Item("Custom Specify Type") IsNot Nothing Then
      CustomStyle = SourceGlass.Questions.Item("Custom Specify Type").CurrentStringValue
      ' specifydir is only checked for "Bottom to Top", which decides the numbering and the
      ' reference edge of the horizontal output.
      specifydir = GetSpecifyDirection(SourceGlass)
      For Each grillbar As GrilleBar In GrilleBars
        Select Case grillbar.GrilleBarType
          ' Only left-silhouette verticals, horizontals and radius bars are considered. Every
          ' other bar type is ignored here.
          Case GrilleBarTypes.Vertical_bar_silhouette_Left, GrilleBarTypes.Horizontal_bar, GrilleBarTypes.Radius_Bar
            ' The bar's midpoint is tested rather than its start point, so a bar drawn from edge
            ' to edge is judged by where it crosses the opening.
            GrilleBarStartX = grillbar.DrawStartX + ((grillbar.DrawEndX - grillbar.DrawStartX) / 2)
            GrilleBarStartY = grillbar.DrawStartY + ((grillbar.DrawEndY - grillbar.DrawStartY) / 2)
            ' A bar is kept when its midpoint, widened by half a bar on each side, overlaps the DO
            ' rectangle. A bar centred just outside an edge, by less than half its width, still
            ' counts.
            If (GrilleBarStartX + GrillWidth / 2 > SourceGlass.DOStartX) And (GrilleBarStartX - GrillWidth / 2 < SourceGlass.DOStartX + SourceGlass.DOWidth) Then
              If (GrilleBarStartY + GrillWidth / 2 > SourceGlass.DOStartY) And (GrilleBarStartY - GrillWidth / 2 < (SourceGlass.DOStartY + SourceGlass.DOHeight)) Then
                'find duplicates
                bIsOnBar = False
                ' A bar is a duplicate when a kept bar of the same type starts within one bar
                ' width of it. Example: with a width of 0.75, a horizontal at Y 10.5 is dropped if
                ' one at Y 10 is kept, because 11.25 > 10 and 9.75 < 10. Radius bars are never
                ' flagged here.
                For Each GrilleBar1 As GrilleBar In sortedgrilles
                  If GrilleBar1.GrilleBarType = grillbar.GrilleBarType Then
                    If grillbar.GrilleBarType = GrilleBarTypes.Horizontal_bar Then
                      If ((grillbar.DrawStartY + GrillWidth) > GrilleBar1.DrawStartY) And ((grillbar.DrawStartY - GrillWidth) < GrilleBar1.DrawStartY) Then
                        bIsOnBar = True
                        Exit For
                      End If
                    ElseIf grillbar.GrilleBarType = GrilleBarTypes.Vertical_bar_silhouette_Left Then
                      If ((grillbar.DrawStartX + GrillWidth) > GrilleBar1.DrawStartX) And ((grillbar.DrawStartX - GrillWidth) < GrilleBar1.DrawStartX) Then
                        bIsOnBar = True
                        Exit For
                      End If
                    End If 'if it's a bar
                  End If ' if samegrillebartype
                Next ' for each grillbar1 
                ' For the SageFlag shapes, a vertical bar within 1/32 of the DO centre is
                ' discarded unless "Number Wide" is visible or a hub type is set. Hub spokes get
                ' their own centre position later.
                If (grillbar.GrilleBarType = GrilleBarTypes.Vertical_bar_silhouette_Left) Then
                  If Math.Abs(grillbar.DrawStartX - (SourceGlass.DOStartX + (SourceGlass.DOWidth / 2))) <= 1 / 32 Then
                    If SageFlag Then
                      If Not SourceGlass.Questions("Number Wide").Visible Then
                        Select Case SourceGlass.Questions("Hub Type").CurrentStringValue
                          Case "Split Hub"
                          Case "Closed Hub"
                          Case "Solid Hub"
                          Case Else
                            bIsOnBar = True
                        End Select
                      End If
                    End If
                  End If
                End If
                ' Filtering depends on list order: the first bar of each near-equal group is the
                ' one kept.
                If Not bIsOnBar Then
                  sortedgrilles.Add(grillbar)
                End If 'if we found it in the list already
              End If ' if it's inside the vertical extents of the glass
            End If 'if it's inside the horizontal extents of the glass
        End Select ' case grille
      Next ' for each grille that's inside of the daylight opening
      'now remove ghost grillebars and radius curves
      Dim sortedgrillebars As New GrilleBarList
      ' A radius bar is a ghost when its centre lies farther from an opening arc's centre than
      ' that arc's radius, within the arc's angular range.
      For Each gb1 As GrilleBar In sortedgrilles
        If gb1.GrilleBarType = GrilleBarTypes.Radius_Bar Then
          For Each BS1 As WeltaRia.ISegment In SourceGlass.DOSegments
            If BS1.SegmentType = SegmentTypes.RadiusSegment Then
              radsegs(0) = BS1
              ' The bar centre's direction and distance are measured from the opening arc's
              ' centre.
              segment_angle = GetAngle(radsegs(0).CenterX, radsegs(0).CenterY, gb1.CenterX, gb1.CenterY)
              radius = Math.Sqrt((gb1.CenterX - radsegs(0).CenterX) ^ 2 + (gb1.CenterY - radsegs(0).CenterY) ^ 2)
              AngleStart = radsegs(0).StartAngle
              AngleEnd = radsegs(0).EndAngle
              ' When the segment's start angle is negative and the bar lies past π, both start and
              ' end are shifted by a full turn to compare them in one range. The bar must then
              ' fall between AngleStart and AngleStart + AngleEnd.
              If (radsegs(0).StartAngle < 0) And (segment_angle > Math.PI) Then
                AngleStart = AngleStart + 2 * Math.PI
                AngleEnd = AngleEnd + 2 * Math.PI
              End If
              If (segment_angle >= AngleStart) And (segment_angle <= AngleStart + AngleEnd) Then
                ' Only a bar outside the arc radius is marked. The GoTo leaves the segment loop
                ' after the first match, so each bar is listed once.
                If (radius > radsegs(0).Radius) Then
                  sortedgrillebars.Add(gb1)
                  GoTo skipit
                End If
              End If
            End If
          Next 'for each ds
        End If
skipit:
      Next ' for each grillebar in the arraylist
      ' Removal happens in a second pass, so sortedgrilles is never changed while it is being
      ' enumerated.
      For Each gb1 As GrilleBar In sortedgrillebars
        sortedgrilles.Remove(gb1)
      Next
      'end getting rid of ghost grillebars
      '========================================================================
      'now make grilleline holders
      HorizontalLine = 1
      FirstTurnAround = 1
      AdditionalRecBarsVOffsetOS = 0
      ' Both arrays restart with a single zero placeholder, which is why both counters start at 1.
      ReDim GrillVertPosArray(0)
      ReDim GrillHorizPosArray(0)
      'look at all members of sortedgrilles
      For Each gb1 As GrilleBar In sortedgrilles
        Select Case gb1.GrilleBarType
          Case GrilleBarTypes.Horizontal_bar
            ' Each horizontal bar contributes its start Y, which is its height.
            ReDim Preserve GrillVertPosArray(HorizontalLine)
            GrillVertPosArray(HorizontalLine) = gb1.DrawStartY
            HorizontalLine = HorizontalLine + 1
          Case GrilleBarTypes.Vertical_bar_silhouette_Left
            Select Case wt
              ' On these A-frame and oriel shapes, each vertical left of centre is stored together
              ' with its mirror about the window centre. Example: StartX 0, Width 40, bar at 12
              ' gives 12 and 28. Bars right of centre are skipped because the mirrors supply them.
              ' A bar within one bar thickness of the centre is added alone, and only if
              ' StartTouch is set.
              Case WindowTypes.AFrame_thin, WindowTypes.AFrame_30_long, WindowTypes.AFrame_30_short, WindowTypes.Oriel_60

                ' The array grows by two slots here, because the bar and its mirror are both
                ' written before the next ReDim.
                If gb1.DrawStartX < SourceGlass.DOStartX + (SourceGlass.DOWidth / 2) - Grilleapp.BarThickness / 2 Then
                  ReDim Preserve GrillHorizPosArray(FirstTurnAround + 1)
                  'put in the bar
                  GrillHorizPosArray(FirstTurnAround) = gb1.DrawStartX
                  FirstTurnAround = FirstTurnAround + 1
                  'now the copy
                  GrillHorizPosArray(FirstTurnAround) = Window.StartX + Window.Width - (gb1.DrawStartX - Window.StartX)
                  FirstTurnAround = FirstTurnAround + 1
                ElseIf Math.Abs(gb1.DrawStartX - (SourceGlass.DOStartX + (SourceGlass.DOWidth / 2))) <= Grilleapp.BarThickness Then
                  'if the thing touches the center
                  If gb1.StartTouch Then
                    'so it touched- put it in.
                    ReDim Preserve GrillHorizPosArray(FirstTurnAround)
                    'put in the bar
                    GrillHorizPosArray(FirstTurnAround) = gb1.DrawStartX
                    FirstTurnAround = FirstTurnAround + 1
                  End If
                End If

              ' Gable-cut and square-top arches record each vertical's start X as it stands, with
              ' no mirroring.
              Case WindowTypes.Arch_th_gable_cut, WindowTypes.Arch_th_square_square_top
                ReDim Preserve GrillHorizPosArray(FirstTurnAround)
                'put in the bar
                GrillHorizPosArray(FirstTurnAround) = gb1.DrawStartX
                FirstTurnAround = FirstTurnAround + 1

              Case WindowTypes.Arch_th_rt, WindowTypes.Arch_th_lt, WindowTypes.Recangular_to_arch_th_rt
                ' Arched shapes record verticals only when radius bars were asked for, and they
                ' use the end X rather than the start X.
                If (numradbars > 0) Then
                  ReDim Preserve GrillHorizPosArray(FirstTurnAround)
                  'put in the bar
                  GrillHorizPosArray(FirstTurnAround) = gb1.DrawEndX
                  FirstTurnAround = FirstTurnAround + 1
                End If

              ' Every other shape records the vertical's start X.
              Case Else
                ReDim Preserve GrillHorizPosArray(FirstTurnAround)
                'put in the bar
                GrillHorizPosArray(FirstTurnAround) = gb1.DrawStartX
                FirstTurnAround = FirstTurnAround + 1
            End Select
          Case GrilleBarTypes.Radius_Bar


            Select Case wt
              ' SwitchBarCalc becomes True when the bar has a radius segment whose centre differs
              ' from the bar's own centre by 1/32 or more in X or Y. A bar whose only arcs are
              ' concentric with it keeps False and takes the chord branch further down.
              Case WindowTypes.AFrame, WindowTypes.AFrame_30_long, WindowTypes.Arch_th_gable_cut, WindowTypes.Arch_th_square_square_top, WindowTypes.AFrame_30_short
                SwitchBarCalc = False
                For Each sS1 In gb1.GrilleBarSegments
                  If sS1.SegmentType = SegmentTypes.RadiusSegment Then
                    SwitchBarCalc = True
                    'the arch thing is in the very end-lets cut that out
                    If (Math.Abs(gb1.CenterX - CType(sS1, WeltaRia.RadiusSegment).CenterX) < 0.03125) And (Math.Abs(gb1.CenterY - CType(sS1, WeltaRia.RadiusSegment).CenterY) < 0.03125) Then
                      SwitchBarCalc = False
                    End If
                    If SwitchBarCalc Then
                      Exit For
                    End If
                  End If
                Next
                If SwitchBarCalc Then
                  ' Only bars centred within one bar thickness of the window's centre line are
                  ' used, and only until numradbars of them have been converted.
                  If Math.Abs(gb1.CenterX - Window.StartX - (Window.Width / 2)) <= Grilleapp.BarThickness Then
                    If AdditionalRecBarsVOffsetOS < numradbars Then

                      ' Without a lower rectangle pattern, the bar's two arcs facing past π/2 give
                      ' a pair of vertical positions halfway between them.
                      If SourceGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "No" Then

                        Dim SS2(1) As WeltaRia.RadiusSegment
                        'look for the segment that has relaionship to the Grillerestrictionpoint
                        For Each sS1 In gb1.GrilleBarSegments
                          If sS1.SegmentType = SegmentTypes.RadiusSegment Then
                            Dim DS1 As WeltaRia.RadiusSegment = sS1
                            ' The first matching arc fills SS2(0), and each later match overwrites
                            ' SS2(1), so SS2(1) ends as the last match. Both must be found before
                            ' anything is stored.
                            If (DS1.StartAngle > (Math.PI / 2)) And (DS1.StartAngle + DS1.EndAngle > (Math.PI / 2)) Then
                              'set the vertical distance
                              'the first time take the image- it's the local one 
                              If SS2(0) Is Nothing Then
                                SS2(0) = sS1
                              Else
                                SS2(1) = sS1
                              End If
                            End If
                          End If
                        Next
                        If (SS2(0) IsNot Nothing) And (SS2(1) IsNot Nothing) Then
                          ' idealradius is the mean of the two radii. Example: radii 10 and 9.25
                          ' give 10 - 0.375 = 9.625.
                          idealradius = SS2(0).Radius - (SS2(0).Radius - SS2(1).Radius) / 2

                          ReDim Preserve GrillHorizPosArray(FirstTurnAround + 1)

                          ' The left position is the arc centre minus idealradius. The next slot
                          ' is its mirror about the window centre, so the pair is symmetric.
                          GrillHorizPosArray(FirstTurnAround) = SS2(0).CenterX - idealradius
                          FirstTurnAround = FirstTurnAround + 1
                          GrillHorizPosArray(FirstTurnAround) = Window.StartX + Window.Width - (GrillHorizPosArray(FirstTurnAround - 1) - Window.StartX)
                          FirstTurnAround = FirstTurnAround + 1
                          AdditionalRecBarsVOffsetOS = AdditionalRecBarsVOffsetOS + 1
                        End If
                      End If
                      ' Only these four shapes also get a horizontal line at the top of the
                      ' circle. Plain AFrame shares the outer case but jumps past it.
                      Select Case wt
                        Case WindowTypes.AFrame_30_long, WindowTypes.Arch_th_gable_cut, WindowTypes.Arch_th_square_square_top, WindowTypes.AFrame_30_short


                        Case Else
                          GoTo skipAnother
                      End Select

                      ReDim Preserve GrillVertPosArray(HorizontalLine)
                      ' CenterY + Radius is the highest point of the bar's circle.
                      GrillVertPosArray(HorizontalLine) = gb1.CenterY + gb1.Radius
                      HorizontalLine = HorizontalLine + 1

                    End If
skipAnother:
                  End If ' if round bar center is within glass
                Else
                  ' For a bar that is concentric with its arcs, the centre must match the window
                  ' centre within 0.0001.
                  If Math.Abs(gb1.CenterX - Window.StartX - (Window.Width / 2)) < 0.0001 Then
                    If AdditionalRecBarsVOffsetOS < numradbars Then

                      If SourceGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "No" Then

                        ReDim Preserve GrillHorizPosArray(FirstTurnAround + 1)

                        ' The two X positions are where the bar's circle crosses the DO bottom,
                        ' Window.StartY + GlassBottom. Example: radius 10 and a vertical gap of 6
                        ' give centre ± 8. Math.Abs keeps the square root from receiving a
                        ' negative.
                        GrillHorizPosArray(FirstTurnAround) = Window.StartX + Window.Width / 2 - Math.Sqrt(Math.Abs((gb1.Radius) ^ 2 - (Window.StartY + GlassBottom - gb1.CenterY) ^ 2))
                        FirstTurnAround = FirstTurnAround + 1

                        GrillHorizPosArray(FirstTurnAround) = Window.StartX + Window.Width / 2 + Math.Sqrt(Math.Abs((gb1.Radius) ^ 2 - (Window.StartY + GlassBottom - gb1.CenterY) ^ 2))
                        FirstTurnAround = FirstTurnAround + 1

                        AdditionalRecBarsVOffsetOS = AdditionalRecBarsVOffsetOS + 1

                      ElseIf Window.WindowType = WindowTypes.Rectangle_sc_bottom AndAlso SourceGlass.Questions("Additional Rectangle Options") IsNot Nothing AndAlso SourceGlass.Questions("Additional Rectangle Options").Visible AndAlso InStr(SourceGlass.Questions("Additional Rectangle Options").CurrentStringValue, "Perim") > 0 Then
                        ' -1 means no horizontal bar was found, and the > 0 test then adds
                        ' nothing.
                        Dim HighestHorizontal As Single = -1
                        For Each gl1 As GrilleBar In sortedgrilles
                          If gl1.GrilleBarType = GrilleBarTypes.Horizontal_bar Then
                            If gl1.DrawStartY > HighestHorizontal Then
                              HighestHorizontal = gl1.DrawStartY
                            End If
                          End If
                        Next gl1
                        If HighestHorizontal > 0 Then
                          ReDim Preserve GrillHorizPosArray(FirstTurnAround + 1)
                          GrillHorizPosArray(FirstTurnAround) = Window.StartX + Window.Width / 2 - Math.Sqrt(Math.Abs((gb1.Radius) ^ 2 - (HighestHorizontal - gb1.CenterY) ^ 2))
                          FirstTurnAround += 1

                          GrillHorizPosArray(FirstTurnAround) = Window.StartX + Window.Width / 2 + Math.Sqrt(Math.Abs((gb1.Radius) ^ 2 - (HighestHorizontal - gb1.CenterY) ^ 2))
                          FirstTurnAround += 1

                          AdditionalRecBarsVOffsetOS += 1
                        End If


                      End If
                      ' As above, only the four listed shapes get the circle-top horizontal line.
                      Select Case wt
                        Case WindowTypes.AFrame_30_long, WindowTypes.Arch_th_gable_cut, WindowTypes.Arch_th_square_square_top, WindowTypes.AFrame_30_short


                        Case Else
                          GoTo skipAnother2
                      End Select

                      ReDim Preserve GrillVertPosArray(HorizontalLine)
                      GrillVertPosArray(HorizontalLine) = gb1.CenterY + gb1.Radius
                      HorizontalLine = HorizontalLine + 1
                    End If

skipAnother2:

                  End If ' end if

                End If
              ' On top-facing triangles and front-facing trapezoids, a radius bar yields only a
              ' horizontal line. That line is placed where its circle meets the DO's right edge
              ' for right-facing glass, or its left edge otherwise.
              Case WindowTypes.LeftTriangle_topfacing, WindowTypes.RightTriangle_topfacing, WindowTypes.Trapezoid_frontfacing
                ReDim Preserve GrillVertPosArray(HorizontalLine)
                If dir = FacingTypes.RightFacing Then
                  GrillVertPosArray(HorizontalLine) = gb1.CenterY + Math.Sqrt((gb1.Radius) ^ 2 - (gb1.CenterX - Window.StartX - GlassLeft - GlassRight) ^ 2)
                  HorizontalLine = HorizontalLine + 1
                Else
                  GrillVertPosArray(HorizontalLine) = gb1.CenterY + Math.Sqrt((gb1.Radius) ^ 2 - (Window.StartX + GlassLeft - gb1.CenterX) ^ 2)
                  HorizontalLine = HorizontalLine + 1
                End If
              Case WindowTypes.LeftTriangle_frontfacing, WindowTypes.RightTriangle_frontfacing, WindowTypes.Rectangle_sc_top

                ' Both arrays are grown to the current index first, so the stores below can write
                ' without another ReDim. This holds even for branches that increment nothing.
                ReDim Preserve GrillHorizPosArray(FirstTurnAround)
                ReDim Preserve GrillVertPosArray(HorizontalLine)
                SwitchBarCalc = False
                For Each sS1 In gb1.GrilleBarSegments
                  If sS1.SegmentType = SegmentTypes.RadiusSegment Then
                    SwitchBarCalc = True
                    'the arch thing is in the very end-lets cut that out
                    If (Math.Abs(gb1.CenterX - CType(sS1, WeltaRia.RadiusSegment).CenterX) < 0.03125) And (Math.Abs(gb1.CenterY - CType(sS1, WeltaRia.RadiusSegment).CenterY) < 0.03125) Then
                      SwitchBarCalc = False
                    End If
                    If SwitchBarCalc Then
                      Exit For
                    End If
                  End If
                Next

                If SwitchBarCalc Then
                  If SourceGlass.Questions.Item("Lower Rectangle Pattern").CurrentStringValue = "No" Then
                    Dim SS2(1) As WeltaRia.RadiusSegment
                    'look for the segment that has relaionship to the Grillerestrictionpoint
                    For Each sS1 In gb1.GrilleBarSegments
                      If sS1.SegmentType = SegmentTypes.RadiusSegment Then
                        Dim DS1 As WeltaRia.RadiusSegment = sS1
                        ' The arcs are chosen by facing: above 92 degrees for right-facing glass,
                        ' or below 88 degrees at both ends for left-facing glass. The 2-degree
                        ' margin keeps arcs that start straight up out of both selections.
                        If dir = FacingTypes.RightFacing And DS1.StartAngle > 92 * Math.PI / 180 And DS1.StartAngle + DS1.EndAngle > (Math.PI / 2) Then
                          'set the vertical distance
                          'the first time take the image- it's the local one 
                          If SS2(0) Is Nothing Then
                            SS2(0) = sS1
                          Else
                            SS2(1) = sS1
                          End If
                        ElseIf dir = FacingTypes.LeftFacing And DS1.StartAngle < 88 * Math.PI / 180 And DS1.StartAngle + DS1.EndAngle < 88 * Math.PI / 180 Then
                          If SS2(0) Is Nothing Then
                            SS2(0) = sS1
                          Else
                            SS2(1) = sS1
                          End If
                        End If
                      End If
                    Next

                    If (SS2(0) IsNot Nothing) And (SS2(1) IsNot Nothing) Then
                      ' The position lies on a circle of the mean radius where it meets the DO
                      ' bottom. It goes left of the arc centre for right-facing glass and right of
                      ' it for left-facing glass.
                      idealradius = SS2(0).Radius - (SS2(0).Radius - SS2(1).Radius) / 2
                      ReDim Preserve GrillHorizPosArray(FirstTurnAround)
                      If dir = FacingTypes.RightFacing Then
                        GrillHorizPosArray(FirstTurnAround) = SS2(0).CenterX - Math.Sqrt((idealradius) ^ 2 - (Window.StartY + GlassBottom - SS2(0).CenterY) ^ 2)
                      Else
                        GrillHorizPosArray(FirstTurnAround) = SS2(0).CenterX + Math.Sqrt((idealradius) ^ 2 - (Window.StartY + GlassBottom - SS2(0).CenterY) ^ 2)
                      End If
                      FirstTurnAround = FirstTurnAround + 1
                      AdditionalRecBarsVOffsetOS = AdditionalRecBarsVOffsetOS + 1
                    End If
                  End If
                Else
                  ' A concentric bar uses its own radius at the DO bottom and takes one slot, on
                  ' the same side rule as above.
                  If dir = FacingTypes.RightFacing Then
                    GrillHorizPosArray(FirstTurnAround) = (gb1.CenterX) - Math.Sqrt((gb1.Radius) ^ 2 - (Window.StartY - gb1.CenterY + GlassBottom) ^ 2)
                  Else
                    GrillHorizPosArray(FirstTurnAround) = gb1.CenterX + Math.Sqrt((gb1.Radius) ^ 2 - (Window.StartY - gb1.CenterY + GlassBottom) ^ 2)
                  End If
                  FirstTurnAround = FirstTurnAround + 1
                End If


                ' Every bar on these shapes also gets a horizontal line where its circle meets the
                ' DO's far vertical edge, computed the same way as for the top-facing shapes.
                If dir = FacingTypes.RightFacing Then

                  GrillVertPosArray(HorizontalLine) = gb1.CenterY + Math.Sqrt((gb1.Radius) ^ 2 - (gb1.CenterX - Window.StartX - GlassLeft - GlassRight) ^ 2)
                Else
                  GrillVertPosArray(HorizontalLine) = gb1.CenterY + Math.Sqrt((gb1.Radius) ^ 2 - (Window.StartX + GlassLeft - gb1.CenterX) ^ 2)
                End If
                HorizontalLine = HorizontalLine + 1


              Case WindowTypes.Arch_th_rt, WindowTypes.Arch_th_lt, _
                WindowTypes.Recangular_to_arch_th_rt
                ' On arched shapes, only a radius bar centred within 1/32 of the window centre in
                ' both X and Y is used.
                If (Math.Abs((Window.StartX + Window.Width / 2) - gb1.CenterX) < 1 / 32) And (Math.Abs((Window.StartY + Window.Height / 2) - gb1.CenterY) < 1 / 32) Then
                  SwitchBarCalc = False
                  If Not IsNothing(SourceGlass.Questions.Item("Radius Bar Type")) Then
                    ' Elliptical bars are measured from their own arcs. Any other bar type is
                    ' treated as a circle of the bar's radius.
                    If SourceGlass.Questions.Item("Radius Bar Type").CurrentStringValue = "Elliptical" Then
                      SwitchBarCalc = True
                    End If
                  End If
                  If SwitchBarCalc Then
                    Dim SS2 As WeltaRia.RadiusSegment = Nothing
                    Dim SS3 As WeltaRia.RadiusSegment = Nothing
                    For Each BS1 As WeltaRia.ISegment In gb1.GrilleBarSegments
                      If BS1.SegmentType = SegmentTypes.RadiusSegment Then
                        'we need the right side of this bar
                        Dim DS2 As WeltaRia.RadiusSegment = BS1
                        ' SS2 is an arc lying wholly between π/2 and 3π/2, the left side. SS3
                        ' starts between 0 and π and ends between π/2 and π. If several arcs
                        ' match, the last one wins.
                        If DS2.StartAngle > (Math.PI / 2) And _
                          DS2.StartAngle < (Math.PI * 3 / 2) And _
                          (DS2.StartAngle + DS2.EndAngle) > Math.PI / 2 And _
                          (DS2.StartAngle + DS2.EndAngle) < (Math.PI * 3 / 2) Then
                          SS2 = BS1
                        ElseIf DS2.StartAngle > 0 And _
                          DS2.StartAngle < Math.PI And _
                          (DS2.StartAngle + DS2.EndAngle) > Math.PI / 2 And _
                          (DS2.StartAngle + DS2.EndAngle) < Math.PI Then
                          'this is the bottom bar
                          SS3 = BS1
                        End If
                      End If
                    Next
                    If SS2 IsNot Nothing Then
                      'we now know all the distaces
                      idealradius = SS2.Radius + Grilleapp.BarThickness / 2
                      ReDim Preserve GrillHorizPosArray(FirstTurnAround + 1)
                      GrillHorizPosArray(FirstTurnAround) = SS2.CenterX - idealradius
                      GrillHorizPosArray(FirstTurnAround + 1) = Window.StartX + Window.Width - (GrillHorizPosArray(FirstTurnAround) - Window.StartX)
                      FirstTurnAround = FirstTurnAround + 2
                      AdditionalRecBarsVOffsetOS = AdditionalRecBarsVOffsetOS + 1
                    End If
                    If SS3 IsNot Nothing Then
                      'we now know all the distaces
                      idealradius = SS3.Radius - Grilleapp.BarThickness / 2
                      ReDim Preserve GrillVertPosArray(HorizontalLine + 1)
                      GrillVertPosArray(HorizontalLine) = SS3.CenterY + idealradius
                      GrillVertPosArray(HorizontalLine + 1) = Window.StartY + Window.Height - (GrillVertPosArray(HorizontalLine) - Window.StartY)
                      HorizontalLine = HorizontalLine + 2
                    End If
                  Else
                    ' A circular bar gives the two points where it crosses the horizontal through
                    ' its centre, window centre ± radius.
                    ReDim Preserve GrillHorizPosArray(FirstTurnAround + 1)
                    GrillHorizPosArray(FirstTurnAround) = Window.StartX + (Window.Width / 2) - gb1.Radius
                    FirstTurnAround = FirstTurnAround + 1
                    GrillHorizPosArray(FirstTurnAround) = Window.StartX + (Window.Width / 2) + gb1.Radius
                    FirstTurnAround = FirstTurnAround + 1
                  End If
                End If


              Case Else
            End Select '  radius bar
        End Select ' case grillebartype
      Next ' for each grillbar
      'the spoke needs to go in the center here
      Select Case SourceGlass.Questions("Hub Type").CurrentStringValue
        Case "Closed Hub", "Solid Hub"
          Select Case wt
            Case WindowTypes.AFrame, WindowTypes.AFrame_thin, WindowTypes.AFrame_30_long, WindowTypes.Arch_th_gable_cut, _
                WindowTypes.Arch_th_square_square_top, WindowTypes.AFrame_30_short, WindowTypes.Oriel_30_45, WindowTypes.Oriel_60

              ' On these shapes the centre spoke is added only for an even spoke count. Example: 6
              ' Mod 2 = 0 adds it, while 5 leaves it to the bars already found.
              If (SourceGlass.Questions.Item("Number of Spokes").CurrentFloatValue Mod 2) = 0 Then
                Dim if_even_contains_center As Boolean = False
                For c = 0 To UBound(GrillHorizPosArray)
                  If Math.Abs(GrillHorizPosArray(c) - SourceGlass.StartX - (SourceGlass.Width / 2)) <= Grilleapp.BarThickness / 2 Then
                    if_even_contains_center = True
                    Exit For
                  End If

                Next c
                If Not if_even_contains_center Then
                  ReDim Preserve GrillHorizPosArray(FirstTurnAround)
                  GrillHorizPosArray(FirstTurnAround) = SourceGlass.StartX + (SourceGlass.Width / 2)
                  FirstTurnAround = FirstTurnAround + 1
                End If
              End If

            ' Arched shapes add the centre position whatever the spoke count.
            Case WindowTypes.Arch_th_rt, WindowTypes.Arch_th_lt, WindowTypes.Recangular_to_arch_th_rt
              Dim even_contains_center As Boolean = False
              For c = 0 To UBound(GrillHorizPosArray)
                If Math.Abs(GrillHorizPosArray(c) - SourceGlass.StartX - (SourceGlass.Width / 2)) <= Grilleapp.BarThickness / 2 Then
                  even_contains_center = True
                  Exit For
                End If

              Next c
              If Not even_contains_center Then
                ReDim Preserve GrillHorizPosArray(FirstTurnAround)
                GrillHorizPosArray(FirstTurnAround) = SourceGlass.StartX + (SourceGlass.Width / 2)
                FirstTurnAround = FirstTurnAround + 1
              End If
          End Select
      End Select

      ' Positions closer than 0.001 are merged, then sorted ascending. The output therefore runs
      ' left to right and from low Y to high Y, with the zero placeholder expected first.
      GrillePatternHelperFunctions.RemoveDuplicates(GrillVertPosArray, 0.001F)
      GrillePatternHelperFunctions.RemoveDuplicates(GrillHorizPosArray, 0.001F)

      Array.Sort(GrillVertPosArray)
      Array.Sort(GrillHorizPosArray)

      Select Case CustomStyle
        Case "CL Coordinates from OS Unit"
          ' Each vertical bar's X becomes an offset from the window's left edge, numbered left to
          ' right from 1.
          For i = 1 To UBound(GrillHorizPosArray)
            SourceGlass.Questions("Vertical Specify " & i).SetCurrentFloatValueAndAnsweredBy((GrillHorizPosArray(i) - Window.StartX), AnsweredBy.PatternSolver)
          Next
        Case "CL Coordinates from OS Glass (Baseline)"
          For i = 1 To UBound(GrillHorizPosArray)
            SourceGlass.Questions("Vertical Specify " & i).SetCurrentFloatValueAndAnsweredBy((GrillHorizPosArray(i) - (SourceGlass.StartX)), AnsweredBy.PatternSolver)
          Next
        Case "CL Coordinates from OS Glass (Continuous)"
          ' The continuous styles write N bars as N + 1 spans that add up to the full width.
          ' Example: glass from 0 to 30 with bars at 10 and 20 gives 10, 10, 10. With no bars, the
          ' single span is the whole width.
          If UBound(GrillHorizPosArray) = 0 Then
            SourceGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy(SourceGlass.Width, AnsweredBy.PatternSolver)
          Else
            For i = 1 To UBound(GrillHorizPosArray)
              ' Enter the mull to mull distances into the questions mull print location
              HorizontalLine = i
              If i = 1 Then
                SourceGlass.Questions("Vertical Specify " & HorizontalLine).SetCurrentFloatValueAndAnsweredBy((GrillHorizPosArray(i) - (SourceGlass.StartX)), AnsweredBy.PatternSolver)
              Else
                SourceGlass.Questions("Vertical Specify " & HorizontalLine).SetCurrentFloatValueAndAnsweredBy((GrillHorizPosArray(i) - totalpos1), AnsweredBy.PatternSolver)
              End If
              If i = UBound(GrillHorizPosArray) Then
                SourceGlass.Questions("Vertical Specify " & HorizontalLine + 1).SetCurrentFloatValueAndAnsweredBy((SourceGlass.StartX + SourceGlass.Width - GrillHorizPosArray(i)), AnsweredBy.PatternSolver)
              End If
              ' totalpos1 carries the previous bar's X, so each later span is the distance between
              ' neighbouring centre lines.
              totalpos1 = GrillHorizPosArray(i)
            Next
          End If
        Case "CL Coordinates from OS Unit (Continuous)"
          If UBound(GrillHorizPosArray) = 0 Then
            SourceGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy(Window.Width, AnsweredBy.PatternSolver)
          Else
            For i = 1 To UBound(GrillHorizPosArray)
              ' Enter the mull to mull distances into the questions mull print location
              HorizontalLine = i
              If i = 1 Then
                SourceGlass.Questions("Vertical Specify " & HorizontalLine).SetCurrentFloatValueAndAnsweredBy((GrillHorizPosArray(i) - (Window.StartX)), AnsweredBy.PatternSolver)
              Else
                SourceGlass.Questions("Vertical Specify " & HorizontalLine).SetCurrentFloatValueAndAnsweredBy((GrillHorizPosArray(i) - totalpos1), AnsweredBy.PatternSolver)
              End If
              If i = UBound(GrillHorizPosArray) Then
                SourceGlass.Questions("Vertical Specify " & HorizontalLine + 1).SetCurrentFloatValueAndAnsweredBy((Window.StartX + Window.Width - GrillHorizPosArray(i)), AnsweredBy.PatternSolver)
              End If
              totalpos1 = GrillHorizPosArray(i)
            Next
          End If

        ' Daylight-opening spans are clear glass between bar edges: half a bar is taken off the
        ' end spans and a full bar off inner spans. Example: DO 0 to 30, bar width 1, bars at 10
        ' and 20 gives 9.5, 9, 9.5.
        Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
          If UBound(GrillHorizPosArray) = 0 Then
            SourceGlass.Questions("Vertical Specify 1").SetCurrentFloatValueAndAnsweredBy(GlassRight, AnsweredBy.PatternSolver)
          Else
            For i = 1 To UBound(GrillHorizPosArray)
              ' Enter the mull to mull distances into the questions mull print location
              HorizontalLine = i
              If i = 1 Then
                SourceGlass.Questions("Vertical Specify " & HorizontalLine).SetCurrentFloatValueAndAnsweredBy((GrillHorizPosArray(i) - (Window.StartX + GlassLeft)) - Grilleapp.BarThickness / 2, AnsweredBy.PatternSolver)
              Else
                SourceGlass.Questions("Vertical Specify " & HorizontalLine).SetCurrentFloatValueAndAnsweredBy((GrillHorizPosArray(i) - totalpos1 - Grilleapp.BarThickness), AnsweredBy.PatternSolver)
              End If
              If i = UBound(GrillHorizPosArray) Then
                SourceGlass.Questions("Vertical Specify " & HorizontalLine + 1).SetCurrentFloatValueAndAnsweredBy(((Window.StartX + GlassLeft + GlassRight) - GrillHorizPosArray(i) - Grilleapp.BarThickness / 2), AnsweredBy.PatternSolver)
              End If
              totalpos1 = GrillHorizPosArray(i)
            Next
          End If
        ' Hub widths pair bars from the outside in. The outermost pair goes to the highest
        ' question number and the innermost to question 1, and with an odd count the middle bar is
        ' left unpaired. Example: 5, 10, 20, 25 gives question 2 = 20 and question 1 = 10. Outside
        ' to Outside adds one bar width, so the value spans outer edges.
        Case "Hub(s) Width", "Outside to Outside"
          RoundOff = 0
          If CustomStyle = "Outside to Outside" Then
            RoundOff = Grilleapp.BarThickness
          End If
          If UBound(GrillHorizPosArray) >= 1 Then
            ' An even count halves exactly, and an odd count drops the middle bar before halving,
            ' so c is the number of pairs.
            If (UBound(GrillHorizPosArray) / 2) = CInt(UBound(GrillHorizPosArray) / 2) Then
              c = CInt(UBound(GrillHorizPosArray) / 2)
            Else
              c = CInt((UBound(GrillHorizPosArray) - 1) / 2)
            End If

            ' Enter the mull to mull distances into the questions mull print location
            For HorizontalLine = 1 To c
              SourceGlass.Questions("Vertical Specify " & c - (HorizontalLine - 1)).SetCurrentFloatValueAndAnsweredBy((GrillHorizPosArray(UBound(GrillHorizPosArray) - (HorizontalLine - 1))) - GrillHorizPosArray(HorizontalLine) + RoundOff, AnsweredBy.PatternSolver)
            Next
          End If 'end of if

      End Select

      ' A tolerance of zero or less defaults to 1/32.
      If (jt.RoundBarLocationsTolerance) <= 0 Then jt.RoundBarLocationsTolerance = 0.03125
      totalholder = 0
      ' Rounding from the glass is cancelled as soon as any "Vertical Changed" answer contains
      ' "True". The scan stops at the first missing question, and the change to jt is not undone
      ' later.
      If jt.RoundBarXLocationsfromGlass Then
        LoopIndex = 1
        While Not SourceGlass.Questions.Item("Vertical Changed " & LoopIndex) Is Nothing
          If InStr(SourceGlass.Questions.Item("Vertical Changed " & LoopIndex).CurrentStringValue, "True") > 0 Then
            jt.RoundBarXLocationsfromGlass = False
            Exit While
          End If
          LoopIndex = LoopIndex + 1
        End While
      End If
      If jt.RoundBarXLocationsfromGlass = False Then
        LoopIndex = 1
        ' A first pass finds the highest visible specify index. The continuous rule below uses it
        ' to leave the last span alone.
        While Not SourceGlass.Questions.Item("Vertical Specify " & LoopIndex) Is Nothing
          If SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).Visible Then
            LastBarCoord = LoopIndex
          End If
          LoopIndex = LoopIndex + 1
        End While
        LoopIndex = 1
        While Not SourceGlass.Questions.Item("Vertical Specify " & LoopIndex) Is Nothing
          If Not SourceGlass.Questions.Item("Vertical Specify " & LoopIndex) Is Nothing Then

            If SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).Visible Then
              ' Only a tolerance that CInt turns into a positive whole number takes this branch,
              ' which treats it as a count of decimal places. The default 1/32 becomes 0 and falls
              ' through to the rounding modes.
              If CInt(jt.RoundBarLocationsTolerance) > 0 Then
                ' The value is rounded to one extra place, then its text is cut to the tolerance's
                ' places. Example: tolerance 2, 12.3456 becomes "12.346" and then 12.34. Values
                ' whose text has no "." are left unchanged.
                If InStr(SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).CurrentFloatValue, ".") > 0 Then
                  datestring = CDbl(SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).CurrentFloatValue)
                  datestring = Math.Round(CSng(datestring), CInt(jt.RoundBarLocationsTolerance) + 1)
                  If InStr(datestring, ".") > 0 Then
                    SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).SetCurrentFloatValueAndAnsweredBy(CSng(Mid(datestring, 1, InStr(datestring, ".") + CInt(jt.RoundBarLocationsTolerance))), AnsweredBy.PatternSolver)
                  Else
                    SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).SetCurrentFloatValueAndAnsweredBy(Convert.ToSingle(datestring), AnsweredBy.PatternSolver)
                  End If
                End If
                totalholder = totalholder + SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).CurrentFloatValue
              ElseIf jt.CustomSpecifyRounding = BasePatternLibrary.RoundEnum.Nearest Then
                ' Nearest rounding passes every visible value to RoundNearest with the tolerance.
                ' The running total is collected for the remainder step.
                SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).SetCurrentFloatValueAndAnsweredBy(PatternLibrary.RoundNearest(SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).CurrentFloatValue, jt.RoundBarLocationsTolerance), AnsweredBy.PatternSolver)
                totalholder = totalholder + SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).CurrentFloatValue
              ElseIf jt.CustomSpecifyRounding = BasePatternLibrary.RoundEnum.LastNumberChanged Then
                ' With LastNumberChanged, only values the user has not changed are rounded. For
                ' continuous styles the first and last spans are also skipped, so they stay free
                ' to absorb the remainder.
                If UCase(SourceGlass.Questions.Item("Vertical Changed " & LoopIndex).CurrentStringValue) = UCase("False") Then
                  If Not (InStr(SourceGlass.Questions.Item("Custom Specify Type").CurrentStringValue, "Continuous") > 0 And (LoopIndex = 1 Or LoopIndex = LastBarCoord)) Then
                    SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).SetCurrentFloatValueAndAnsweredBy(PatternLibrary.RoundNearest(SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).CurrentFloatValue, jt.RoundBarLocationsTolerance), AnsweredBy.PatternSolver)
                  End If
                End If
                totalholder = totalholder + SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).CurrentFloatValue
              End If
            End If
          End If
          LoopIndex = LoopIndex + 1
        End While
      End If
      ' The remainder step runs only when the tolerance truncates to zero, for a continuous style,
      ' and after something was summed. It sets the remainder to the full width minus the rounded
      ' total, so the spans add up again.
      If CInt(jt.RoundBarLocationsTolerance) = 0 Then
        Select Case CustomStyle
          Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
            If totalholder > 0 Then
              Select Case CustomStyle
                Case "CL Coordinates from OS Glass (Continuous)"
                  totalholder = SourceGlass.Width - totalholder
                Case "CL Coordinates from OS Unit (Continuous)"
                  totalholder = Window.Width - totalholder
              End Select
              ' The last visible span is found by counting down from 20. Questions numbered above
              ' 20 are never examined.
              LoopIndex = 20
              While Not SourceGlass.Questions.Item("Vertical Specify " & LoopIndex) Is Nothing
                If SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).Visible Then
                  Exit While
                End If
                LoopIndex = LoopIndex - 1
              End While
              ' If both end spans were user-changed, and rounding is not Nearest, the remainder is
              ' spread equally over every unchanged span from 1 to the last visible one.
              If InStr(SourceGlass.Questions.Item("Vertical Changed 1").CurrentStringValue, "True") > 0 And InStr(SourceGlass.Questions.Item("Vertical Changed " & LoopIndex).CurrentStringValue, "True") > 0 And jt.CustomSpecifyRounding <> BasePatternLibrary.RoundEnum.Nearest Then
                Temp = 0
                For c = 1 To LoopIndex
                  If InStr(SourceGlass.Questions.Item("Vertical Changed " & c).CurrentStringValue, "True") = 0 Then
                    Temp = Temp + 1
                  End If
                Next
                If Temp > 0 Then
                  totalholder = totalholder / Temp
                  For c = 1 To LoopIndex
                    If InStr(SourceGlass.Questions.Item("Vertical Changed " & c).CurrentStringValue, "True") = 0 Then
                      SourceGlass.Questions.Item("Vertical Specify " & c).CurrentFloatValue = SourceGlass.Questions.Item("Vertical Specify " & c).CurrentFloatValue + totalholder
                    End If
                  Next
                End If
              ElseIf (InStr(SourceGlass.Questions.Item("Vertical Changed 1").CurrentStringValue, "True") > 0 Or InStr(SourceGlass.Questions.Item("Vertical Changed " & LoopIndex).CurrentStringValue, "True") > 0) And jt.CustomSpecifyRounding <> BasePatternLibrary.RoundEnum.Nearest Then
                ' If only one end was changed, the other end takes the whole remainder.
                If InStr(SourceGlass.Questions.Item("Vertical Changed 1").CurrentStringValue, "True") > 0 Then
                  SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).CurrentFloatValue = SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).CurrentFloatValue + totalholder
                Else
                  SourceGlass.Questions.Item("Vertical Specify 1").CurrentFloatValue = SourceGlass.Questions.Item("Vertical Specify 1").CurrentFloatValue + totalholder
                End If
              Else
                ' Otherwise each end takes half. Example: spans 10.03, 10, 10 on a width of 30
                ' leave -0.03, so the first and last each drop 0.015.
                SourceGlass.Questions.Item("Vertical Specify 1").CurrentFloatValue = SourceGlass.Questions.Item("Vertical Specify 1").CurrentFloatValue + totalholder / 2
                SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).CurrentFloatValue = SourceGlass.Questions.Item("Vertical Specify " & LoopIndex).CurrentFloatValue + totalholder / 2
              End If
            End If
        End Select
      End If
      ' A visible lower-rectangle specify type replaces the hub styles for the horizontal output
      ' only. The vertical output above has already used the original style.
      If Not IsNothing(SourceGlass.Questions.Item("Lower Rectangle Specify Type")) Then
        If SourceGlass.Questions.Item("Lower Rectangle Specify Type").Visible And (CustomStyle = "Hub(s) Width" Or CustomStyle = "Outside to Outside") Then
          CustomStyle = SourceGlass.Questions.Item("Lower Rectangle Specify Type").CurrentAnswer.StringValue
        End If
      End If
      Select Case CustomStyle
        Case "CL Coordinates from OS Unit"
          For VerticalLine = 1 To UBound(GrillVertPosArray)
            ' "Bottom to Top" numbers heights upward from the window's bottom edge. Any other
            ' direction numbers from the top, measuring down from StartY + Height. Example: with 3
            ' lines, the lowest becomes question 3.
            If InStr(specifydir, "Bottom to Top") > 0 Then
              SourceGlass.Questions("Horizontal Specify " & VerticalLine).SetCurrentFloatValueAndAnsweredBy((GrillVertPosArray(VerticalLine) - Window.StartY), AnsweredBy.PatternSolver)
            Else
              LastBarCoord = (UBound(GrillVertPosArray) + 1 - VerticalLine)
              SourceGlass.Questions("Horizontal Specify " & LastBarCoord).SetCurrentFloatValueAndAnsweredBy((Window.StartY + Window.Height - GrillVertPosArray(VerticalLine)), AnsweredBy.PatternSolver)
            End If
          Next
        Case "CL Coordinates from OS Glass (Baseline)"
          For VerticalLine = 1 To UBound(GrillVertPosArray)
            If InStr(specifydir, "Bottom to Top") > 0 Then
              SourceGlass.Questions("Horizontal Specify " & VerticalLine).SetCurrentFloatValueAndAnsweredBy((GrillVertPosArray(VerticalLine) - SourceGlass.StartY), AnsweredBy.PatternSolver)
            Else
              LastBarCoord = (UBound(GrillVertPosArray) + 1 - VerticalLine)
              SourceGlass.Questions("Horizontal Specify " & LastBarCoord).SetCurrentFloatValueAndAnsweredBy((SourceGlass.StartY + SourceGlass.Height - GrillVertPosArray(VerticalLine)), AnsweredBy.PatternSolver)
            End If
          Next
        Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
          Select Case CustomStyle
            Case "CL Coordinates from OS Glass (Continuous)"
              ' GlassLeft and GlassTop are reused here to hold the reference origin. From this
              ' point they no longer hold the DO values.
              glassleft = SourceGlass.StartX
              glasstop = SourceGlass.StartY
              glasswidth = SourceGlass.Width
              glassheight = SourceGlass.Height
            Case "CL Coordinates from OS Unit (Continuous)"
              glassleft = Window.StartX
              glasstop = Window.StartY
              glasswidth = Window.Width
              glassheight = Window.Height
          End Select
          ' With no horizontal bars, the single span is the full height.
          If UBound(GrillVertPosArray) = 0 Then
            SourceGlass.Questions("Horizontal Specify 1").SetCurrentFloatValueAndAnsweredBy(glassheight, AnsweredBy.PatternSolver)
          Else
            For VerticalLine = 1 To UBound(GrillVertPosArray)
              ' Enter the mull to mull distances into the questions mull print location
              If InStr(specifydir, "Bottom to Top") > 0 Then
                LastBarCoord = VerticalLine
              Else
                ' Top-down numbering puts the spans at indexes n + 1 down to 2, and the final top
                ' span at index 1. Example: 2 lines give 3, 2 and then 1. Bottom-up numbering
                ' gives 1 to n, then n + 1.
                LastBarCoord = UBound(GrillVertPosArray) + 2 - VerticalLine
              End If
              If VerticalLine = 1 Then
                SourceGlass.Questions("Horizontal Specify " & LastBarCoord).SetCurrentFloatValueAndAnsweredBy((GrillVertPosArray(VerticalLine) - glasstop), AnsweredBy.PatternSolver)
              Else
                SourceGlass.Questions("Horizontal Specify " & LastBarCoord).SetCurrentFloatValueAndAnsweredBy((GrillVertPosArray(VerticalLine) - totalpos), AnsweredBy.PatternSolver)
              End If
              If VerticalLine = UBound(GrillVertPosArray) Then
                If InStr(specifydir, "Bottom to Top") > 0 Then
                  SourceGlass.Questions("Horizontal Specify " & LastBarCoord + 1).SetCurrentFloatValueAndAnsweredBy((glasstop + glassheight - GrillVertPosArray(VerticalLine)), AnsweredBy.PatternSolver)
                Else
                  SourceGlass.Questions("Horizontal Specify " & LastBarCoord - 1).SetCurrentFloatValueAndAnsweredBy((glasstop + glassheight - GrillVertPosArray(VerticalLine)), AnsweredBy.PatternSolver)
                End If
              End If
              totalpos = GrillVertPosArray(VerticalLine)

            Next
          End If
        ' The horizontal DO spans use the same edge subtraction as the vertical ones, measured
        ' from the DO bottom, Window.StartY + GlassBottom, up to the DO top. Unlike the continuous
        ' styles, there is no single-span case when no bars exist.
        Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
          For VerticalLine = 1 To UBound(GrillVertPosArray)
            ' Enter the mull to mull distances into the questions mull print location
            If InStr(specifydir, "Bottom to Top") > 0 Then
              LastBarCoord = VerticalLine
            Else
              LastBarCoord = UBound(GrillVertPosArray) + 2 - VerticalLine
            End If
            If VerticalLine = 1 Then
              SourceGlass.Questions("Horizontal Specify " & LastBarCoord).SetCurrentFloatValueAndAnsweredBy((GrillVertPosArray(VerticalLine) - (Window.StartY + GlassBottom)) - (Grilleapp.BarThickness / 2), AnsweredBy.PatternSolver)
            Else
              SourceGlass.Questions("Horizontal Specify " & LastBarCoord).SetCurrentFloatValueAndAnsweredBy((GrillVertPosArray(VerticalLine) - totalpos - Grilleapp.BarThickness), AnsweredBy.PatternSolver)
            End If
            If VerticalLine = UBound(GrillVertPosArray) Then
              If InStr(specifydir, "Bottom to Top") > 0 Then
                SourceGlass.Questions("Horizontal Specify " & LastBarCoord + 1).SetCurrentFloatValueAndAnsweredBy(((Window.StartY + GlassBottom + GlassTop) - GrillVertPosArray(VerticalLine) - Grilleapp.BarThickness / 2), AnsweredBy.PatternSolver)
              Else
                SourceGlass.Questions("Horizontal Specify " & LastBarCoord - 1).SetCurrentFloatValueAndAnsweredBy(((Window.StartY + GlassBottom + GlassTop) - GrillVertPosArray(VerticalLine) - Grilleapp.BarThickness / 2), AnsweredBy.PatternSolver)
              End If
            End If
            totalpos = GrillVertPosArray(VerticalLine)
          Next
        Case "Hub(s) Width", "Outside to Outside"


          RoundOff = 0
          If CustomStyle = "Outside to Outside" Then
            RoundOff = Grilleapp.BarThickness
          End If
          If UBound(GrillVertPosArray) >= 1 Then
            ' Integer division gives the number of pairs directly, with any middle line left
            ' unpaired.
            c = UBound(GrillVertPosArray) \ 2
            ' Enter the mull to mull distances into the questions mull print location
            For VerticalLine = 1 To c
              SourceGlass.Questions("Horizontal Specify " & c - (VerticalLine - 1)).SetCurrentFloatValueAndAnsweredBy((GrillVertPosArray(UBound(GrillVertPosArray) - (VerticalLine - 1))) - GrillVertPosArray(VerticalLine) + RoundOff, AnsweredBy.PatternSolver)
            Next
          End If 'end of if

      End Select


      ' Horizontal changes are detected by an exact "True" answer, whereas the vertical pass only
      ' looks for "True" within the text.
      If jt.RoundBarYLocationsfromGlass Then
        LoopIndex = 1
        While Not SourceGlass.Questions.Item("Horizontal Changed " & LoopIndex) Is Nothing
          If SourceGlass.Questions.Item("Horizontal Changed " & LoopIndex).CurrentStringValue = "True" Then
            jt.RoundBarYLocationsfromGlass = False
            Exit While
          End If
          LoopIndex = LoopIndex + 1
        End While
      End If
      ' The total is reset here because the vertical pass left its own sum in totalholder.
      totalholder = 0
      If jt.RoundBarYLocationsfromGlass = False Then
        LoopIndex = 1
        While Not SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex) Is Nothing
          If SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).Visible Then
            LastBarCoord = LoopIndex
          End If
          LoopIndex = LoopIndex + 1
        End While
        LoopIndex = 1
        While Not SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex) Is Nothing

          If Not SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex) Is Nothing Then
            If SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).Visible Then
              If CInt(jt.RoundBarLocationsTolerance) > 0 Then
                If InStr(SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).CurrentFloatValue, ".") > 0 Then
                  datestring = CDbl(SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).CurrentFloatValue)
                  datestring = Math.Round(CSng(datestring), CInt(jt.RoundBarLocationsTolerance) + 1)
                  If InStr(datestring, ".") > 0 Then
                    SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).SetCurrentFloatValueAndAnsweredBy(CSng(Mid(datestring, 1, InStr(datestring, ".") + CInt(jt.RoundBarLocationsTolerance))), AnsweredBy.PatternSolver)
                  Else
                    SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).SetCurrentFloatValueAndAnsweredBy(Convert.ToSingle(datestring), AnsweredBy.PatternSolver)
                  End If
                End If
                totalholder = totalholder + SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).CurrentFloatValue
              ElseIf jt.CustomSpecifyRounding = BasePatternLibrary.RoundEnum.Nearest Then
                SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).SetCurrentFloatValueAndAnsweredBy(PatternLibrary.RoundNearest(SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).CurrentFloatValue, jt.RoundBarLocationsTolerance), AnsweredBy.PatternSolver)
                totalholder = totalholder + SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).CurrentFloatValue
              ElseIf jt.CustomSpecifyRounding = BasePatternLibrary.RoundEnum.LastNumberChanged Then
                If UCase(SourceGlass.Questions.Item("Horizontal Changed " & LoopIndex).CurrentStringValue) = UCase("False") Then
                  If Not (InStr(SourceGlass.Questions.Item("Custom Specify Type").CurrentStringValue, "Continuous") > 0 And (LoopIndex = 1 Or LoopIndex = LastBarCoord)) Then
                    SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).SetCurrentFloatValueAndAnsweredBy(PatternLibrary.RoundNearest(SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).CurrentFloatValue, jt.RoundBarLocationsTolerance), AnsweredBy.PatternSolver)
                  End If
                End If
                totalholder = totalholder + SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).CurrentFloatValue
              End If
            End If
          End If
          LoopIndex = LoopIndex + 1
        End While
      End If
      ' The same remainder rule as for the verticals, using the glass or window height and again
      ' scanning down from index 20.
      If CInt(jt.RoundBarLocationsTolerance) = 0 Then
        Select Case CustomStyle
          Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
            If totalholder > 0 Then
              Select Case CustomStyle
                Case "CL Coordinates from OS Glass (Continuous)"
                  gl = SourceGlass.Height
                Case "CL Coordinates from OS Unit (Continuous)"
                  gl = Window.Height
              End Select

              totalholder = gl - totalholder
              LoopIndex = 20
              While Not SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex) Is Nothing
                If SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).Visible Then
                  Exit While
                End If
                LoopIndex = LoopIndex - 1
              End While
              ' The three-way split matches the vertical one: spread the remainder over unchanged
              ' spans, or give it to the unchanged end, or halve it between the two ends.
              If SourceGlass.Questions.Item("Horizontal Changed 1").CurrentStringValue = "True" And _
                      SourceGlass.Questions.Item("Horizontal Changed " & LoopIndex).CurrentStringValue = "True" And _
                      jt.CustomSpecifyRounding <> BasePatternLibrary.RoundEnum.Nearest Then

                Temp = 0
                For c = 1 To LoopIndex
                  If SourceGlass.Questions.Item("Horizontal Changed " & c).CurrentStringValue <> "True" Then
                    Temp = Temp + 1
                  End If
                Next
                If Temp > 0 Then
                  totalholder = totalholder / Temp
                  For c = 1 To LoopIndex
                    If SourceGlass.Questions.Item("Horizontal Changed " & c).CurrentStringValue <> "True" Then
                      SourceGlass.Questions.Item("Horizontal Specify " & c).CurrentFloatValue = SourceGlass.Questions.Item("Horizontal Specify " & c).CurrentFloatValue + totalholder
                    End If
                  Next
                End If
              ElseIf (SourceGlass.Questions.Item("Horizontal Changed 1").CurrentStringValue = "True" Or SourceGlass.Questions.Item("Horizontal Changed " & LoopIndex).CurrentStringValue = "True") And _
                jt.CustomSpecifyRounding <> BasePatternLibrary.RoundEnum.Nearest Then

                If SourceGlass.Questions.Item("Horizontal Changed 1").CurrentStringValue = "True" Then
                  SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).CurrentFloatValue = SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).CurrentFloatValue + totalholder
                Else
                  SourceGlass.Questions.Item("Horizontal Specify 1").CurrentFloatValue = SourceGlass.Questions.Item("Horizontal Specify 1").CurrentFloatValue + totalholder
                End If

              Else
                SourceGlass.Questions.Item("Horizontal Specify 1").CurrentFloatValue = SourceGlass.Questions.Item("Horizontal Specify 1").CurrentFloatValue + totalholder / 2
                SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).CurrentFloatValue = SourceGlass.Questions.Item("Horizontal Specify " & LoopIndex).CurrentFloatValue + totalholder / 2
              End If
            End If
        End Select
      End If
    End If

    ' The joinery start point and offsets get their saved values back. The rounding flags and
    ' tolerance set above keep their new values.
    If UseTrueDLOs Then
      jt.DivisionStartPoint = DivisionStartPoint
      jt.LightSpeed_HeadOffset = LightSpeed_HeadOffset
      jt.LightSpeed_LeftOffset = LightSpeed_LeftOffset
      jt.LightSpeed_SillOffset = LightSpeed_SillOffset
      jt.LightSpeed_RightOffset = LightSpeed_RightOffset
    End If
  End Sub

End Class
