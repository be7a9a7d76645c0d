Imports WeltaRia.GrillePattern.BasePatternLibrary
Imports WeltaRia.GrillePattern.PatternLibrary
Imports ZALDETIA.BaseLibrary.modGenFunctions
Imports TormeVex

Partial Public MustInherit Class RectangleBasePattern
    Inherits PatternLibrary
  ''' <summary>
  ''' Counts change only for a diamond reference, but SkipDiamondCornerBars is reset for every
  ''' pattern. A one-lite diamond becomes 2 by 2 with the corner bars skipped, and any other diamond
  ''' loses one lite each way.
  ''' </summary>
  Private Sub CalcNumtouches(ByRef numwide As Integer, _
      ByRef numhigh As Integer, ByRef Joinery As JoineryInfoRectangle)
    'this implements code to reduce the additional number of lites because the corner bars
    'hit right up against one another
    Joinery.SkipDiamondCornerBars = False
    If Joinery.WideHighReference = WideHighReference.Diamond Then
      If numwide = 1 And (numhigh = 1) Then
        'this is a one lite diamond pattern - this logic only applies if the user DIDN'T specify
        'the vert and horizontal setting
        numwide += 1
        numhigh += 1
        Joinery.SkipDiamondCornerBars = True
      Else
        numwide -= 1
        numhigh -= 1
      End If
    End If
  End Sub

  ''' <summary>
  ''' calculates the length of a bar given the angle to the horizontal at its ends
  ''' </summary>
  ''' <param name="BarA"></param>
  ''' <param name="bOutsideAngle">If the angle is the outsider really</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function CalculateBarCutLength(ByVal BarA As Single, ByVal bOutsideAngle As Boolean) As Single
    Dim BarThickness As Single = Grilleapp.BarThickness

    CalculateBarCutLength = 0
    ' Returns 0 when the bar thickness or the angle is not positive, or when Theta is not
    ' positive. For an outside angle, this means BarA must exceed PI/2.
    If Grilleapp.BarThickness > 0 AndAlso BarA > 0 Then
      Dim Theta As Single
      If bOutsideAngle Then
        Theta = BarA - Math.PI / 2
      Else
        Theta = Math.PI / 2 - BarA
      End If
      If Theta > 0 Then
        ' Angles are in radians. For example, a thickness of 1 and an inside BarA of PI/3 give
        ' Theta = PI/6, so 0.5 / 0.5 = 1. The length grows without bound as Theta nears 0.
        Dim Lstar As Single = Grilleapp.BarThickness / 2 / Math.Sin(Theta)
        CalculateBarCutLength = Lstar
      End If
    End If
  End Function
  ''' <summary>
  ''' Assumes that the Glass pass in is does not touch any other glasses and is square, with 90 degree corners.  This is primarily
  ''' used by bay/bow windows
  ''' </summary>
  ''' <param name="oGlass"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function GetPreviousHorizontalGrilleBars(ByVal oGlass As Glass) _
               As GrilleBarList
    'this function replaces GetPreviousHorizontalmulls, which looks like it does horizontal & vertical mulls
    'this function should only loook at LOWER horizontal GrilleBars
    'should only return GrilleBars that actually exist in other glass objects
    'it also will construct lower dlo GrilleBars when applicable
    Dim BarThickness As Single
    ' This starts as one element holding 0, so IsNothing is never true. The first qualifying bar
    ' overwrites index 0.
    Dim angles() As Double = {0}
    Dim xpos, ypos As Single
    Dim FoundGlass As Boolean
    Dim tempMull As GrilleBar = New GrilleBar
    Dim tempMull2 As GrilleBar
    Dim lower_yo As Single
    Dim LastDotY As Single
    ' 999 lets the first bar found become the smallest Y.
    Dim glass_ht As Single = 999
    Dim close_enuf As Single
    Dim LitesperLight As Single
    Dim distbetwlites As Single
    Dim distbetwmulls As Single
    Dim wo, ht As Single
    Dim temploGrillebar As Glass = New Glass
    Dim GrilleBar_list As GrilleBarList = New GrilleBarList
    Dim tLite As Glass = New Glass
    Dim low_found As Boolean
    Dim dist_up As Single
    Dim dot_wdth As Single
    Dim joinery As JoineryInfoRectangle
    Dim tJoinery As JoineryInfoRectangle
    Dim avg_dw As Single
    Dim lite_ht As Single
    Dim tlite1 As Glass = New Glass
    Dim tlite2 As Glass = New Glass
    Dim bGlassBetween As Boolean
    Dim i As Integer
    Dim num_diff_vals As Integer
    Dim d As Single
    Dim lowest_dlo_y As Single = 0
    Dim bNoRoomForHorzMull As Boolean
    Dim LowestBarY As Single
    Dim tGrillebar As GrilleBar
    Dim tmull As GrilleBar

    ' The DLO match bar is added only if this is raised above 0, so the value 0 means no
    ' neighbouring lite edge was found.
    tempMull.DrawStartY = 0

    'Find Joinery information
    joinery = GetJoineryTypeForPatternRectangle(oGlass)

    If Not (Me.grilleEngine Is Nothing) Then
      'Find the design opening
      'this should be the Design opening of the CHILDMOST parent of Oglass in the same window
      BarThickness = Grilleapp.BarThickness
      'this looks to see if there is a DLO to the lower Edge
      'start to decide which mulls to bring through
      Dim lPostion As Single
      ' With CheckNoMinDistance, lPostion and dist_up stay 0, so bars count right up to half a bar
      ' from the edge.
      Select Case joinery.BringThroughValidation
        Case BringThroughValidationOptions.CheckNoMinDistance
          'do nothing
        Case Else
          lPostion = joinery.MinDLODistance
          dist_up = joinery.MinDLODistance_First
      End Select


      ' Steps are walked in order and the walk stops at the lite equal to oGlass, so only windows
      ' up to and including oGlass's own window are searched, and oGlass's own bars are never
      ' taken.
      For Each tstep As [Step] In Me.grilleEngine.Steps
        Dim tWindow As AWindow = tstep.window
        If Not tWindow.Grillepattern Is Nothing Then
          For Each tLite In tWindow.glass
            'ok, first decide if I need to bring in bars from above because of an ANCESTOR's dlo
            If tLite Is oGlass Then
              'its me
              Exit For
            End If

            GetDOHeight(oGlass, window, lower_yo, lite_ht, joinery)


            For Each tGrillebar In tWindow.Grillepattern.GrilleBars
              If tGrillebar.GrilleBarType = GrilleBarTypes.grilledot Then
                'donothing
              Else
                'dont' involve grilledots for now since they are of no use
                If tGrillebar.DrawStartY + BarThickness * 3 / 4 > tGrillebar.DrawEndY And _
                   tGrillebar.DrawStartY - BarThickness * 3 / 4 < tGrillebar.DrawEndY Then
                  'it is a horizontal bar
                  If tGrillebar.Radius > 0 Then ' if its curved skip it

                    'Choose only the bars that are in the same lite as the reference glass in X coordinate
                  Else
                    xpos = tGrillebar.DrawStartX + (tGrillebar.DrawEndX - tGrillebar.DrawStartX) / 2
                    ' The bar belongs to tLite when its X midpoint and its start Y both fall
                    ' strictly inside tLite's design opening.
                    If (xpos > tLite.DOStartX And xpos < (tLite.DOStartX + tLite.DOWidth)) And _
                        (tGrillebar.DrawStartY > tLite.DOStartY And tGrillebar.DrawStartY < (tLite.DOStartY + tLite.DOHeight)) Then
                      'examine the bar for its properties
                      If tGrillebar.DrawStartY > lower_yo Then
                        ' A bar counts only if it is at least half a bar plus dist_up short of the
                        ' far edge of the opening. Rounding to 5 places keeps a bar lying exactly
                        ' on the limit from being lost to float error.
                        If Math.Round(tGrillebar.DrawStartY, 5) <= Math.Round(lower_yo + lite_ht - (BarThickness / 2 + dist_up), 5) Then
                          FoundGlass = False
                          For Each tmull In GrilleBar_list
                            ' Bars within 3/4 of the bar thickness of each other count as one, and
                            ' the first one found is kept.
                            If (tmull.DrawStartY + 3 * BarThickness / 4 > tGrillebar.DrawStartY) And (tmull.DrawStartY - 3 * BarThickness / 4 < tGrillebar.DrawStartY) Then
                              FoundGlass = True
                              Exit For
                            End If
                          Next
                          If Not FoundGlass Then 'it already exists just skip adding it
                            GrilleBar_list.Add(tGrillebar)
                          End If
                        End If
                      End If
                    End If
                  End If
                End If
              End If
            Next
          Next
        End If
        '3/22/11 for a bay special case, bar all near A is what is occurring, but if bar A is less than 90 do this
        '3/11/09 this code pulls in the lower bars (e.g. anything below glass A) if window A happens to have a
        'lower window down some in its vertical that doesn't touch its bottom (see spr 2257)
        If tWindow.glass.Count > 1 Then
          ' Looks at every pair of lites in the window that do not overlap vertically. tlite1 is
          ' always the upper lite of the pair, so the gap runs from the bottom of tlite1 to the
          ' top of tlite2.
          For j As Integer = 0 To tWindow.glass.Count - 1
            bGlassBetween = False
            For j2 As Integer = j + 1 To tWindow.glass.Count - 1
              bGlassBetween = False
              If tWindow.glass(j).DOStartY + tWindow.glass(j).DOHeight < tWindow.glass(j2).DOStartY Then
                tlite1 = tWindow.glass(j)
                tlite2 = tWindow.glass(j2)
              ElseIf tWindow.glass(j2).DOStartY + tWindow.glass(j2).DOHeight < tWindow.glass(j).DOStartY Then
                tlite2 = tWindow.glass(j)
                tlite1 = tWindow.glass(j2)
              Else
                bGlassBetween = True
                'no good, a window in between us and glass a
              End If
              If Not bGlassBetween Then
                ' A lite of this object lying wholly inside the gap takes over that space, so no
                ' gap bar is made for this pair.
                For i3 As Integer = 0 To glass.Count - 1
                  If tlite1.DOStartY + tlite1.DOHeight < glass(i3).DOStartY And _
                      glass(i3).DOStartY + glass(i3).DOHeight < tlite2.DOStartY Then
                    bGlassBetween = True
                    'no good, a window in between us and glass a
                  End If
                Next
              End If

              If Not bGlassBetween Then
                'do calculatins on the bar
                ypos = tlite1.DOStartY + tlite1.DOHeight + (tlite2.DOStartY - (tlite1.DOStartY + tlite1.DOHeight)) / 2
                'changed from greater than and equal to
                If (ypos > (oGlass.DOStartY)) And (ypos < (oGlass.DOStartY + oGlass.DOHeight)) Then
                  'this bar is located in my lite
                  FoundGlass = False
                  For Each tmull In GrilleBar_list
                    If (tmull.DrawStartY + 3 * BarThickness / 4 > ypos) And (tmull.DrawStartY - 3 * BarThickness / 4 < ypos) Then
                      FoundGlass = True
                      Exit For
                    End If
                  Next
                  If Not FoundGlass Then
                    tmull = New GrilleBar()
                    tmull.GrilleBarType = GrilleBarTypes.grillebar
                    tmull.DrawStartY = ypos
                    tmull.DrawEndY = ypos
                    GrilleBar_list.Add(tmull)
                  End If
                End If
              End If
            Next
          Next
        End If
        If joinery.MatchTopEdgeDLO Then
          'get the top DLO if it exists and keep track of it
          GetDOHeight(oGlass, window, lower_yo, lite_ht, joinery)

          GetDOWidth(oGlass, window, wo, dot_wdth, joinery)

          num_diff_vals = 0
          For Each T As GrilleBar In GrilleBar_list
            If T.DrawStartY < window.StartY + window.Height Then
              'add this grilleBar to the array of unique values
              ReDim Preserve angles(num_diff_vals)
              angles(num_diff_vals) = T.DrawStartY
              num_diff_vals += 1
            End If
          Next

          If Not IsNothing(angles) Then
            Array.Sort(angles)
            'get the top DLO if it exists and keep track of it
            LowestBarY = lower_yo
            LastDotY = LowestBarY
            For i = 0 To UBound(angles)
              tGrillebar = New GrilleBar(GrilleBarTypes.grillebar)
              tGrillebar.DrawStartY = angles(i)
              Select Case tGrillebar.GrilleBarType
                Case GrilleBarTypes.grillebar

                  If tGrillebar.DrawStartY > lowest_dlo_y Then
                    lowest_dlo_y = tGrillebar.DrawStartY
                  End If
                  If tGrillebar.DrawStartY < glass_ht Then
                    glass_ht = tGrillebar.DrawStartY
                  End If
                  ' After the loop this holds the spacing between the two highest sorted bars, or
                  ' from lower_yo to the bar if only one was found. lowest_dlo_y holds the largest
                  ' bar Y.
                  distbetwlites = tGrillebar.DrawStartY - LastDotY

                  LastDotY = tGrillebar.DrawStartY
              End Select
            Next

            If lowest_dlo_y > 0 Then
              'changed from =0...
              'changed 08/03/05 to DOStartY instead of Startx
              distbetwmulls = lower_yo + lite_ht - (lowest_dlo_y + Grilleapp.BarThickness / 2)

              ' Gives the number of lites of the last spacing that fit above the highest bar. For
              ' example, 10 of height with a spacing of 3.2 rounds 3.125 to 3. A result below 1
              ' means no further horizontal bar fits.
              LitesperLight = GeneralMath.Round(distbetwmulls / distbetwlites, 0, GeneralMath.RoundDirection.Nearest)
              If LitesperLight < 1 Then
                bNoRoomForHorzMull = True
              End If

              If Not bNoRoomForHorzMull Then
                For Each tDLOLite As Glass In tWindow.glass
                  tJoinery = joinery
                  'Set the Lightspeedoffset
                  tJoinery.LightSpeedHeightOffset = tWindow.Grilleapp.LightSpeedOffsetHead
                  tJoinery.LightSpeed_HeadOffset = tWindow.Grilleapp.LightSpeedOffsetHead
                  tJoinery.LightSpeed_SillOffset = tWindow.Grilleapp.LightSpeedOffsetHead

                  tJoinery.LightSpeedWidthOffset = tWindow.Grilleapp.LightSpeedOffsetSide

                  GetDOHeight(tDLOLite, tWindow, d, ht, tJoinery)

                  ' Keeps the largest lite bottom edge in this window that ends before oGlass's
                  ' design opening does and stays at least one bar thickness plus MinDLODistance
                  ' short of it.
                  If d + ht < lower_yo + lite_ht Then
                    If d + ht > tempMull.DrawStartY Then
                      close_enuf = Grilleapp.BarThickness + joinery.MinDLODistance
                      If (d + ht) < (lower_yo + lite_ht - close_enuf) Then
                        tempMull.DrawStartY = d + ht
                      End If
                    End If
                  End If
                Next
              End If

            End If
          End If
        End If
        If tLite Is oGlass Then
          Exit For
        End If
      Next
    End If

    ' Runs even when grilleEngine is Nothing, after the bars from neighbouring lites are
    ' collected.
    GetPreviousHorizontalMulls(oGlass, window, GrilleBar_list)
    If joinery.MatchTopEdgeDLO Then
      If Not (IsNothing(tempMull)) AndAlso tempMull.DrawStartY > 0 Then
        tempMull2 = New GrilleBar
        tempMull2.DrawStartY = tempMull.DrawStartY + joinery.MatchDLOOffset
        tempMull2.DrawEndY = tempMull.DrawStartY + joinery.MatchDLOOffset
        'check to make sure that there isn't a bar here already
        FoundGlass = False
        For Each tmull In GrilleBar_list
          If Math.Abs(tmull.DrawStartY - tempMull2.DrawStartY) < 3 * Grilleapp.BarThickness / 4 Then
            FoundGlass = True
            Exit For
          End If
        Next
        If Not FoundGlass Then
          ' Only a newly added DLO match bar enables the even fill below, so no fill happens when
          ' that position was already barred.
          low_found = True
          'only add the bar if the bar doesn't exist already
          GrilleBar_list.Add(tempMull2)
        End If
      End If 'theres a dlo
      num_diff_vals = 0
      For Each T As GrilleBar In GrilleBar_list
        If T.DrawStartY < window.StartY + window.Height Then
          'add this grilleBar to the array of unique values
          ReDim Preserve angles(num_diff_vals)
          angles(num_diff_vals) = T.DrawStartY
          num_diff_vals += 1
        End If
      Next

      If Not IsNothing(angles) Then
        Array.Sort(angles)
        GetDOWidth(oGlass, window, wo, dot_wdth, joinery)

        GetDOHeight(oGlass, window, lower_yo, lite_ht, joinery)
        LowestBarY = lower_yo
        LastDotY = LowestBarY
        For i = 0 To UBound(angles)
          tGrillebar = New GrilleBar(GrilleBarTypes.grillebar)
          tGrillebar.DrawStartY = angles(i)
          Select Case tGrillebar.GrilleBarType
            Case GrilleBarTypes.grillebar

              If tGrillebar.DrawStartY > lowest_dlo_y Then
                lowest_dlo_y = tGrillebar.DrawStartY
              End If
              If tGrillebar.DrawStartY < glass_ht Then
                glass_ht = tGrillebar.DrawStartY
              End If

              distbetwlites = tGrillebar.DrawStartY - LastDotY

              LastDotY = tGrillebar.DrawStartY

          End Select
        Next
        If (distbetwlites > 0 And lowest_dlo_y > 0) Then
          distbetwmulls = (lower_yo + lite_ht) - (lowest_dlo_y)

          LitesperLight = GeneralMath.Round(distbetwmulls / distbetwlites, 0, GeneralMath.RoundDirection.Nearest)
          ' Used as is for FractionalLites, where each step is centre to centre.
          avg_dw = distbetwmulls / LitesperLight
          Select Case joinery.DivisionType
            Case DivisionType.FractionalLites
              'adjust ffl
            Case DivisionType.SDL
              distbetwmulls = distbetwmulls - Grilleapp.BarThickness / 2
              Select Case oGlass.GlassShape
                Case WindowTypes.GothicRect '710 or 575

                Case WindowTypes.GothicArch

              End Select
              ' For SDL the step is the clear gap between bars. For example, 29.5 of height, bar
              ' thickness 1 and 3 lites gives (29.5 - 2) / 3 = 9.17, and each bar then sits 9.17 +
              ' 1 beyond the previous one.
              avg_dw = (distbetwmulls - ((LitesperLight - 1) * Grilleapp.BarThickness)) / LitesperLight

          End Select
          If low_found Then
            ' Each new bar is placed one step past the previous fill position, which starts at the
            ' last entry in the list, so the bars advance cumulatively from the matched DLO
            ' bar.
            Dim fillY As Single = GrilleBar_list(GrilleBar_list.Count - 1).DrawStartY
            For i = 1 To LitesperLight - 1
              tempMull = New GrilleBar
              Select Case joinery.DivisionType
                Case DivisionType.FractionalLites
                  tempMull.DrawStartY = fillY + avg_dw
                Case DivisionType.SDL
                  tempMull.DrawStartY = fillY + avg_dw + Grilleapp.BarThickness
              End Select

              tempMull.DrawEndY = tempMull.DrawStartY
              fillY = tempMull.DrawStartY
              FoundGlass = False
              For Each tmull In GrilleBar_list
                ' Unlike the 3/4 bar thickness tolerance used elsewhere, this duplicate test
                ' matches positions only when they agree to 2 decimals.
                If Math.Round(tmull.DrawStartY, 2) = Math.Round(tempMull.DrawStartY, 2) Then
                  FoundGlass = True
                  Exit For
                End If
              Next
              If Not FoundGlass Then 'if we didn't find a repeat, then add
                GrilleBar_list.Add(tempMull)
              End If
            Next
          End If
        End If

      End If 'dlo bars were found
    End If 'top edge dlo stuff

    'get all the ghost grillebars
    GrilleBar_list = GetCustomPreviousBars(oGlass, GrilleBar_list, joinery)
    'Note that the DLO checks need to take place from the top down.
    'This may change in the future when special cases are developed to take care of that contingency
    Return GrilleBar_list

  End Function
End Class
