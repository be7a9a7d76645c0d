Imports TormeVex
Imports WeltaRia
Imports GrillePattern.ZALDETIAGrilleCommonLibrary

Partial Public MustInherit Class PrairieBasePattern
  Inherits PatternLibrary



#Region "Methods - Abstract"
  ''' <summary>
  ''' Builds the horizontal bars from windows of earlier steps that the source glass should line
  ''' up with. These are real bars, generated straight or mirrored arc bars, gap bars between
  ''' separated glasses, and mulls. The list then passes through the custom hook.
  ''' </summary>
  Public Overridable Function GetPreviousHorizontalGrilleBars(ByVal SourceGlass As Glass) As GrilleBarList

    ' Purpose : This functions calculates any previous grillebars that are horizontal.
    '           Returns a list of grillebars for the given glass  
    '
    Dim oPrevGBL As New GrilleBarList
    Dim iGP, iGC, iGS As Integer
    Dim oGB, oGB1 As GrilleBar
    Dim oStep As [Step]
    Dim oWin As AWindow
    Dim fBarThickness, fStartY, fHeight As Single
    Dim bFound As Boolean
    Dim yDouble, xDouble As Single
    Dim oGlass As Glass
    Dim oGlass1 As Glass
    Dim oGlass2 As Glass = Nothing
    Dim oJoinery As JoineryInfoPrairie
    Dim bGlassTouches As Boolean

    oGlass1 = Nothing
    oGlass = Nothing

    oJoinery = GetJoineryTypeForPatternPrairie(SourceGlass)

    If Not IsNothing(grilleEngine) Then

      ' Get Barthickness for this grille
      fBarThickness = Me.Grilleapp.BarThickness
      For Each oStep In grilleEngine.Steps
        oWin = oStep.window

        If Not IsNothing(oWin.Grillepattern) Then
          For Each oGlass In oWin.glass

            If oGlass Is SourceGlass Then
              Exit For
            End If
            ' get the dropoffheight and dropofwidth
            Call GetDOHeight(SourceGlass, Me.window, fStartY, fHeight, oJoinery)
            For Each oGB In oWin.Grillepattern.GrilleBars

              If oGB.GrilleBarType <> GrilleBarTypes.Radiusline Then

                ' The bar counts as horizontal when its ends differ by less than 3/4 of the bar
                ' thickness. With a thickness of 0.75, ends up to 0.5625 apart pass.
                If (oGB.DrawStartY + (fBarThickness * 3 / 4)) > oGB.DrawEndY And (oGB.DrawStartY - (fBarThickness * 3 / 4)) < oGB.DrawEndY And Not (oGB.Radius > 0) Then
                  ' get the 1/2 start x
                  xDouble = oGB.DrawStartX + ((oGB.DrawEndX - oGB.DrawStartX) / 2)

                  If xDouble > oGlass.DOStartX And xDouble < (oGlass.DOStartX + oGlass.DOWidth) Then
                    If (oGB.DrawStartY > oGlass.DOStartY) And (oGB.DrawStartY < (oGlass.DOStartY + oGlass.DOHeight)) Then

                      ' Strict bounds mean a bar lying exactly on a drop-off edge is left out.
                      If oGB.DrawStartY > fStartY AndAlso oGB.DrawStartY < (fStartY + fHeight) Then
                        bFound = False
                        For Each oGB1 In oPrevGBL
                          ' Bars within 3/4 of a thickness of one already listed are treated as
                          ' the same line.
                          If (oGB1.DrawStartY + fBarThickness * 3 / 4 > oGB.DrawStartY) And (oGB1.DrawStartY - fBarThickness * 3 / 4 < oGB.DrawStartY) Then
                            bFound = True
                            Exit For
                          End If
                        Next
                        ' If we get here then add it to the GBL
                        If Not bFound Then
                          ' 12/12/05, make sure spring line bars don't get included as previous bars.
                          ' if included it will cause error
                          If IsSpringLineBar(oWin, oGB) = False Then
                            oPrevGBL.Add(oGB)
                          End If
                        End If
                      End If
                    End If
                  End If
                End If
                Dim yCoord As Single = 0
                ' Half a bar thickness is stricter than the 3/4 used above, so bars that are
                ' only roughly level are taken by the first pass alone.
                If oGB.DrawStartY + fBarThickness / 2 > oGB.DrawEndY And oGB.DrawStartY - fBarThickness / 2 < oGB.DrawEndY Then
                  yCoord = oGB.DrawStartY
                ElseIf oGB.GrilleBarType = GrilleBarTypes.Arcline Then
                  Select Case oGlass.GlassShape
                    Case WindowTypes.ArchedTopGlass, WindowTypes.QuarterRoundGlass, WindowTypes.GothicGlass, WindowTypes.TriangleGlass
                      Dim radiusTest As Boolean = False
                      For Each oSeg As ISegment In oGB.GrilleBarSegments
                        If oSeg.SegmentType = SegmentTypes.SegmentRadius Then
                          radiusTest = True
                          ' The radius could be just on the center point which would push the bar to an end
                          Dim tempCx As Single = CType(oSeg, RadiusSegment).CenterX
                          Dim tempCy As Single = CType(oSeg, RadiusSegment).CenterY

                          ' A radius segment centred within 1/32 (0.03125) of the bar's own
                          ' centre does not count. Any off-centre radius segment keeps the bar
                          ' out, while a bar with no radius segment is taken at its larger end
                          ' Y.
                          If Math.Abs(oGB.CenterX - tempCx) < 1 / 32 AndAlso _
                                    Math.Abs(oGB.CenterY - tempCy) < 1 / 32 Then
                            radiusTest = False
                          End If


                          If radiusTest Then Exit For
                        End If
                      Next
                      If Not radiusTest Then
                        If oGB.DrawStartY > oGB.DrawEndY Then
                          yCoord = oGB.DrawStartY
                        Else
                          yCoord = oGB.DrawEndY
                        End If
                      End If
                  End Select
                End If

                ' yCoord also acts as the "found" flag, so a bar whose Y is 0 or less is never
                ' taken in this pass.
                If yCoord > 0 And oGB.GrilleBarType <> GrilleBarTypes.Radiusline Then
                  xDouble = oGB.DrawStartX + ((oGB.DrawEndX - oGB.DrawStartX) / 2)
                  yDouble = oGB.DrawStartY + ((oGB.DrawEndY - oGB.DrawStartY) / 2)
                  If xDouble > oGlass.DOStartX And xDouble < (oGlass.DOStartX + oGlass.DOWidth) Then
                    If (yDouble > oGlass.DOStartY) And (yDouble < (oGlass.DOStartY + oGlass.DOHeight)) Then
                      If yCoord > fStartY AndAlso yCoord < (fStartY + fHeight) Then
                        bFound = False
                        For Each oGB1 In oPrevGBL
                          ' Two roundings match when they agree to 2 decimals. An arc with the
                          ' same radius and centre also counts as a duplicate, but that branch
                          ' does not leave the loop.
                          If Math.Round(oGB1.DrawStartY, 2) = Math.Round(yCoord, 2) AndAlso oGB1.GrilleBarType = oGB.GrilleBarType Then
                            bFound = True
                            Exit For
                          ElseIf oGB.GrilleBarType = GrilleBarTypes.Arcline AndAlso oGB1.GrilleBarType = oGB.GrilleBarType AndAlso _
                            oGB.Radius = oGB1.Radius AndAlso oGB.CenterX = oGB1.CenterX AndAlso _
                            oGB.CenterY = oGB1.CenterY Then
                            bFound = True
                          End If
                        Next

                        ' Straightline bars are never added here. A level bar is only added when
                        ' it touches at both ends.
                        If Not bFound AndAlso oGB.GrilleBarType <> GrilleBarTypes.Straightline AndAlso _
                           ((Not (oGB.DrawEndY = oGB.DrawStartY)) Or (oGB.StartTouch And oGB.EndTouch And oGB.DrawEndY = oGB.DrawStartY)) Then
                          ' We need to then check if it is an arch window or a quater round window
                          ' we need to add a horizontal grillebar at each post of the circle segments
                          ' 8/2/07, don't think we should be adding horizontal grillebars for post
                          ' for QR & Arch windows.  6 QR's will pick up 6 horizontal grillebars which should only
                          ' be one.  Remove everything but the last line.
                          Dim bGeneratePostGB As Boolean = False
                          Select Case oGlass.GlassShape
                            Case WindowTypes.ArchedTopGlass, WindowTypes.TriangleGlass
                              If oGlass.GlassShape = SourceGlass.GlassShape Then
                                bGeneratePostGB = True
                              End If
                            ' A cast failure while reading the segments is swallowed. Either way
                            ' a matching glass shape below still turns the mirror on.
                            Case WindowTypes.Quadrilateral, WindowTypes.GothicGlass
                              Try
                                For Each oSeg As ISegment In SourceGlass.GlassSegments
                                  Select Case oSeg.SegmentType
                                    Case SegmentTypes.SegmentRadius
                                      Dim oRadSeg As RadiusSegment = oSeg
                                      If oRadSeg.CenterX = oGB.CenterX AndAlso oRadSeg.CenterY = oGB.CenterY Then
                                        ' Do we need to keep this post test in this bPost ???
                                        ' If we remove it, then 10/23/06 change may need to be removed.
                                        bGeneratePostGB = True
                                      End If
                                  End Select
                                Next
                              Catch ex As Exception

                              End Try

                              If oGlass.GlassShape = SourceGlass.GlassShape Then
                                bGeneratePostGB = True
                              End If
                          End Select
                          ' END 8/2/07

                          Dim oGB2 As New GrilleBar
                          ' With no mirror, the arc is reduced to a full-width straight bar at
                          ' its Y.
                          If bGeneratePostGB = False Then
                            oGB2.DrawStartY = yCoord
                            oGB2.DrawEndY = yCoord
                            oGB2.GrilleBarType = GrilleBarTypes.Straightline
                            oGB2.StartTouch = True
                            oGB2.EndTouch = True
                          Else
                            ' Mirrors the arc about the midpoint between the earlier window's
                            ' right edge and this window's start. For example, right edge 30 and
                            ' start 34 give 32, so a bar from X 10 to 28 becomes 36 to 54. Start
                            ' and end, and their touch flags, are swapped so the copy still runs
                            ' left to right.
                            xDouble = (oWin.StartX + oWin.Width + Me.window.StartX) / 2
                            oGB2.CenterX = xDouble + (xDouble - oGB.CenterX)
                            oGB2.CenterX = (2 * xDouble) - oGB.CenterX
                            oGB2.CenterY = oGB.CenterY
                            oGB2.DrawStartX = (2 * xDouble) - oGB.DrawEndX
                            oGB2.DrawStartY = oGB.DrawEndY
                            oGB2.DrawEndX = (2 * xDouble) - oGB.DrawStartX
                            oGB2.DrawEndY = oGB.DrawStartY
                            oGB2.StartTouch = oGB.EndTouch
                            oGB2.EndTouch = oGB.StartTouch
                            oGB2.Radius = oGB.Radius
                            oGB2.GrilleBarType = GrilleBarTypes.Arcline
                          End If
                          oPrevGBL.Add(oGB2)
                        End If
                      End If
                    End If
                  End If
                End If
              End If

            Next

          Next
        End If
        ' For each pair of glasses that do not overlap vertically, a bar is placed midway in the
        ' gap between them. For example, one ending at 20 and the next starting at 24 give 22.
        If oWin.glass.Count > 1 Then
          For iGC = 0 To oWin.glass.Count - 1
            bGlassTouches = False
            For iGP = iGC + 1 To oWin.glass.Count - 1
              bGlassTouches = False
              ' oGlass2 is always the glass with the lower Y and oGlass1 the higher, so the gap
              ' is positive.
              If oWin.glass(iGC).DOStartY + oWin.glass(iGC).DOHeight < oWin.glass(iGP).DOStartY Then
                oGlass2 = oWin.glass(iGC)
                oGlass1 = oWin.glass(iGP)
              ElseIf oWin.glass(iGP).DOStartY + oWin.glass(iGP).DOHeight < oWin.glass(iGC).DOStartY Then
                oGlass2 = oWin.glass(iGP)
                oGlass1 = oWin.glass(iGC)
              Else
                bGlassTouches = True
              End If

              If Not bGlassTouches Then

                For iGS = 0 To Me.glass.Count - 1
                  ' If a glass of this window lies wholly inside the gap, no bar is placed
                  ' there.
                  If oGlass2.DOStartY + oGlass2.DOHeight < Me.glass(iGS).DOStartY And (Me.glass(iGS).DOStartY + Me.glass(iGS).DOHeight) < oGlass1.DOStartY Then
                    bGlassTouches = True
                  End If
                Next
              End If
              If Not bGlassTouches Then
                yDouble = oGlass2.DOStartY + oGlass2.DOHeight + ((oGlass1.DOStartY - (oGlass2.DOStartY + oGlass2.DOHeight)) / 2)

                If yDouble > SourceGlass.DOStartY And yDouble < (SourceGlass.DOStartY + SourceGlass.DOHeight) Then
                  bFound = False
                  For Each oGB1 In oPrevGBL
                    If (oGB1.DrawStartY + fBarThickness * 3 / 4 > yDouble) And (oGB1.DrawStartY - fBarThickness * 3 / 4 < yDouble) Then
                      bFound = True
                      Exit For
                    End If
                  Next
                  ' If we get here then add it to the GBL
                  If Not bFound Then
                    oGB = New GrilleBar
                    oGB.GrilleBarType = GrilleBarTypes.Straightline
                    oGB.DrawStartY = yDouble
                    oGB.DrawEndY = yDouble
                    oPrevGBL.Add(oGB)
                  End If
                End If
              End If
            Next iGP
          Next iGC
        End If

        ' After an Exit For on SourceGlass, oGlass still holds it, so scanning stops at the step
        ' whose window holds the source glass. The gap bars for that window (above) are still
        ' added first.
        If oGlass Is SourceGlass Then
          Exit For
        End If
      Next
    End If

    ' Get all the Previous horizontal mulls
    Call GetPreviousHorizontalMulls(SourceGlass, window, oPrevGBL)

    ' Return the list of previous GrilleBars, after which custom code can add any more if needed
    oPrevGBL = GetCustomPreviousBars(SourceGlass, oPrevGBL, oJoinery)

    Return oPrevGBL

  End Function

  ''' <summary>
  ''' Collects vertical bars from earlier steps whose X lies inside the source glass drop-off. It
  ''' adds gap bars between separated glasses and between neighbouring grid columns, then applies
  ''' the custom hook.
  ''' </summary>
  Public Overridable Function GetPreviousVerticalGrilleBars(ByVal SourceGlass As Glass) As GrilleBarList

    ' Purpose : This functions calculates any previous grillebars that are vertical
    ' 
    Dim bIsGlassNeighbor As Boolean
    Dim xMitedDouble As Single
    Dim xDouble As Single
    Dim yDouble As Single
    Dim xStartWin, xEndWin As Single
    Dim fBarThickness As Single
    Dim iGN, iGC, iGS As Integer
    Dim oGB, oGB1 As GrilleBar
    Dim oGlass As Glass
    Dim oGlass1 As Glass
    Dim oGls As Glass
    Dim oStep As [Step]
    Dim oWin As AWindow
    Dim oGBL As New GrilleBarList
    Dim bFound As Boolean
    Dim oGBList As New GrilleBarList
    Dim oGlass2 As Glass
    Dim oJoinery As JoineryInfoPrairie
    Dim bGlassTouches As Boolean


    oGlass1 = Nothing
    oGlass = Nothing
    oGlass2 = Nothing


    oJoinery = GetJoineryTypeForPatternPrairie(SourceGlass)
    If Not IsNothing(grilleEngine) Then
      ' Get Barthickness for this grille
      fBarThickness = Me.Grilleapp.BarThickness
      For Each oStep In grilleEngine.Steps
        oWin = oStep.window

        If Not IsNothing(oWin.Grillepattern) Then

          For Each oGlass2 In oWin.glass
            If oGlass2 Is SourceGlass Then
              Exit For
            End If

            ' get the start and end x' of the window
            xStartWin = oWin.StartX
            xEndWin = xStartWin + oWin.Width

            For Each oGB In oWin.Grillepattern.GrilleBars
              If oGB.GrilleBarType = 5 Then

              Else
                bIsGlassNeighbor = True
                ' get the 1/2 start x
                xDouble = oGB.DrawStartX + ((oGB.DrawEndX - oGB.DrawStartX) / 2)

                If xDouble > oGlass2.DOStartX And xDouble < (oGlass2.DOStartX + oGlass2.DOWidth) Then
                Else
                  bIsGlassNeighbor = False
                End If

                ' If the first X test succeeded then check the Y
                If bIsGlassNeighbor = True Then
                  ' get the 1/2 start Y
                  yDouble = oGB.DrawStartY + ((oGB.DrawEndY - oGB.DrawStartY) / 2)

                  ' check if the Y value for the midpoint is within the glass N
                  If yDouble > oGlass2.DOStartY And yDouble < (oGlass2.DOStartY + oGlass2.DOHeight) Then
                  Else
                    bIsGlassNeighbor = False
                  End If
                End If

                ' The bar counts as vertical when its end X values are within 3/4 of a bar
                ' thickness of each other. Its X must also lie strictly inside the source glass
                ' drop-off.
                If bIsGlassNeighbor = True And oGB.DrawStartX + (fBarThickness * 3 / 4) > oGB.DrawEndX And oGB.DrawStartX - (fBarThickness * 3 / 4) < oGB.DrawEndX Then
                  ' check if the grillebar is touching the side of the pattern, and the other end touches something
                  If SourceGlass.DOStartX < oGB.DrawStartX And SourceGlass.DOStartX + SourceGlass.DOWidth > oGB.DrawStartX Then
                  Else
                    Continue For
                  End If
                  ' If a grillebar in N is present in the same X level as that of the grillebar being tested
                  ' and vertical distance between them is less than the bar thickness, then set flag to true
                  bFound = False
                  For Each oGB1 In oGBL
                    If (oGB1.DrawStartX + (fBarThickness * 3 / 4) > oGB.DrawStartX) And (oGB1.DrawStartX - (fBarThickness * 3 / 4) < oGB.DrawStartX) Then
                      bFound = True
                      Exit For
                    End If
                  Next
                  ' If we get here then add it to the GBL
                  If Not bFound Then
                    oGBL.Add(oGB)
                  End If
                End If
              End If
            Next
          Next

        End If

        ' Unlike the horizontal scan, this test runs before the gap pass, so the window holding
        ' SourceGlass adds no gap bars of its own.
        If oGlass2 Is SourceGlass Then
          Exit For
        End If

        ' Gap bars are only added once some real vertical bar has been found.
        If oGBL.Count > 0 AndAlso oWin.glass.Count > 1 Then
          For iGC = 0 To oWin.glass.Count - 1
            bGlassTouches = False
            For iGN = iGC + 1 To oWin.glass.Count - 1
              bGlassTouches = False
              ' we find which glass is left most
              If oWin.glass(iGC).DOStartX + oWin.glass(iGC).DOWidth < oWin.glass(iGN).DOStartX Then
                oGlass = oWin.glass(iGC)
                oGlass1 = oWin.glass(iGN)
              ElseIf oWin.glass(iGN).DOStartX + oWin.glass(iGN).DOWidth < oWin.glass(iGC).DOStartX Then
                oGlass = oWin.glass(iGN)
                oGlass1 = oWin.glass(iGC)
              Else
                bGlassTouches = True
              End If

              ' check any other glass lying in the vicinity of oGlass and oGlass1
              If Not bGlassTouches Then
                For iGS = 0 To Me.glass.Count - 1
                  If oGlass.DOStartX + oGlass.DOWidth < Me.glass(iGS).DOStartX And (Me.glass(iGS).DOStartX + Me.glass(iGS).DOWidth) < oGlass1.DOStartX Then
                    bGlassTouches = True
                  End If
                Next
              End If

              If Not bGlassTouches Then
                ' This is the middle of the horizontal gap between two glasses. For example, one
                ' ending at 30 and the next starting at 34 give 32.
                xMitedDouble = oGlass.DOStartX + oGlass.DOWidth + ((oGlass1.DOStartX - (oGlass.DOStartX + oGlass.DOWidth)) / 2)
                ' check whether there is a grillebar in this line
                ' we skip this test if this test point lies within a horizontal grillebar
                For Each oGls In oWin.glass
                  ' The midpoint is dropped if any glass of the window covers it. The left edge
                  ' counts as inside, the right edge does not.
                  If (xMitedDouble >= oGls.DOStartX And xMitedDouble < (oGls.DOStartX + oGls.DOWidth)) Then
                    bGlassTouches = True
                  End If
                Next

                ' there is a KNOWN NO GrilleBars here
                ' therefore we will consider these a valid previous GBs
                If Not bGlassTouches Then
                  ' we also need that the instance itself should be valid for 
                  ' this xMitedDouble position
                  If xMitedDouble > SourceGlass.DOStartX And xMitedDouble < (SourceGlass.DOStartX + SourceGlass.DOWidth) Then
                    bFound = False
                    For Each oGB In oGBL
                      If (oGB.DrawStartX + (fBarThickness * 3 / 4) > xMitedDouble) And (oGB.DrawStartX - (fBarThickness * 3 / 4) < xMitedDouble) Then
                        bFound = True
                        Exit For
                      End If
                    Next

                    If Not bFound Then
                      ' we need to create a new GB in the collection here
                      oGB = New GrilleBar
                      oGB.DrawStartX = xMitedDouble
                      oGB.DrawEndX = xMitedDouble
                      ' Ellipticalline marks this as vertical for ValidatePreviousGrilleBars.
                      oGB.GrilleBarType = GrilleBarTypes.Ellipticalline
                      oGBL.Add(oGB)
                    End If
                  End If
                End If
              End If
            Next
          Next
        End If
      Next
    End If

    If Not IsNothing(grilleEngine) Then

      For Each oGB In oGBL
        oGBList.Add(oGB)
      Next

      ' Windows must be ordered by grid position. Index i is the window after oWin, and the last
      ' window has no successor.
      If oGBList.Count > 0 Then
        Dim i As Integer = 1
        For Each oWin In grilleEngine.Windows
          If i <= grilleEngine.Windows.Count - 1 Then
            Dim oWinNext As AWindow
            oWinNext = grilleEngine.Windows(i)
            ' Only windows in directly neighbouring columns, by their first grid position, get a
            ' bar in the gap between them.
            If oWin.GridPositions(0).Column + 1 = oWinNext.GridPositions(0).Column Then
              ' Midpoint between oWin's right edge and the next window's start X.
              xMitedDouble = oWin.StartX + oWin.Width + ((oWinNext.StartX - oWin.StartX - oWin.Width) / 2)

              ' A vertical line can only be drawn when the X value of the line is greater than the
              ' DOStartX value, and less than the DOEndX value of the current window, since it will
              ' be based on the dropoff lines
              If SourceGlass.DOStartX < xMitedDouble And SourceGlass.DOStartX + SourceGlass.DOWidth > xMitedDouble Then

                bFound = False
                For Each oGB In oGBList
                  If (oGB.DrawStartX + (fBarThickness * 3 / 4) > xMitedDouble) And (oGB.DrawStartX - (fBarThickness * 3 / 4) < xMitedDouble) Then
                    bFound = True
                    Exit For
                  End If
                Next

                ' If we get here then add it to the GBL
                If Not bFound Then
                  ' we need to create a new GB in the collection here
                  oGB = New GrilleBar
                  oGB.DrawStartX = xMitedDouble
                  oGB.DrawEndX = xMitedDouble
                  oGB.GrilleBarType = GrilleBarTypes.Ellipticalline
                  oGBList.Add(oGB)

                End If
              End If
            End If
          End If
          i = i + 1
        Next

      End If

    End If
    oGBList = GetCustomPreviousBars(SourceGlass, oGBList, oJoinery)
    Return oGBList
  End Function

  ''' <summary>
  ''' Checks that no two bars in the list lie closer than the minimum distance, and for WindowType
  ''' 1 horizontal bars also checks their distance to the drop-off edges.
  ''' </summary>
  Public Overridable Function ValidatePreviousGrilleBars(ByVal SourceGlass As Glass, ByVal oGBs As GrilleBarList) As Boolean

    ' Purpose   : Given a list of downward previous grillebars, this method validates
    '             that they are not any two are closer to each other than the minimum distance
    '             allowed, and returns a boolean to indicate whether this check succeeded
    ' Inputs    : ByVal oGBs As GrilleBarList
    '
    Dim i As Integer
    Dim fYPos, fXPos As Single

    Dim oGB1, oGB2 As GrilleBar
    Dim fMinDist As Single
    Dim fBarThickness As Single
    Dim fWidth, fxStart, fheight, fyStart As Single
    Dim valid As Boolean
    Dim oJoineryI As JoineryInfoPrairie

    oJoineryI = GetJoineryTypeForPatternPrairie(SourceGlass)

    ' An empty list is never valid: valid is only set to True inside this block, so no bars
    ' returns False.
    If oGBs.Count > 0 Then
      fMinDist = Me.Grilleapp.MinDistance

      ' Get Barthickness for this grille
      fBarThickness = Me.Grilleapp.BarThickness
      ' assume the grillebars are valid
      valid = True

      ' The first bar's type sets the direction for the whole list: Straightline or Arcline
      ' means horizontal, any other type means vertical. This is why generated vertical bars are
      ' tagged Ellipticalline.
      If oGBs(0).GrilleBarType = GrilleBarTypes.Straightline Or oGBs(0).GrilleBarType = GrilleBarTypes.Arcline Then
        ' horizontal grillebars
        ' get the drop-offs for the glass for validation of the previous grillebars
        Call GetDOHeight(SourceGlass, Me.window, fyStart, fheight, oJoineryI)
        For Each oGB1 In oGBs
          fYPos = oGB1.DrawStartY

          ' check whether the grillebar is within the DO range
          If Me.window.WindowType = 1 Then
            ' This edge check runs only for WindowType 1. The bar centre minus half a thickness
            ' must be at least fMinDist from each drop-off edge. With a start of 0, a thickness
            ' of 1 and a minimum of 3, Y 3 fails (2.5) and Y 4 passes (3.5).
            If ((fYPos - fyStart) - (fBarThickness * 1 / 2) < fMinDist) Or _
                  ((fyStart + fheight - fYPos) - (fBarThickness * 1 / 2)) < fMinDist Then
              valid = False
            End If
          End If

          For Each oGB2 In oGBs
            ' Bars are compared by reference, so two separate bars at the same Y fail the check.
            If oGB2 Is oGB1 Then
            Else
              ' if they are within minimum grillebar distance, then return status as Valid = False
              If Math.Abs(fYPos - oGB2.DrawStartY) < fMinDist Then
                valid = False
                Exit For
              End If
            End If
          Next

          If Not valid Then
            Exit For
          End If

        Next

      Else
        ' vertical grillebars
        ' get the drop-offs for the glass for validation of the previous grillebars
        Call GetDOWidth(SourceGlass, Me.window, fxStart, fWidth, oJoineryI)

        For Each oGB1 In oGBs
          fXPos = oGB1.DrawStartX

          For Each oGB2 In oGBs
            If oGB1 Is oGB2 Then
            Else
              ' if they are within minimum grillebar distance, then return status as Valid = False
              If Math.Abs(fXPos - oGB2.DrawStartX) < fMinDist Then
                valid = False
                Exit For
              End If
            End If
          Next
          ' if an invalid grillebar is found, exit the loop
          If Not valid Then
            Exit For
          End If
        Next

        If valid Then
          ' Check if all the vertical grillebars lie within the glass DO limits
          Dim iGB As Integer
          iGB = oGBs.Count

          i = iGB + 1
        End If

      End If
    End If

    Return valid
  End Function


  ''' <summary>
  ''' Connection points strictly inside the glass drop-off width become zero-length vertical
  ''' markers. Entries that are Nothing are skipped, and the Y values are left unset.
  ''' </summary>
  Public Overridable Function GetPreviousPoints(ByVal oGlass As Glass) As GrilleBarList
    Dim oGBL As New GrilleBarList
    Dim oGB As GrilleBar
    Dim oPoint As Point
    For Each oPoint In Me.SelectedConnectionPoints
      If Not oPoint Is Nothing Then
        If oPoint.X > oGlass.DOStartX And oPoint.X < (oGlass.DOStartX + oGlass.DOWidth) Then
          oGB = New GrilleBar
          oGB.DrawStartX = oPoint.X
          oGB.DrawEndX = oPoint.X
          oGB.GrilleBarType() = GrilleBarTypes.Ellipticalline
          oGBL.Add(oGB)
        End If
      End If
    Next
    Return oGBL
  End Function

  ' *********************************************************************
  ' Private helper function to customize and add to the default previous
  ' grillebars for a glass, if any
  Private Function GetCustomPreviousBars(ByVal oGlass As Glass, ByVal PrevGBList As GrilleBarList, ByVal JoineryI As JoineryInfo) As GrilleBarList

    Dim oRetGBL As GrilleBarList = Nothing
    Dim oCustomGBL As GrilleBarList
    Dim newGBL As New GrilleBarList

    ' An empty list skips the hook and is returned as given.
    If PrevGBList.Count > 0 Then
      ' Simply copy the default list into a custom list
      newGBL.AddRange(PrevGBList)

      oCustomGBL = CustomizePreviousBars(oGlass, Me.window, newGBL, JoineryI)

      ' Return the custom list if available, else return the default list
      If Not IsNothing(oCustomGBL) Then
        oRetGBL = oCustomGBL
      End If
    End If

    ' A hook that returns Nothing falls back to the default list.
    If IsNothing(oRetGBL) Then
      oRetGBL = PrevGBList
    End If

    Return oRetGBL
  End Function
#End Region

End Class
