' Builds the dimension graphics for the grille bars of one glass lite and adds them to the
' window's drawing layers. It first picks a reference rectangle: the daylight opening, the glass,
' or the bar-end size worked out from coping offsets. It then uses the lite's position among the
' window's glasses to choose which sides carry the vertical and horizontal dimension strings. Next
' it collects points along each side from the bar bill of materials, sorts them, and draws
' baseline dimensions, continuous dimensions or both, as the settings ask. Further dimensions
' cover single bar lengths and radius labels for curved bars. Every primitive returned by
' DrawDimension is moved into one shared layer, and that layer is added to oWindow.oPC.oLayers
' only when it holds something.
Imports WeltaRia
Imports ZALDETIA.Controls.RenderControl
Imports WeltaRia.PKLibrary.SharedLibrary.CalcComLengthHelpers


Partial Public Class GrilleAppQuestionFiltering_Grids
  Inherits VSAPKLibrary

#Region "Grille Drawing "

  ''' <summary>
  ''' The method returns nothing. Its visible effects are the layer it may add to
  ''' oWindow.oPC.oLayers and the layer name it may write into gSettings. GBBom is walked with
  ''' UBound, so an empty array adds no bar points; only the corner points of the reference
  ''' rectangle are then dimensioned.
  ''' </summary>
  Private Sub DrawGrilleDimensions(ByVal oWindow As Window, ByVal oGlass As Glass, ByVal GBBom() As GrilleBarBom, _
  ByVal gSettings As DrawingDimensionProperties, ByVal gBOMSettings As GrilleSettings)

    Dim GlassWidth As Single
    Dim GlassHeight As Single
    Dim GlassStartX As Single
    Dim GlassStartY As Single

    Dim ArrowSize As Single
    Dim ExtensLine As Single
    Dim iOffset As Single
    Dim Offset As Single

    ' This stays False for the whole method, and the radius label call passes a literal False, so
    ' every DrawDimension call gets False for this argument.
    Dim bDimRadius As Boolean = False

    ' These are left unset for three or four glasses, or when no branch of the two-glass test
    ' matches. In those cases they keep the enum's default zero value.
    Dim HorizDimLocation As HorizontalDimLocations
    Dim VerticalDimLocation As VerticalDimLocations

    ' Len returns 0 for both an empty string and Nothing, so either one falls back to the default
    ' layer name.
    If Len(gSettings.LayerName) = 0 Then
      gSettings.LayerName = "Grille Dimensions"
    End If

    Dim DimensionLayer As New ZALDETIA.Controls.RenderControl.Primes.LayerContainer(gSettings.LayerName)

    ' The layer starts hidden. It is shown only when the window's parent holds exactly one window
    ' and DebugMode is True.
    DimensionLayer.Invisible = True
    If Not oWindow.ParentCommon Is Nothing Then
      If oWindow.ParentCommon.Windows.Count = 1 Then
        If DebugMode = True Then
          DimensionLayer.Invisible = False
        End If
      End If
    End If

    ' Each case fills the reference rectangle used for every point below. End_Of_Bar sets only the
    ' width and height, so the start coordinates stay 0 and are then raised to 0.00001 by the
    ' clamp that follows. Any other enum value leaves all four values at 0.
    Select Case gSettings.DimensionStartPoint
      Case DrawingDimensionProperties.DimensionStartPointEnum.Daylight_Opening
        GlassStartX = oGlass.DOStartX
        GlassStartY = oGlass.DOStartY
        GlassWidth = oGlass.DOWidth
        GlassHeight = oGlass.DOHeight
      Case DrawingDimensionProperties.DimensionStartPointEnum.Glass
        GlassStartX = oGlass.StartX
        GlassStartY = oGlass.StartY
        GlassWidth = oGlass.Width
        GlassHeight = oGlass.Height
      Case DrawingDimensionProperties.DimensionStartPointEnum.End_Of_Bar

        Dim oCompSegments As CompSegment()
        ' Glass_Based chooses whether the compensated lengths are worked out from the glass
        ' outline or from the daylight-opening outline.
        If gBOMSettings.Glass_Based = True Then
          oCompSegments = GetCompSegments(oGlass.GlassSegments, oGlass.GlassShape, oGlass.GlassFacing)
        Else
          oCompSegments = GetCompSegments(oGlass.DOSegments, oGlass.GlassShape, oGlass.GlassFacing)
        End If

        Dim CompSetting As CompSettings

        ' Coping offsets are passed in negated. For example, a Head coping offset of 0.25 becomes
        ' HeadO = -0.25. Only the first returned segment's overall width and height are used.
        CompSetting.HeadO = -gBOMSettings.Coping_Offset.Head
        CompSetting.LeftSideO = -gBOMSettings.Coping_Offset.LeftSide
        CompSetting.RightSideO = -gBOMSettings.Coping_Offset.RightSide
        CompSetting.SillO = -gBOMSettings.Coping_Offset.Sill

        Dim CompLengths As CompSegment() = CalcCompLengths(oCompSegments, CompSetting)

        GlassWidth = CompLengths(0).OAWidth
        GlassHeight = CompLengths(0).OAHeight

    End Select

    ' Start coordinates at or below zero are replaced with 0.00001. A start of 0 from End_Of_Bar
    ' therefore becomes 0.00001.
    If GlassStartY <= 0 Then GlassStartY = 0.00001
    If GlassStartX <= 0 Then GlassStartX = 0.00001

    ' With one glass, dimensions go below and to the right. With two glasses, each lite's midpoint
    ' is compared with the other lite's start to decide whether they are stacked or side by side.
    Select Case oWindow.glass.Count
      Case 1
        HorizDimLocation = HorizontalDimLocations.Below
        VerticalDimLocation = VerticalDimLocations.Right
      Case 2
        ' This tests whether glass 0 lies wholly at lower Y than glass 1. For example, glass 0
        ' with StartY 0 and Height 20 has a midpoint of 10, which is less than glass 1's StartY of
        ' 20. In that case glass 0 gets its horizontal string Below, glass 1 gets it Above, and
        ' both get vertical strings on the Right.
        If oWindow.glass.Item(0).StartY + oWindow.glass.Item(0).Height / 2 < oWindow.glass.Item(1).StartY Then
          VerticalDimLocation = VerticalDimLocations.Right
          If oGlass Is oWindow.glass.Item(0) Then
            HorizDimLocation = HorizontalDimLocations.Below
          Else
            HorizDimLocation = HorizontalDimLocations.Above
          End If
        ElseIf oWindow.glass.Item(1).StartY + oWindow.glass.Item(1).Height / 2 < oWindow.glass.Item(0).StartY Then
          VerticalDimLocation = VerticalDimLocations.Right
          If oGlass Is oWindow.glass.Item(1) Then
            HorizDimLocation = HorizontalDimLocations.Below
          Else
            HorizDimLocation = HorizontalDimLocations.Above
          End If
        ElseIf oWindow.glass.Item(0).StartX + oWindow.glass.Item(0).Width / 2 < oWindow.glass.Item(1).StartX Then
          HorizDimLocation = HorizontalDimLocations.Below
          If oGlass Is oWindow.glass.Item(0) Then
            VerticalDimLocation = VerticalDimLocations.Left
          Else
            VerticalDimLocation = VerticalDimLocations.Right
          End If
        ElseIf oWindow.glass.Item(1).StartX + oWindow.glass.Item(1).Width / 2 < oWindow.glass.Item(0).StartX Then
          HorizDimLocation = HorizontalDimLocations.Below
          If oGlass Is oWindow.glass.Item(1) Then
            VerticalDimLocation = VerticalDimLocations.Left
          Else
            VerticalDimLocation = VerticalDimLocations.Right
          End If
        End If
      Case 3
      Case 4
    End Select

    ' Despite its name, this holds the larger of the window's width and height. For example, a 72
    ' by 48 window gives 72, so ArrowSize is 2.
    Dim dWindowWidth As Single
    If oWindow.Width > oWindow.Height Then
      dWindowWidth = oWindow.Width
    Else
      dWindowWidth = oWindow.Height
    End If

    ArrowSize = dWindowWidth / 36

    'Draw Vertical Dimensions
    Dim DimPoints() As Point
    ' The vertical string starts at the reference rectangle's start corner, on whichever side was
    ' chosen for the vertical dimensions.
    ReDim DimPoints(0)

    Dim PtStart As New Point
    If VerticalDimLocation = VerticalDimLocations.Left Then
      PtStart.X = GlassStartX
    Else
      PtStart.X = GlassStartX + GlassWidth
    End If
    PtStart.Y = GlassStartY
    DimPoints(0) = PtStart

    For iGrilleBar As Integer = 0 To UBound(GBBom)
      If GBBom(iGrilleBar).Length <= 0.0625 Then Continue For 'If its less then 1/16 inch dont draw it

      Select Case GBBom(iGrilleBar).BarType
        ' A PG bar adds a point at its EndY, or, when notches are not centred, at the Y where
        ' another bar's notch refers to this bar. That Y is the other bar's StartY plus the notch
        ' y. If several notches match, the last one found wins.
        Case GrilleBarTypes.PG
          ReDim Preserve DimPoints(UBound(DimPoints) + 1)
          Dim oPoint As New WeltaRia.Point
          If VerticalDimLocation = VerticalDimLocations.Left Then
            oPoint.X = GlassStartX
          Else
            oPoint.X = GlassStartX + GlassWidth
          End If
          If gSettings.NotchLocation = gSettings.NotchLocation.Center_Of_Bar Then
            oPoint.Y = GBBom(iGrilleBar).EndY
          Else
            For i As Integer = 0 To UBound(GBBom)
              If i <> iGrilleBar Then
                For n As Integer = 0 To GBBom(i).Notches.Count - 1
                  If GBBom(i).Notches(n).Length > 0 Then
                    If GBBom(i).Notches(n).GrilleBar Is GBBom(iGrilleBar).GrilleBar Then
                      oPoint.Y = GBBom(i).StartY + GBBom(i).Notches(n).y
                    End If
                  End If
                Next n
              End If
            Next
          End If
          DimPoints(UBound(DimPoints)) = oPoint
        ' For the double and partial circle shapes, Y is the upper crossing of the bar's circle
        ' with the glass edge: CenterY + Sqrt(R² − dx²). For example, centre X 10, radius 10 and
        ' edge X 16 give dx = −6 and Y = CenterY + 8. North facing uses the right edge and other
        ' facings use the left edge, whatever side the vertical string is on.
        Case GrilleBarTypes.GV
          Select Case oGlass.GlassShape
            Case WindowTypes.DoubleCircle, WindowTypes.DoubleEllipse, WindowTypes.DoubleHalfCircle, WindowTypes.DoubleQuarterCircle, WindowTypes.HalfRadius, WindowTypes.ThreeQuarterCircle
              ReDim Preserve DimPoints(UBound(DimPoints) + 1)
              Dim oPoint As New WeltaRia.Point
              If VerticalDimLocation = VerticalDimLocations.Left Then
                oPoint.X = GlassStartX
              Else
                oPoint.X = GlassStartX + GlassWidth
              End If
              If oWindow.Facing = FacingTypes.FacingNorth Then
                oPoint.Y = GBBom(iGrilleBar).CenterY + Math.Sqrt((GBBom(iGrilleBar).GrilleBar.Radius ^ 2) - ((GBBom(iGrilleBar).CenterX - (GlassStartX + GlassWidth)) ^ 2))
              Else
                oPoint.Y = GBBom(iGrilleBar).CenterY + Math.Sqrt((GBBom(iGrilleBar).GrilleBar.Radius ^ 2) - ((GBBom(iGrilleBar).CenterX - (GlassStartX)) ^ 2))
              End If
              DimPoints(UBound(DimPoints)) = oPoint
            ' A full-radius bar adds a point only when it touches at both ends and its DrawStartY
            ' lies more than one bar thickness above the daylight-opening start.
            Case WindowTypes.FullRadius
              If GBBom(iGrilleBar).GrilleBar.StartTouch = True And GBBom(iGrilleBar).GrilleBar.EndTouch = True Then
                If GBBom(iGrilleBar).GrilleBar.DrawStartY > oGlass.DOStartY + oWindow.Grilleapp.BarThickness Then
                  ReDim Preserve DimPoints(UBound(DimPoints) + 1)
                  Dim oPoint As New WeltaRia.Point
                  If VerticalDimLocation = VerticalDimLocations.Left Then
                    oPoint.X = GlassStartX
                  Else
                    oPoint.X = GlassStartX + GlassWidth
                  End If

                  oPoint.Y = GBBom(iGrilleBar).GrilleBar.DrawStartY
                  DimPoints(UBound(DimPoints)) = oPoint
                End If
              End If
          End Select
      End Select
    Next

    ' The string closes at the far corner on the same side, so the first and last points always
    ' bracket the bar points.
    ReDim Preserve DimPoints(UBound(DimPoints) + 1)
    Dim PtEnd As New Point
    If VerticalDimLocation = VerticalDimLocations.Left Then
      PtEnd.X = GlassStartX
    Else
      PtEnd.X = GlassStartX + GlassWidth
    End If
    PtEnd.Y = GlassStartY + GlassHeight
    DimPoints(UBound(DimPoints)) = PtEnd

    ' After sorting, the baseline offset starts at twice the arrow size. Each extension step is
    ' 1.75 arrow sizes, and iOffset keeps the starting offset for the continuous string.
    DimPoints = SortPoints(DimPoints, DimOrient.Vertical)
    Offset = 2 * ArrowSize
    ExtensLine = 1.75 * ArrowSize
    iOffset = Offset

    Dim layerContainer As ZALDETIA.Controls.RenderControl.Primes.LayerContainer

    ' This finds the smallest gap between neighbouring sorted points, starting with the pair at
    ' indexes 1 and 2. A gap of 0 leaves the tracker at 0, so the next gap found replaces it.
    Dim iSmallestDistance As Single = 0
    Dim iDistance As Single
    For i As Integer = 2 To UBound(DimPoints)
      iDistance = Math.Sqrt((DimPoints(i - 1).X - DimPoints(i).X) ^ 2 + (DimPoints(i - 1).Y - DimPoints(i).Y) ^ 2)
      If iSmallestDistance = 0 Or iSmallestDistance > iDistance Then
        iSmallestDistance = iDistance
      End If
    Next

    ' Staggering turns on when continuous dimensions are drawn and the smallest gap is under 20%
    ' of the larger window side. For example, a 60 by 40 window with a gap of 10 gives 10/60 ≈
    ' 0.167, so staggering turns on.
    Dim bDontDrawAllPointsVert As Boolean = False
    If gSettings.GrilleDimensionType = DrawingDimensionProperties.GrilleDimensionTypes.Continuous_Only Or _
      gSettings.GrilleDimensionType = DrawingDimensionProperties.GrilleDimensionTypes.Continuous_And_Baseline Then
      If oWindow.Width > oWindow.Height Then
        If iSmallestDistance / oWindow.Width < 0.2 Then
          bDontDrawAllPointsVert = True
        End If
      Else
        If iSmallestDistance / oWindow.Height < 0.2 Then
          bDontDrawAllPointsVert = True
        End If
      End If
    End If

    ' Baseline dimensions run from point 0 to each point i, and each one is pushed one extension
    ' step further out. Continuous dimensions join neighbouring points from i = 2 onward.
    For i As Integer = 1 To UBound(DimPoints)
      ' When staggering, the baseline row is pushed one extra step at i = 2 so it clears the
      ' staggered continuous row.
      If i = 2 And bDontDrawAllPointsVert = True Then
        Offset += ExtensLine
      End If
      If gSettings.GrilleDimensionType = DrawingDimensionProperties.GrilleDimensionTypes.Baseline_Only Or _
        gSettings.GrilleDimensionType = DrawingDimensionProperties.GrilleDimensionTypes.Continuous_And_Baseline Then
        Dim EndDimOffset As Single
        ' The offset is measured from DimPoints(0).X. It comes out negative on the Left side and
        ' positive on the Right side, so the dimension line always lies outside the lite.
        If VerticalDimLocation = VerticalDimLocations.Left Then
          EndDimOffset = DimPoints(0).X - GlassStartX - Offset
        Else
          EndDimOffset = GlassStartX + GlassWidth - DimPoints(0).X + Offset
        End If

        layerContainer = DrawDimension(DimPoints(0).X, DimPoints(0).Y, DimPoints(i).X, DimPoints(i).Y, EndDimOffset, DimOrient.Vertical, ArrowSize, bDimRadius, "", True)
        ' The returned primitives are copied into the shared layer and the temporary list is then
        ' emptied, so each primitive ends up only in DimensionLayer.
        If Not layerContainer Is Nothing Then
          For Each oPrime As Object In layerContainer.oPrimes
            DimensionLayer.AddPrime(oPrime)
          Next
          layerContainer.oPrimes.Clear()
        End If
        Offset += ExtensLine
      End If
      If gSettings.GrilleDimensionType = DrawingDimensionProperties.GrilleDimensionTypes.Continuous_Only Or _
        gSettings.GrilleDimensionType = DrawingDimensionProperties.GrilleDimensionTypes.Continuous_And_Baseline Then
        If i <> 1 Then
          Dim Offset2 As Single
          ' Continuous offsets always start from iOffset rather than the growing baseline offset.
          ' For example, with ArrowSize 2 on the Right side, odd i uses 4 and even i uses 4 + 3.5
          ' = 7.5 when staggered.
          If VerticalDimLocation = VerticalDimLocations.Left Then
            Offset2 = DimPoints(i - 1).X - GlassStartX - iOffset
            ' Here i/2 is floating-point division, so this comparison is true only for even i.
            If bDontDrawAllPointsVert = True And i / 2 = CInt(i / 2) Then
              Offset2 -= ExtensLine
            End If
          Else
            Offset2 = GlassStartX + GlassWidth - DimPoints(i - 1).X + iOffset
            If bDontDrawAllPointsVert = True And i / 2 = CInt(i / 2) Then
              Offset2 += ExtensLine
            End If
          End If
          layerContainer = DrawDimension(DimPoints(i - 1).X, DimPoints(i - 1).Y, DimPoints(i).X, DimPoints(i).Y, Offset2, DimOrient.Vertical, ArrowSize, bDimRadius, "", True)
          If Not layerContainer Is Nothing Then
            For Each oPrime As Object In layerContainer.oPrimes
              DimensionLayer.AddPrime(oPrime)
            Next
            layerContainer.oPrimes.Clear()
          End If
        End If
      End If
    Next

    'Draw Horizontal Dimensions
    Dim DimPoints2() As Point
    ' The horizontal string runs along the bottom edge (GlassStartY) or the top edge (GlassStartY
    ' + GlassHeight), depending on the side chosen above.
    ReDim DimPoints2(0)

    Dim PtStart2 As New Point
    PtStart2.X = GlassStartX
    If HorizDimLocation = HorizontalDimLocations.Below Then
      PtStart2.Y = GlassStartY
    Else
      PtStart2.Y = GlassStartY + GlassHeight
    End If
    DimPoints2(0) = PtStart2

    For i As Integer = 0 To UBound(GBBom)
      If GBBom(i).Length <= 0.0625 Then Continue For 'If its less then 1/16 inch don't draw it

      Select Case GBBom(i).BarType
        ' A GH bar that does not touch at its start is left out for grille pattern GPI 10, 11, 14,
        ' 1310, 1311 and 1314. It is also left out for GPI 2 when the window has either frame
        ' radius dimension.
        Case GrilleBarTypes.GH
          Dim bDrawDim As Boolean = True
          If GBBom(i).GrilleBar.StartTouch = False Then
            Select Case oWindow.Grillepattern.GPI

              Case 10, 11, 14, 1310, 1311, 1314
                bDrawDim = False
              Case 2
                If oWindow.Dimensions("Frame Radius") IsNot Nothing Or oWindow.Dimensions("Frame Minor Radius") IsNot Nothing Then
                  bDrawDim = False
                End If
            End Select
          End If
          If bDrawDim = True Then
            ReDim Preserve DimPoints2(UBound(DimPoints2) + 1)
            Dim oPoint As New WeltaRia.Point
            ' X is the bar's StartX, or the X of another bar's notch that refers to this bar. The
            ' last matching notch wins.
            If gSettings.NotchLocation = gSettings.NotchLocation.Center_Of_Bar Then
              oPoint.X = GBBom(i).StartX
            Else
              For i2 As Integer = 0 To UBound(GBBom)
                If i2 <> i Then
                  For n As Integer = 0 To GBBom(i2).Notches.Count - 1
                    If GBBom(i2).Notches(n).Length > 0 Then
                      If GBBom(i2).Notches(n).GrilleBar Is GBBom(i).GrilleBar Then
                        oPoint.X = GBBom(i2).StartX + GBBom(i2).Notches(n).x
                      End If
                    End If
                  Next n
                End If
              Next
            End If

            If HorizDimLocation = HorizontalDimLocations.Below Then
              oPoint.Y = GlassStartY
            Else
              oPoint.Y = GlassStartY + GlassHeight
            End If
            DimPoints2(UBound(DimPoints2)) = oPoint
          End If
        Case GrilleBarTypes.GV
          Dim bDrawDim As Boolean = False
          Select Case oGlass.GlassShape
            Case WindowTypes.DoubleCircle, WindowTypes.DoubleEllipse, WindowTypes.DoubleHalfCircle, WindowTypes.DoubleQuarterCircle, WindowTypes.HalfRadius, WindowTypes.ThreeQuarterCircle
              ' North facing needs the bar to touch at its end, and east facing needs it to touch
              ' at its start. Other facings add no point for these shapes.
              If oWindow.Facing = FacingTypes.FacingNorth And GBBom(i).GrilleBar.EndTouch = True Then
                bDrawDim = True
              ElseIf oWindow.Facing = FacingTypes.FacingEast And GBBom(i).GrilleBar.StartTouch Then
                bDrawDim = True
              End If
            Case WindowTypes.QuarterCircle, WindowTypes.FanTopAngle
              bDrawDim = True
            Case Else
              ' For other shapes, a bar must touch at both ends, with both draw ends within 1/16
              ' of the daylight-opening start Y. The Gothic pattern accepts a bar when only one
              ' end is that close.
              If GBBom(i).GrilleBar.StartTouch = True And GBBom(i).GrilleBar.EndTouch = True Then
                If Math.Abs(GBBom(i).GrilleBar.DrawStartY - (oGlass.DOStartY)) < 0.0625 And Math.Abs(GBBom(i).GrilleBar.DrawEndY - (oGlass.DOStartY)) < 0.0625 Then
                  bDrawDim = True
                ElseIf oWindow.Grillepattern.DisplayName = "Gothic" Then
                  If Math.Abs(GBBom(i).GrilleBar.DrawStartY - (oGlass.DOStartY)) < 0.0625 Or Math.Abs(GBBom(i).GrilleBar.DrawEndY - (oGlass.DOStartY)) < 0.0625 Then
                    bDrawDim = True
                  End If
                End If
              End If
          End Select
          If bDrawDim = True Then
            Try
              ' Each crossing X solves the bar's circle against the line Y = GlassStartY: CenterX
              ' ± Sqrt(R² − dy²). The bottom edge is used even when the points are placed on the
              ' top edge.
              Select Case oGlass.GlassShape
                Case WindowTypes.DoubleCircle, WindowTypes.DoubleEllipse, WindowTypes.DoubleHalfCircle, WindowTypes.DoubleQuarterCircle, WindowTypes.HalfRadius, WindowTypes.ThreeQuarterCircle
                  ReDim Preserve DimPoints2(UBound(DimPoints2) + 1)
                  Dim oPoint As New WeltaRia.Point
                  If HorizDimLocation = HorizontalDimLocations.Below Then
                    oPoint.Y = GlassStartY
                  Else
                    oPoint.Y = GlassStartY + GlassHeight
                  End If
                  If oWindow.Facing = FacingTypes.FacingNorth Then
                    oPoint.X = GBBom(i).CenterX - Math.Sqrt((GBBom(i).GrilleBar.Radius ^ 2) - ((GlassStartY - GBBom(i).CenterY) ^ 2))
                  Else
                    oPoint.X = GBBom(i).CenterX + Math.Sqrt((GBBom(i).GrilleBar.Radius ^ 2) - ((GlassStartY - GBBom(i).CenterY) ^ 2))
                  End If
                  DimPoints2(UBound(DimPoints2)) = oPoint

                ' Quarter circle and fan top shapes pass the earlier test but add no point here.
                Case WindowTypes.QuarterCircle, WindowTypes.FanTopAngle
                ' Both crossings are tried. For example, centre X 20, radius 10 and dy 6 give X =
                ' 12 and X = 28. Bars with six or more segments use their drawn end X values
                ' instead. A point is kept only when it lies strictly inside oGlass.StartX to
                ' StartX + Width.
                Case Else
                  Dim oPoint As New WeltaRia.Point

                  oPoint.X = GBBom(i).CenterX - Math.Sqrt((GBBom(i).GrilleBar.Radius ^ 2) - ((GlassStartY - GBBom(i).CenterY) ^ 2))
                  If (GBBom(i).GrilleBar.GrilleBarSegments.Count >= 6) Then
                    oPoint.X = GBBom(i).GrilleBar.DrawStartX
                  End If

                  If HorizDimLocation = HorizontalDimLocations.Below Then
                    oPoint.Y = GlassStartY
                  Else
                    oPoint.Y = GlassStartY + GlassHeight
                  End If
                  If oPoint.X > oGlass.StartX And oPoint.X < oGlass.StartX + oGlass.Width Then
                    ReDim Preserve DimPoints2(UBound(DimPoints2) + 1)
                    DimPoints2(UBound(DimPoints2)) = oPoint
                  End If

                  Dim oPoint2 As New WeltaRia.Point

                  oPoint2.X = GBBom(i).CenterX + Math.Sqrt((GBBom(i).GrilleBar.Radius ^ 2) - ((GlassStartY - GBBom(i).CenterY) ^ 2))
                  If (GBBom(i).GrilleBar.GrilleBarSegments.Count >= 6) Then
                    oPoint2.X = GBBom(i).GrilleBar.DrawEndX
                  End If

                  If HorizDimLocation = HorizontalDimLocations.Below Then
                    oPoint2.Y = GlassStartY
                  Else
                    oPoint2.Y = GlassStartY + GlassHeight
                  End If
                  If oPoint2.X > oGlass.StartX And oPoint2.X < oGlass.StartX + oGlass.Width Then
                    ReDim Preserve DimPoints2(UBound(DimPoints2) + 1)
                    DimPoints2(UBound(DimPoints2)) = oPoint2
                  End If
              End Select
            Catch
            End Try
          End If
      End Select
    Next


    ' The closing point is the far corner on the chosen edge, so the sorted string spans the full
    ' width.
    ReDim Preserve DimPoints2(UBound(DimPoints2) + 1)
    Dim PtEnd2 As New Point
    PtEnd2.X = GlassStartX + GlassWidth
    If HorizDimLocation = HorizontalDimLocations.Below Then
      PtEnd2.Y = GlassStartY
    Else
      PtEnd2.Y = GlassStartY + GlassHeight
    End If
    DimPoints2(UBound(DimPoints2)) = PtEnd2

    DimPoints2 = SortPoints(DimPoints2, DimOrient.Horizontal)
    ' The offsets and the smallest gap are reset for the horizontal string. The extension step is
    ' reused from the vertical pass.
    Offset = 2 * ArrowSize
    iOffset = Offset
    iSmallestDistance = 0
    For i As Integer = 2 To UBound(DimPoints2)
      iDistance = Math.Sqrt((DimPoints2(i - 1).X - DimPoints2(i).X) ^ 2 + (DimPoints2(i - 1).Y - DimPoints2(i).Y) ^ 2)
      If iSmallestDistance = 0 Or iSmallestDistance > iDistance Then
        iSmallestDistance = iDistance
      End If
    Next

    ' The same flag and the same 20% rule now control staggering of the horizontal string.
    bDontDrawAllPointsVert = False
    If gSettings.GrilleDimensionType = DrawingDimensionProperties.GrilleDimensionTypes.Continuous_Only Or _
      gSettings.GrilleDimensionType = DrawingDimensionProperties.GrilleDimensionTypes.Continuous_And_Baseline Then
      If oWindow.Width > oWindow.Height Then
        If iSmallestDistance / oWindow.Width < 0.2 Then
          bDontDrawAllPointsVert = True
        End If
      Else
        If iSmallestDistance / oWindow.Height < 0.2 Then
          bDontDrawAllPointsVert = True
        End If
      End If
    End If


    ' This mirrors the vertical loop, but with the signs reversed: Below gives positive offsets
    ' and Above gives negative ones. All horizontal points share one Y, so DimPoints2(0).Y works
    ' as the reference for every pair.
    For i As Integer = 1 To UBound(DimPoints2)
      If i = 2 And bDontDrawAllPointsVert = True Then
        Offset += ExtensLine
      End If
      If gSettings.GrilleDimensionType = DrawingDimensionProperties.GrilleDimensionTypes.Baseline_Only Or _
        gSettings.GrilleDimensionType = DrawingDimensionProperties.GrilleDimensionTypes.Continuous_And_Baseline Then
        Dim EndDimOffset As Single
        If HorizDimLocation = HorizontalDimLocations.Below Then
          EndDimOffset = DimPoints2(0).Y - GlassStartY + Offset
        Else
          EndDimOffset = GlassStartY + GlassHeight - DimPoints2(0).Y - Offset
        End If

        layerContainer = DrawDimension(DimPoints2(0).X, DimPoints2(0).Y, DimPoints2(i).X, DimPoints2(i).Y, EndDimOffset, DimOrient.Horizontal, ArrowSize, bDimRadius, "", True)
        If Not layerContainer Is Nothing Then
          For Each oPrime As Object In layerContainer.oPrimes
            DimensionLayer.AddPrime(oPrime)
          Next
          layerContainer.oPrimes.Clear()
        End If
        Offset += ExtensLine
      End If
      If gSettings.GrilleDimensionType = DrawingDimensionProperties.GrilleDimensionTypes.Continuous_Only Or _
        gSettings.GrilleDimensionType = DrawingDimensionProperties.GrilleDimensionTypes.Continuous_And_Baseline Then
        If i <> 1 Then
          Dim Offset2 As Single
          If HorizDimLocation = HorizontalDimLocations.Below Then
            Offset2 = DimPoints2(0).Y - GlassStartY + iOffset
            If bDontDrawAllPointsVert = True And i / 2 = CInt(i / 2) Then
              Offset2 += ExtensLine
            End If
          Else
            Offset2 = GlassStartY + GlassHeight - DimPoints2(0).Y - iOffset
            If bDontDrawAllPointsVert = True And i / 2 = CInt(i / 2) Then
              Offset2 -= ExtensLine
            End If
          End If
          layerContainer = DrawDimension(DimPoints2(i - 1).X, DimPoints2(i - 1).Y, DimPoints2(i).X, DimPoints2(i).Y, Offset2, DimOrient.Horizontal, ArrowSize, bDimRadius, "", True)
          If Not layerContainer Is Nothing Then
            For Each oPrime As Object In layerContainer.oPrimes
              DimensionLayer.AddPrime(oPrime)
            Next
            layerContainer.oPrimes.Clear()
          End If
        End If
      End If
    Next

    ' SkipBar is True when a bar does not touch at both ends, or when either cut angle exceeds one
    ' degree (π/180 rad). Only PG and GH bars with SkipBar True get their own length dimension.
    Dim SkipBar As Boolean
    'Draw each bar length
    For i As Integer = 0 To UBound(GBBom)
      layerContainer = Nothing
      If GBBom(i).Quantity > 0 And GBBom(i).Length > 0.0625 Then
        ' A fresh empty container per bar is kept when no dimension is drawn, so the merge step
        ' below adds nothing for that bar.
        layerContainer = New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("Grille Dimensions")

        SkipBar = False

        If GBBom(i).GrilleBar.StartTouch = True And GBBom(i).GrilleBar.EndTouch = True Then
          If Math.Abs(GBBom(i).BarCutAngle(0)) > (Math.PI / 180) Or Math.Abs(GBBom(i).BarCutAngle(1)) > (Math.PI / 180) Then
            SkipBar = True
          End If
        Else
          SkipBar = True
        End If

        Select Case GBBom(i).BarType
          Case GrilleBarTypes.PG
            If SkipBar = True Then
              ' The PG length is drawn from the end with smaller X to the end with larger X, using
              ' horizontal orientation and one extension step of offset.
              If GBBom(i).StartX < GBBom(i).EndX Then
                layerContainer = DrawDimension(GBBom(i).StartX, GBBom(i).StartY, GBBom(i).EndX, GBBom(i).EndY, _
                          ExtensLine, DimOrient.Horizontal, ArrowSize, bDimRadius, "", True)
              Else
                layerContainer = DrawDimension(GBBom(i).EndX, GBBom(i).EndY, GBBom(i).StartX, GBBom(i).StartY, _
                          ExtensLine, DimOrient.Horizontal, ArrowSize, bDimRadius, "", True)
              End If
            End If
          Case GrilleBarTypes.GH
            If SkipBar = True Then
              ' For eyebrow windows whose Lower Rectangle Pattern answer is "Yes", the dimension
              ' of a bar that touches only at its start is thrown away.
              layerContainer = DrawDimension(GBBom(i).StartX, GBBom(i).StartY, GBBom(i).EndX, GBBom(i).EndY, _
                        ExtensLine, DimOrient.Vertical, ArrowSize, bDimRadius, "", True)
              Select Case oWindow.WindowType
                Case WindowTypes.Eyebrow
                  If Not oGlass.Questions("Lower Rectangle Pattern") Is Nothing Then
                    If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                      If GBBom(i).GrilleBar.StartTouch = True And GBBom(i).GrilleBar.EndTouch = False Then
                        layerContainer.oPrimes.Clear()
                      End If
                    End If
                  End If
              End Select
            End If
          Case GrilleBarTypes.GV 'Dont do anything here it is handled from above
          Case GrilleBarTypes.Other
          ' Any other bar type gets an aligned length dimension, but only when spoke lengths are
          ' turned on. It is drawn from the end with smaller X.
          Case Else
            If gSettings.DrawSpokeLengths = True Then
              If GBBom(i).StartX < GBBom(i).EndX Then
                layerContainer = DrawDimension(GBBom(i).StartX, GBBom(i).StartY, GBBom(i).EndX, GBBom(i).EndY, _
                          ExtensLine, DimOrient.Aligned, ArrowSize, bDimRadius, "", True)
              Else
                layerContainer = DrawDimension(GBBom(i).EndX, GBBom(i).EndY, GBBom(i).StartX, GBBom(i).StartY, _
                          ExtensLine, DimOrient.Aligned, ArrowSize, bDimRadius, "", True)
              End If
            End If
        End Select
        If Not layerContainer Is Nothing Then
          For Each oPrime As Object In layerContainer.oPrimes
            DimensionLayer.AddPrime(oPrime)
          Next
          layerContainer.oPrimes.Clear()
        End If
      End If
    Next

    ' GV bars are labelled with their radius. A bar is skipped when any of its radius segments has
    ' a centre 1/32 or more away from the bar's centre.
    For i As Integer = 0 To UBound(GBBom)
      If GBBom(i).BarType = GrilleBarTypes.GV Then
        Dim bContinue As Boolean = False
        Dim oRadiusSegment As RadiusSegment
        For Each oGrilleBarSegment As ISegment In GBBom(i).GrilleBar.GrilleBarSegments
          If oGrilleBarSegment.SegmentType = SegmentTypes.Radius Then
            oRadiusSegment = oGrilleBarSegment
            If Math.Abs(oRadiusSegment.CenterX - GBBom(i).CenterX) >= 0.03125 Or _
              Math.Abs(oRadiusSegment.CenterY - GBBom(i).CenterY) >= 0.03125 Then
              bContinue = True
              Exit For
            End If
          End If
        Next
        If bContinue = False Then
          Dim StartAngle As Single = 0
          For Each oGrilleBarSegment As ISegment In GBBom(i).GrilleBar.GrilleBarSegments
            If oGrilleBarSegment.SegmentType = SegmentTypes.Radius Then
              oRadiusSegment = oGrilleBarSegment
              ' The first radius segment whose radius reaches OSRadius, within 0.0001, sets the
              ' label angle.
              If oRadiusSegment.Radius >= GBBom(i).OSRadius - 0.0001 Then
                ' Multiplication and division bind left to right, so this is StartAngle plus a
                ' third of EndAngle. For example, 0.5 and 1.5 give 1.0.
                StartAngle = oRadiusSegment.StartAngle + oRadiusSegment.EndAngle * 1 / 3
                Exit For
              End If
            End If
          Next
          ' No label is drawn when the angle is 0 or negative, which includes the case where no
          ' segment matched.
          If StartAngle > 0 And Not oRadiusSegment Is Nothing Then
            ' A leader runs along that angle from 4 arrow sizes outside the arc to 1.5 arrow sizes
            ' outside it. The text is "R" followed by the radius rounded to three places; for
            ' example, 12.34567 gives R12.346.
            Dim TextStartPointX As Single = oRadiusSegment.CenterX + (oRadiusSegment.Radius + 4 * ArrowSize) * Math.Cos(StartAngle)
            Dim TextStartPointY As Single = oRadiusSegment.CenterY + (oRadiusSegment.Radius + 4 * ArrowSize) * Math.Sin(StartAngle)
            Dim TextEndPointX As Single = oRadiusSegment.CenterX + (oRadiusSegment.Radius + 1.5 * ArrowSize) * Math.Cos(StartAngle)
            Dim TextEndPointY As Single = oRadiusSegment.CenterY + (oRadiusSegment.Radius + 1.5 * ArrowSize) * Math.Sin(StartAngle)
            layerContainer = DrawDimension(TextStartPointX, TextStartPointY, TextEndPointX, TextEndPointY, 0, DimOrient.Aligned, ArrowSize, False, "R" & Math.Round(oRadiusSegment.Radius, 3), False)
            If Not layerContainer Is Nothing Then
              For Each oPrime As Object In layerContainer.oPrimes
                DimensionLayer.AddPrime(oPrime)
              Next
              layerContainer.oPrimes.Clear()
            End If
          End If
        End If
      End If
    Next

    ' The layer is added to the window only when at least one primitive was collected.
    If DimensionLayer.oPrimes.Count > 0 Then
      oWindow.oPC.oLayers.Add(DimensionLayer)
    End If


  End Sub

#End Region

End Class
