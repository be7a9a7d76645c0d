' Supplies the window-set geometry for corner configurations: cached attribute lookups, two-way
' syncing between per-unit frame widths and the overall side widths, conversion between side
' widths and tip-to-tip widths, and offset sets for the RO and UD edges. The width syncs work from
' the windows' "Corner Unit Location" answers, which split units into "Side 1" and "Side 2". They
' lay windows out left to right from the window set's StartX/StartY, and each window's right mulls
' push the running X forward. Offset builders start from the tip-to-tip offsets of the first
' window and then adjust them with projections and edge-angle trigonometry.
Imports System.Math, WeltaRia.PKLibrary.SharedLibrary.MathHelpers
Partial Public Class WindowDimensionLogic
  Inherits NonCS_DimensionLogic

#Region "Perform Lookup (Sets Offset Value)"

  ''' <summary>
  ''' Resolves an attribute through DataAccess, trying scopes from most to least specific, and
  ''' caches the first non-empty answer in the first window's property bag. Returns an empty string
  ''' when the window set is Nothing or has no windows. If every query comes back empty, nothing is
  ''' cached, so a later call queries again.
  ''' </summary>
  Private Function BB_PerformLookup(ByRef windowset As WeltaRia.AWindowset, ByRef OffsetName As String) As String
    Dim output As String = String.Empty
    If Not windowset Is Nothing AndAlso windowset.Windows.Count > 0 Then
      Dim LookupSeriesBackendName As String
      Dim LookupScopeName As String
      Dim LookupOffsetName As String
      ' The same detail name is passed to every query in the cascade; only the series and scope
      ' change between attempts.
      Dim LookupDetailName As String = CStr(126)
      Dim PropertyBagName As String

      With windowset.Windows(0)
        LookupSeriesBackendName = .SeriesName
        ' The most specific scope joins configuration, number wide and deflection angle with "::",
        ' for example "<config>::3::<angle>".
        LookupScopeName = .ProductConfiguration.ToString & "::" & windowset.NumberWide & "::" &
                                               BB_GetAngleofDeflection(windowset, False)
        LookupOffsetName = OffsetName

        ' The cache key is built once from the most specific scope, with no separators. A value
        ' found at a broader scope is still stored under this key, so the next call for the same
        ' window set and offset name skips the whole cascade.
        PropertyBagName = LookupSeriesBackendName & LookupScopeName & LookupOffsetName

        ' A cache hit returns at once through CStr, without touching DataAccess.
        Dim ResultObj As Object = GetPropertyBagItem(.PropertyBag, PropertyBagName)

        If ResultObj Is Nothing Then
          output = .DataAccess.LookupAttribute(LookupSeriesBackendName, LookupScopeName, LookupOffsetName, LookupDetailName)

          If String.IsNullOrEmpty(output) Then
            ' First fallback drops the deflection angle and keeps configuration::number wide.
            LookupScopeName = .ProductConfiguration.ToString & "::" & windowset.NumberWide
            output = .DataAccess.LookupAttribute(LookupSeriesBackendName, LookupScopeName, LookupOffsetName, LookupDetailName)
            If String.IsNullOrEmpty(output) Then
              LookupScopeName = .ProductConfiguration.ToString
              output = .DataAccess.LookupAttribute(LookupSeriesBackendName, LookupScopeName, LookupOffsetName, _
                                                   LookupDetailName)
              If String.IsNullOrEmpty(output) Then
                ' Falls back from the configuration to the base product type as the scope.
                LookupScopeName = .BaseProductType.ToString
                output = .DataAccess.LookupAttribute(LookupSeriesBackendName, LookupScopeName, LookupOffsetName, _
                                                     LookupDetailName)
                If String.IsNullOrEmpty(output) Then
                  ' The literal "-" scope is tried before changing the series.
                  LookupScopeName = "-"
                  output = .DataAccess.LookupAttribute(LookupSeriesBackendName, LookupScopeName, LookupOffsetName, _
                                                       LookupDetailName)
                  If String.IsNullOrEmpty(output) Then
                    ' The last attempt is the only one that changes the series; it pairs "Any"
                    ' with the bare configuration scope.
                    LookupSeriesBackendName = "Any"
                    LookupScopeName = .ProductConfiguration.ToString
                    output = .DataAccess.LookupAttribute(LookupSeriesBackendName, LookupScopeName, LookupOffsetName, _
                                                         LookupDetailName)
                  End If
                End If
              End If
            End If
          End If
          ' Only a non-empty result is cached. Otherwise execution falls through to the final
          ' Return, which passes back whatever the last query produced (empty or Nothing).
          If Not String.IsNullOrEmpty(output) Then
            SetPropertyBagItem(.PropertyBag, PropertyBagName, output)
            Return output
          End If
        Else
          Return CStr(ResultObj)
        End If
      End With
    End If
    Return output
  End Function

#End Region

  ''' <summary>
  ''' Works only for Corner configurations. It first repositions every window and its right mulls
  ''' from the window set origin. It then sets "Side 1 Width" and "Side 2 Width" to the horizontal
  ''' span of the windows assigned to each side, plus the corner frame offset. Nothing changes if
  ''' either side dimension is missing.
  ''' </summary>
  Protected Overrides Sub SyncFrameSizesToCornerUnitSideSizes(ByVal SourceWindowset As WeltaRia.AWindowset)
    If Not SourceWindowset Is Nothing Then
      Dim isSplayed As Boolean = (SourceWindowset.ProductConfiguration = ProductConfigurations.Corner)

      If isSplayed Then
        ' Despite their names, maxLeft and LeftStartX track the smallest StartX of their side;
        ' maxRight and RightStartX track the largest EndX. The extreme initial values mark "no
        ' window seen yet".
        Dim maxLeft As Single = Single.MaxValue
        Dim maxRight As Single = Single.MinValue
        Dim LeftStartX As Single = Single.MaxValue
        Dim RightStartX As Single = Single.MinValue
        Dim currentStartX, cornerUnitFrameOffset As Single
        Dim currentStartY As Single
        Dim leftSideWidth As Dimension
        Dim rightSideWidth As Dimension

        currentStartX = SourceWindowset.StartX
        currentStartY = SourceWindowset.StartY
        cornerUnitFrameOffset = Corner_ReturnOverallFrameOffsetOnCorner(SourceWindowset)

        leftSideWidth = SourceWindowset.Dimensions("Side 1 Width")
        rightSideWidth = SourceWindowset.Dimensions("Side 2 Width")

        If Not (leftSideWidth Is Nothing OrElse rightSideWidth Is Nothing) Then
          ' The layout pass must run before the span pass, because the spans read StartX/EndX
          ' values written here.
          For Each win As WeltaRia.AWindow In SourceWindowset.Windows
            'establish mull startx's and extents
            win.StartX = currentStartX

            win.StartY = currentStartY
            ' Each right mull starts at its window's EndX. The running X only moves forward, to
            ' the furthest mull end seen, and the next window starts there.
            For Each currentMull As Mull In win.RightMulls
              currentMull.StartX = win.EndX
              If currentMull.EndX > currentStartX Then currentStartX = currentMull.EndX
            Next
          Next

          For Each win As WeltaRia.AWindow In SourceWindowset.Windows
            Dim CornerUnitLocationDimension As Dimension
            CornerUnitLocationDimension = win.Dimensions("Corner Unit Location")

            If Not CornerUnitLocationDimension Is Nothing AndAlso Not CornerUnitLocationDimension.CurrentAnswer Is Nothing Then
              Select Case CornerUnitLocationDimension.CurrentAnswerBackendName
                Case "Side 1"
                  ' Example: Side 1 windows spanning 0–36 and 38–74 give maxLeft 0 and maxRight
                  ' 74. With a frame offset of 2, Side 1 Width becomes 74 - 0 + 2 = 76.
                  If win.StartX < maxLeft Then maxLeft = win.StartX
                  If win.EndX > maxRight Then maxRight = win.EndX
                Case "Side 2"
                  If win.StartX < LeftStartX Then LeftStartX = win.StartX
                  If win.EndX > RightStartX Then RightStartX = win.EndX
              End Select
            End If
          Next
          ' A sentinel still at its initial value means no window answered that side, so that
          ' side's width is left unchanged.
          If maxLeft < Single.MaxValue AndAlso maxRight > Single.MinValue Then
            leftSideWidth.Value = maxRight - maxLeft + cornerUnitFrameOffset
          End If
          If LeftStartX < Single.MaxValue AndAlso RightStartX > Single.MinValue Then
            rightSideWidth.Value = RightStartX - LeftStartX + cornerUnitFrameOffset
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Reverse of SyncFrameSizesToCornerUnitSideSizes for Corner configurations. It spreads each side
  ''' width over that side's windows and writes the result to each window's "Frame Width".
  ''' Sticky-width windows keep their widths, and the non-sticky ones share what remains. Both side
  ''' widths must be positive, and both "Number Wide" layout questions must exist.
  ''' </summary>
  Protected Overrides Sub SyncCornerUnitSideSizesToFrameSizes(ByVal SourceWindowset As WeltaRia.AWindowset)
    If Not SourceWindowset Is Nothing Then
      Dim isSplayed As Boolean = (SourceWindowset.ProductConfiguration = ProductConfigurations.Corner)

      If isSplayed Then
        Dim winSideName As String
        Dim WindowCornerUnitLocationDimension As Dimension
        Dim PieceNewWidthDimension As Dimension
        Dim currentStartX As Single
        Dim currentStartY As Single
        Dim cornerUnitFrameOffset As Single

        Dim frame1Width As Dimension
        Dim frame2Width As Dimension

        ' Starts as an empty list. A window whose location is neither side reuses the previous
        ' window's list, but the inner Select then matches no case, so nothing is added.
        Dim workingMullList As MullList = New MullList
        Dim tmpMull As Mull

        Dim cornerSide1UnitCount As Question
        Dim cornerSide2UnitCount As Question

        Dim winWidth As Single

        Dim side1Width, side2Width As Single
        Dim side1AdjWidth, side2AdjWidth As Single
        Dim NumberOfSide1Sticky, NumberOfSide2Sticky As Single
        Dim TotalSide1MullWidth, TotalSide2MullWidth As Single
        Dim TotalSide1Width, TotalSide2Width As Single
        Dim Side1NeedsUpdated, Side2NeedsUpdated As Boolean

        frame1Width = SourceWindowset.Dimensions("Side 1 Width")
        frame2Width = SourceWindowset.Dimensions("Side 2 Width")

        If Not frame1Width Is Nothing AndAlso Not frame2Width Is Nothing AndAlso
            frame1Width.Value > 0 AndAlso frame2Width.Value > 0 Then


          cornerSide1UnitCount = SourceWindowset.LayoutQuestions("Side 1 Number Wide")
          cornerSide2UnitCount = SourceWindowset.LayoutQuestions("Side 2 Number Wide")

          If Not cornerSide1UnitCount Is Nothing AndAlso Not cornerSide2UnitCount Is Nothing Then
            ' Runs at most two passes. If a pass finds that a side whose units are all sticky
            ' cannot reach the requested width, it clears StickyWidth on that side. The second
            ' pass then recomputes the totals with those units free. Totals from the last pass run
            ' feed the layout below.
            For i As Integer = 1 To 2
              side1Width = frame1Width.Value
              side2Width = frame2Width.Value
              side1AdjWidth = 0
              side2AdjWidth = 0
              TotalSide1MullWidth = 0
              TotalSide2MullWidth = 0
              TotalSide1Width = 0
              TotalSide2Width = 0
              NumberOfSide1Sticky = 0
              NumberOfSide2Sticky = 0
              currentStartX = SourceWindowset.StartX
              currentStartY = SourceWindowset.StartY
              cornerUnitFrameOffset = Corner_ReturnOverallFrameOffsetOnCorner(SourceWindowset)

              For Each window As AWindow In SourceWindowset.Windows
                WindowCornerUnitLocationDimension = window.Dimensions("Corner Unit Location")
                winSideName = If(WindowCornerUnitLocationDimension Is Nothing, String.Empty, WindowCornerUnitLocationDimension.CurrentAnswerBackendName)
                If Not WindowCornerUnitLocationDimension Is Nothing AndAlso Not WindowCornerUnitLocationDimension.CurrentAnswer Is Nothing Then
                  Select Case winSideName
                    Case "Side 1"
                      workingMullList = window.LeftMulls

                    Case "Side 2"
                      workingMullList = window.RightMulls
                  End Select

                  ' Only vertical mulls that are also in the window set's own mull list count
                  ' toward a side's mull width. Side 1 reads each window's left mulls and Side 2
                  ' reads its right mulls.
                  For Each wipMull As Mull In workingMullList
                    If wipMull.MullOrientation = MullOrientations.Vertical Then
                      Select Case WindowCornerUnitLocationDimension.CurrentAnswerBackendName
                        Case "Side 1"
                          If SourceWindowset.mulls.Contains(wipMull) Then
                            TotalSide1MullWidth = TotalSide1MullWidth + wipMull.Width
                          End If
                        Case "Side 2"
                          If SourceWindowset.mulls.Contains(wipMull) Then
                            TotalSide2MullWidth = TotalSide2MullWidth + wipMull.Width
                          End If
                      End Select
                    End If
                  Next
                End If

                Select Case winSideName
                  Case "Side 1"
                    ' TotalSide1Width sums every Side 1 window. side1AdjWidth and
                    ' NumberOfSide1Sticky sum only the sticky ones, whose widths must be
                    ' preserved.
                    TotalSide1Width = TotalSide1Width + window.Width
                    If window.StickyWidth Then
                      side1AdjWidth = side1AdjWidth + window.Width
                      NumberOfSide1Sticky = NumberOfSide1Sticky + 1
                    End If

                  Case "Side 2"
                    TotalSide2Width = TotalSide2Width + window.Width
                    If window.StickyWidth Then
                      side2AdjWidth = side2AdjWidth + window.Width
                      NumberOfSide2Sticky = NumberOfSide2Sticky + 1
                    End If
                End Select
              Next


              'adds width of corner unit frame offset
              TotalSide1Width = TotalSide1Width + TotalSide1MullWidth + cornerUnitFrameOffset
              TotalSide2Width = TotalSide2Width + TotalSide2MullWidth + cornerUnitFrameOffset

              Side1NeedsUpdated = False
              Side2NeedsUpdated = False

              ' The side needs updating only when the "Number Wide" answer equals the sticky count
              ' (no free unit left to absorb a difference) and the sticky widths plus mulls plus
              ' offset miss the side width. Example: two sticky units of 40, mulls 2 and offset 4
              ' total 86 against 100, so both are unstuck.
              If cornerSide1UnitCount.CurrentFloatValue = NumberOfSide1Sticky AndAlso _
               side1AdjWidth + TotalSide1MullWidth + cornerUnitFrameOffset <> side1Width Then

                Side1NeedsUpdated = True

              End If

              If cornerSide2UnitCount.CurrentFloatValue = NumberOfSide2Sticky AndAlso _
               side2AdjWidth + TotalSide2MullWidth + cornerUnitFrameOffset <> side2Width Then

                Side2NeedsUpdated = True

              End If

              ' When neither side needs changing, the loop exits, and the totals just computed are
              ' used as is by the layout pass.
              If Not Side1NeedsUpdated AndAlso Not Side2NeedsUpdated Then
                Exit For
              End If


              For Each win As AWindow In SourceWindowset.Windows
                WindowCornerUnitLocationDimension = win.Dimensions("Corner Unit Location")
                If Not WindowCornerUnitLocationDimension Is Nothing AndAlso Not WindowCornerUnitLocationDimension.CurrentAnswer Is Nothing Then
                  Select Case WindowCornerUnitLocationDimension.CurrentAnswerBackendName
                    Case "Side 1"
                      ' Unsticking only the affected side leaves the other side's sticky widths
                      ' intact for the second pass.
                      If Side1NeedsUpdated Then win.StickyWidth = False

                    Case "Side 2"
                      If Side2NeedsUpdated Then win.StickyWidth = False

                  End Select
                End If
              Next
            Next

            ' currentStartX/StartY still hold the window set origin from the last pass, so the
            ' layout begins there. Each window then starts where the previous right mulls ended.
            For Each win As AWindow In SourceWindowset.Windows
              win.StartX = currentStartX
              win.StartY = currentStartY
              WindowCornerUnitLocationDimension = win.Dimensions("Corner Unit Location")
              If Not WindowCornerUnitLocationDimension Is Nothing AndAlso Not WindowCornerUnitLocationDimension.CurrentAnswer Is Nothing Then
                Select Case WindowCornerUnitLocationDimension.CurrentAnswerBackendName
                  Case "Side 1"
                    ' Exact equality means the units, mulls and offset already add up to the side
                    ' width, so every unit keeps its width. Otherwise only sticky units keep
                    ' theirs.
                    If TotalSide1Width = side1Width OrElse win.StickyWidth Then
                      winWidth = win.Width
                    Else
                      ' Continuing the example after unsticking: (100 - 2 - 0 - 4) / 2 = 47 for
                      ' each Side 1 unit.
                      winWidth = GetCornerUnitWidths(side1Width, TotalSide1MullWidth, side1AdjWidth, _
           cornerSide1UnitCount.CurrentFloatValue - NumberOfSide1Sticky, cornerUnitFrameOffset)

                    End If

                  Case "Side 2"
                    If TotalSide2Width = side2Width OrElse win.StickyWidth Then
                      winWidth = win.Width
                    Else
                      winWidth = GetCornerUnitWidths(side2Width, TotalSide2MullWidth, side2AdjWidth, _
                               cornerSide2UnitCount.CurrentFloatValue - NumberOfSide2Sticky, cornerUnitFrameOffset)

                    End If
                End Select
              End If
              ' The new width is written through the "Frame Width" dimension rather than directly
              ' to the window; windows without that dimension are skipped.
              PieceNewWidthDimension = win.Dimensions("Frame Width")
              If Not PieceNewWidthDimension Is Nothing Then
                PieceNewWidthDimension.Value = winWidth
              End If
              For Each tmpMull In win.RightMulls
                tmpMull.StartX = win.EndX
                If tmpMull.EndX > currentStartX Then currentStartX = tmpMull.EndX
              Next
            Next
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Splits whatever remains of a side after mulls, sticky units and the corner frame offset
  ''' equally among the non-sticky units. Example: (100 - 2 - 30 - 4) / 2 = 32. Returns 0 when there
  ''' are no non-sticky units, so there is no division by zero.
  ''' </summary>
  Private Function GetCornerUnitWidths(ByVal OverallSideWidth As Single, _
                                          ByVal TotalMullWidth As Single, _
                                          ByVal TotalStickyWidths As Single, _
                                          ByVal NotStickyUnitCount As Single, _
                                          ByVal CornerFrameOffset As Single) As Single
    Dim returnValue As Single = 0
    If NotStickyUnitCount > 0 Then
      returnValue = (OverallSideWidth - TotalMullWidth - TotalStickyWidths - CornerFrameOffset) / NotStickyUnitCount
    End If
    Return returnValue
  End Function

  ''' <summary>
  ''' Tip-to-tip width is the side width plus both the left and right offsets, and both sides get
  ''' the same total added. Example: 60 + 1.5 + 0.5 = 62. Nothing is written unless all four
  ''' dimensions exist and both side widths are positive.
  ''' </summary>
  Public Overrides Sub SyncCornerSizesToTipToTipSizes(ByVal SourceWindowset As WeltaRia.AWindowset, ByVal SourceOffsets As OffsetSettings)
    If Not SourceWindowset Is Nothing AndAlso Not SourceOffsets Is Nothing AndAlso SourceWindowset.ProductConfiguration = ProductConfigurations.Corner Then

      Dim MultipleWide1 As Dimension = SourceWindowset.Dimensions("Side 1 Width")
      Dim MultipleWide2 As Dimension = SourceWindowset.Dimensions("Side 2 Width")
      Dim TipToTipWide1 As Dimension = SourceWindowset.Dimensions("TipToTip Side 1 Width")
      Dim TipToTipWide2 As Dimension = SourceWindowset.Dimensions("TipToTip Side 2 Width")

      If Not (MultipleWide1 Is Nothing OrElse MultipleWide2 Is Nothing OrElse TipToTipWide1 Is Nothing OrElse TipToTipWide2 Is Nothing) AndAlso _
        (MultipleWide1.Value > 0 AndAlso MultipleWide2.Value > 0) Then

        TipToTipWide1.Value = MultipleWide1.Value + CSng(SourceOffsets.LeftSideOffset) + CSng(SourceOffsets.RightSideOffset)
        TipToTipWide2.Value = MultipleWide2.Value + CSng(SourceOffsets.RightSideOffset) + CSng(SourceOffsets.LeftSideOffset)
      End If
    End If
  End Sub

  ''' <summary>
  ''' When both tip-to-tip widths are still unset (zero or below), they are first seeded from the
  ''' side widths. The side widths are then derived back from them, so a freshly seeded set
  ''' round-trips to the same side widths.
  ''' </summary>
  Public Overrides Sub SyncTipToTipSizesToCornerSizes(ByVal SourceWindowset As WeltaRia.AWindowset, ByVal SourceOffsets As OffsetSettings)
    If SourceWindowset.ProductConfiguration = ProductConfigurations.Corner Then
      Dim MultipleWide1 As Dimension = SourceWindowset.Dimensions("Side 1 Width")
      Dim MultipleWide2 As Dimension = SourceWindowset.Dimensions("Side 2 Width")
      Dim TipToTipWide1 As Dimension = SourceWindowset.Dimensions("TipToTip Side 1 Width")
      Dim TipToTipWide2 As Dimension = SourceWindowset.Dimensions("TipToTip Side 2 Width")

      If Not (MultipleWide1 Is Nothing OrElse MultipleWide2 Is Nothing OrElse TipToTipWide1 Is Nothing OrElse TipToTipWide2 Is Nothing) Then
        If TipToTipWide1.Value <= 0 AndAlso TipToTipWide2.Value <= 0 Then
          TipToTipWide1.Value = MultipleWide1.Value + CSng(SourceOffsets.LeftSideOffset) + CSng(SourceOffsets.RightSideOffset)
          TipToTipWide2.Value = MultipleWide2.Value + CSng(SourceOffsets.RightSideOffset) + CSng(SourceOffsets.LeftSideOffset)
        End If
        ' Exact inverse of SyncCornerSizesToTipToTipSizes: the same two offsets are subtracted
        ' from each tip-to-tip width.
        MultipleWide1.Value = TipToTipWide1.Value - CSng(SourceOffsets.LeftSideOffset) - CSng(SourceOffsets.RightSideOffset)
        MultipleWide2.Value = TipToTipWide2.Value - CSng(SourceOffsets.RightSideOffset) - CSng(SourceOffsets.LeftSideOffset)
      End If
    End If
  End Sub

#Region "Corner Offset Variables"
  ''' <summary>
  ''' Uses the first window's horizontal-moving-edge tip-to-tip offsets and zeroes only the right
  ''' side. An empty window set yields a default OffsetSettings.
  ''' </summary>
  Private Function Corner_ReturnOverallROOffsets(ByRef windowset As AWindowset) As OffsetSettings
    Dim output As New OffsetSettings
    If windowset.Windows.Count > 0 Then
      output = GetTipToTipOffsetsReturnValue(windowset, TipToTipTypes.HorizontalMovingEdge, windowset.Windows(0))
      output.RightSideOffset = 0
    End If

    Return output
  End Function

  ''' <summary>
  ''' Only RightSideOffset is set, to the corner frame offset; the other fields stay at their
  ''' defaults.
  ''' </summary>
  Private Function Corner_ReturnOverallFrameOffsets(ByVal windowset As AWindowset) As OffsetSettings
    Dim output As New OffsetSettings
    If windowset.Windows.Count > 0 Then

      output.RightSideOffset = Corner_ReturnOverallFrameOffsetOnCorner(windowset)
    End If
    Return output
  End Function

  ''' <summary>
  ''' Builds the UD offsets from the first window's vertical-meeting-edge tip-to-tip offsets. The
  ''' right side is replaced by the largest casing, brickmould or sill-nose projection, carried
  ''' around half the corner angle.
  ''' </summary>
  Private Function Corner_ReturnOverallUDOffsets(ByRef windowset As AWindowset) As OffsetSettings
    Dim output As New OffsetSettings
    If windowset.Windows.Count > 0 Then
      output = GetTipToTipOffsetsReturnValue(windowset, TipToTipTypes.VerticalMeetingEdge, windowset.Windows(0))

      Dim MullWidthOffset As Single = 0

      Dim projection As Single = 0

      Dim cornerangle As Single = Corner_ReturnCornerAngle(windowset) / 2 'determine corner angle in degrees

      Dim invertedConer As Boolean = Corner_ReturnIsInvertedCorner(windowset)

      Dim mullprojection As Single = BB_ReturnProjectionFromFrame_MullCasing(windowset)
      Dim brickmouldprojection As Single = BB_ReturnProjectionFromFrame_Brickmould(windowset)
      Dim sillnoseprojection As Single = BB_ReturnProjectionFromFrame_SillNosing(windowset)
      Dim projectionUsed As Single = 0

      ' The largest of the three projections is used. If all are zero or negative, projection
      ' stays 0 and so does the offset.
      projectionUsed = mullprojection

      If brickmouldprojection > projectionUsed Then projectionUsed = brickmouldprojection
      If sillnoseprojection > projectionUsed Then projectionUsed = sillnoseprojection

      If projectionUsed > 0 Then
        projection = projection + projectionUsed
      End If


      ' sin(90° - a) / sin(a) equals 1 / tan(a), so the offset is projection / tan(half corner
      ' angle). Example: a 90° corner gives a = 45°, and a projection of 1 gives an offset of 1.
      MullWidthOffset = CSng(Sin(ConvertDegreesToRadians(90 - cornerangle)) * projection / _
                  Sin(ConvertDegreesToRadians(cornerangle)))

      ' An inverted corner mirrors the geometry, so the same magnitude applies in the opposite
      ' direction.
      If invertedConer Then
        MullWidthOffset = -MullWidthOffset
      End If

      output.RightSideOffset = MullWidthOffset

    End If
    Return output
  End Function

#Region "Corner Basket Based Backbone"

  ''' <summary>
  ''' Builds the RO offsets from the first window's horizontal-moving-edge tip-to-tip offsets. It
  ''' picks one overall offset by series, deflection angle and walk-out state, applies it equally to
  ''' the left and right sides, and adds an insulated-platform amount to the bottom offset.
  ''' </summary>
  Private Function BB_ReturnOverallROOffsets(ByRef windowset As AWindowset) As OffsetSettings
    Dim output As New OffsetSettings
    If windowset.Windows.Count > 0 Then
      output = GetTipToTipOffsetsReturnValue(windowset, TipToTipTypes.HorizontalMovingEdge, windowset.Windows(0))

      Dim OverallOffset As Single = 0

      Dim SeriesName As String = windowset.Windows(0).SeriesName

      Dim NumberOfSides As Integer = CInt(BB_ReturnNumberOfSides(windowset))
      Dim AngleOfDeflection As Single = BB_GetAngleofDeflection(windowset, False)

      Dim LeftEdgeAngle As Single = BB_GetEdgeAngle(windowset, False)
      Dim RightEdgeAngle As Single = BB_GetEdgeAngle(windowset, True)

      Dim FrameDepth As Single = BB_ReturnFrameDepth(windowset)
      Dim SetBackDistance As Single = BB_ReturnSetBackDistance(windowset)
      Dim IsWalkOut As Boolean = BB_ReturnIsWalkOut(windowset)


      Dim PlatformType As String = ""
      Dim tmpWrapping As AVSAWrapping = windowset.Windows(0).ParentWrapping

      ' Without a parent wrapping, PlatformType stays empty, so the platform adjustment at the end
      ' is skipped.
      If Not IsNothing(tmpWrapping) Then
        PlatformType = GetQuestionCurrentBackEndValue(tmpWrapping, "Casing-Jambs-Trim", _
                   "Insulated Platform", True, "")

      End If

      ' Branch order matters: the series check wins over the 90° checks, and the walk-out branch
      ' at the end catches every non-90° walk-out case.
      If SeriesName = "Latitude Series" And Not IsWalkOut Then
        OverallOffset = BB_ReturnTypicalROtoBSOffset()
      ElseIf AngleOfDeflection = 90 And Not IsWalkOut Then
        OverallOffset = -FrameDepth + BB_ReturnTypicalROtoBSOffset()

      ElseIf AngleOfDeflection = 90 Then
        OverallOffset = -(FrameDepth - SetBackDistance)
      ElseIf Not IsWalkOut Then
        ' Starts from the frame depth and adds a fixed amount chosen by left edge angle, product
        ' type and series. Angles not listed, and the empty 10° case, leave the depth unchanged.
        Dim FrameDepthR180 As Single = FrameDepth

        If windowset.BaseProductType = ProductTypes.Heritage Then
          If SeriesName = "Ultra Series" Then
            Select Case LeftEdgeAngle
              Case 10
                FrameDepthR180 = FrameDepthR180 + 0.402
              Case 15
                FrameDepthR180 = FrameDepthR180 + 0.402
              Case 20
                FrameDepthR180 = FrameDepthR180 + 0.302
              Case 25
                FrameDepthR180 = FrameDepthR180 + 0.302
              Case 30
                FrameDepthR180 = FrameDepthR180 + 0.199
              Case 45
                FrameDepthR180 = FrameDepthR180 + 0.034
            End Select
          Else
            Select Case LeftEdgeAngle
              Case 10
              Case 15
                FrameDepthR180 = FrameDepthR180 + 0.031
              Case 20
                FrameDepthR180 = FrameDepthR180 + 0.131
              Case 25
                FrameDepthR180 = FrameDepthR180 + 0.13
              Case 30
                FrameDepthR180 = FrameDepthR180 + 0.09
              Case 45
                FrameDepthR180 = FrameDepthR180 + (-0.029)
            End Select

          End If

        Else
          Select Case LeftEdgeAngle
            Case 30
              FrameDepthR180 = FrameDepthR180 + (-0.827)
            Case 45
              FrameDepthR180 = FrameDepthR180 + (-0.717)

          End Select
        End If

        'need set back distance first

        Dim RSBtoWall As Single = BB_ReturnSetBackToWallDistance(windowset)
        Dim RSBHypotenuse As Single
        Dim BSDistance As Single

        ' System.Math trig functions take radians. RSBtoWall divided by the cosine gives the
        ' length along the edge, and multiplying by the sine gives the distance across it.
        RSBHypotenuse = RSBtoWall / Cos(RightEdgeAngle)

        BSDistance = RSBHypotenuse * Sin(RightEdgeAngle)

        ' When that distance covers at least the adjusted depth minus the part of the frame beyond
        ' the setback, the full adjusted depth is projected. Otherwise the distance plus the part
        ' beyond the setback is projected instead.
        If BSDistance >= FrameDepthR180 - (FrameDepth - SetBackDistance) Then
          OverallOffset = -FrameDepthR180 * Sin(RightEdgeAngle) + BB_ReturnTypicalROtoBSOffset()
        Else
          OverallOffset = -(BSDistance + (FrameDepth - SetBackDistance)) * Sin(RightEdgeAngle) + _
                              BB_ReturnTypicalROtoBSOffset()
        End If
      Else
        Dim RSBtoWall As Single
        Dim RSBtoMiddleOfCornerOpening As Single
        Dim SidingAdditionTolerance As Single
        Dim FrameDepthOffset As Single
        RSBtoWall = BB_ReturnSetBackToWallDistance(windowset)
        ' Half the left edge angle is converted from degrees before Tan. Siding thickness times
        ' that tangent extends the setback-to-wall distance to the middle of the corner opening.
        SidingAdditionTolerance = CSng(LeftEdgeAngle / 2 * (PI / 180)) 'change angle to radians
        RSBtoMiddleOfCornerOpening = RSBtoWall + Tan(SidingAdditionTolerance) * BB_ReturnSidingThickness

        OverallOffset = RSBtoMiddleOfCornerOpening * Cos(RightEdgeAngle)

        FrameDepthOffset = BB_ReturnFrameDepth(windowset) - BB_ReturnSetBackDistance(windowset) + _
        BB_ReturnSidingThickness()
        ' The depth beyond the setback, plus the siding, is projected by the right edge angle and
        ' subtracted.
        OverallOffset = OverallOffset - FrameDepthOffset * Sin(RightEdgeAngle)
      End If


      output.LeftSideOffset = OverallOffset
      output.RightSideOffset = OverallOffset


      ' Here the platform amount is added to the existing bottom offset. BB_ReturnOverallUDOffsets
      ' instead raises the bottom offset to at least that amount.
      If PlatformType = "Yes" Then
        If SeriesName = "Latitude Series" Then
          output.BottomOffset += 2.25
        ElseIf windowset.BaseProductType = ProductTypes.Heritage Then
          output.BottomOffset += 1.5625
        Else
          output.BottomOffset += 1.8125
        End If
      End If
    End If

    Return output

  End Function

  ''' <summary>
  ''' Builds the UD offsets from the first window's vertical-meeting-edge tip-to-tip offsets. Angled
  ''' corners project the chosen projection and the left-side offset through the edge angle; 90°
  ''' corners use a fixed value or the largest projection. Platform and head-board rules then adjust
  ''' the bottom and top offsets.
  ''' </summary>
  Private Function BB_ReturnOverallUDOffsets(ByRef windowset As AWindowset) As OffsetSettings
    Dim output As New OffsetSettings

    If windowset.Windows.Count > 0 Then

      ' Stays True only on the angled path where the brickmould projection is chosen. That is the
      ' only case that adds the per-side extra offset below.
      Dim ProjectAwayFromCenter As Boolean = True
      output = GetTipToTipOffsetsReturnValue(windowset, TipToTipTypes.VerticalMeetingEdge, windowset.Windows(0))

      Dim OverallOffset As Single = 0

      Dim AngleOfDeflection As Single = BB_GetAngleofDeflection(windowset, False)
      Dim EdgeAngle As Single = BB_GetEdgeAngle(windowset, True)

      Dim SeriesName As String = windowset.Windows(0).SeriesName

      Dim MullCasingprojection As Single = BB_ReturnProjectionFromFrame_MullCasing(windowset)
      Dim Brickmouldprojection As Single = BB_ReturnProjectionFromFrame_Brickmould(windowset)
      Dim SillNoseprojection As Single = BB_ReturnProjectionFromFrame_SillNosing(windowset)

      Dim ExtCasing As String = ""
      Dim HSBoardType As String = ""
      Dim PlatformType As String = ""
      Dim HSBoard As String = ""

      Dim tmpWrapping As AVSAWrapping = windowset.Windows(0).ParentWrapping

      If Not IsNothing(tmpWrapping) Then
        ExtCasing = GetQuestionCurrentBackEndValue(tmpWrapping, "Casing-Jambs-Trim", _
                   "Exterior Casing/Accessories", True, "")

        HSBoardType = GetQuestionCurrentBackEndValue(tmpWrapping, "Casing-Jambs-Trim", _
                   "Back Band", True, "")

        PlatformType = GetQuestionCurrentBackEndValue(tmpWrapping, "Casing-Jambs-Trim", _
                               "Insulated Platform", True, "")

        HSBoard = GetQuestionCurrentBackEndValue(tmpWrapping, "Casing-Jambs-Trim", _
                   "Head and Seat Board", True, "")

      End If


      If AngleOfDeflection <> 90 Then '(ie is not 90 degree)


        Dim HighestProjection As Single = 0
        Dim HsBoardOverFrame As Boolean = False

        ' VB's And does not short-circuit, so BB_ReturnIsWalkOut is called even when an earlier
        ' test already failed.
        If SeriesName = "Heritage Series" And (ExtCasing = "Standard Brickmould") And _
        Not HSBoardType.Contains("Yes") And Not BB_ReturnIsWalkOut(windowset) Then
          HsBoardOverFrame = True
        End If

        ' Sill nosing wins only when it projects further than the brickmould and the head/seat
        ' board does not sit over the frame.
        If SillNoseprojection > Brickmouldprojection And Not HsBoardOverFrame Then
          HighestProjection = SillNoseprojection


          ProjectAwayFromCenter = False

        Else
          HighestProjection = Brickmouldprojection

        End If

        ' With edge angle e, the offset is projection × sin(e) + left-side UD offset × cos(e).
        OverallOffset = OverallOffset + HighestProjection * Sin(EdgeAngle)

        Dim LeftSideUDOffset As Single = CSng(output.LeftSideOffset)

        ' A zero left-side UD offset from the tip-to-tip lookup is replaced by a fixed default
        ' chosen by base product type, but only for "Heritage Series" with a positive sill-nose
        ' projection.
        If SeriesName = "Heritage Series" And LeftSideUDOffset = 0 And SillNoseprojection > 0 Then
          If windowset.BaseProductType = ProductTypes.Heritage Then
            LeftSideUDOffset = 1.25
          Else
            LeftSideUDOffset = 1.1875
          End If

        End If

        OverallOffset = OverallOffset + LeftSideUDOffset * Cos(EdgeAngle)

      Else

        ProjectAwayFromCenter = False

        ' "Classic Series" at 90° uses a fixed offset per base product type and ignores
        ' projections.
        If SeriesName = "Classic Series" Then
          If windowset.BaseProductType = ProductTypes.Heritage Then
            OverallOffset = 0.026
          Else
            OverallOffset = 0.033
          End If
        Else

          Dim HighestProjection As Single = 0

          HighestProjection = MullCasingprojection

          If Brickmouldprojection > HighestProjection Then
            HighestProjection = Brickmouldprojection
          End If
          If SillNoseprojection > HighestProjection Then
            HighestProjection = SillNoseprojection
          End If

          ' Projections that are zero or negative leave the offset at 0.
          If HighestProjection > 0 Then
            OverallOffset = HighestProjection
          End If
        End If

      End If

      If ProjectAwayFromCenter Then
        OverallOffset += BB_ReturnAdditionalUDOffsetPerSide(windowset)
      End If

      output.LeftSideOffset = OverallOffset
      output.RightSideOffset = OverallOffset

      If PlatformType = "Yes" Then
        Dim PlatformOverallUDOffset As Single = 0


        If SeriesName = "Latitude Series" Then
          PlatformOverallUDOffset = 2.25
        ElseIf windowset.BaseProductType = ProductTypes.Heritage Then
          PlatformOverallUDOffset = 1.5625
        Else
          PlatformOverallUDOffset = 1.8125
        End If

        ' Unlike the RO offsets, the platform amount is a floor here: a larger existing bottom
        ' offset is kept.
        If output.BottomOffset < PlatformOverallUDOffset Then output.BottomOffset = PlatformOverallUDOffset

      End If


      If Not (SeriesName = "Latitude Series") And Not windowset.BaseProductType = ProductTypes.Heritage Then
        'handles top offsets

        Dim tmpOffset As Single = 0

        ' Any head-and-seat answer containing "Head", except one containing "No Head", removes
        ' 0.75 from the top.
        If HSBoard.Contains("Head") And Not HSBoard.Contains("No Head") Then
          tmpOffset += 0.75
        End If

        ' The subtraction happens only when the top offset exceeds 0.75. Example: 2 becomes 1.25,
        ' while 0.5 or exactly 0.75 stays unchanged.
        If output.TopOffset > tmpOffset Then output.TopOffset = output.TopOffset - tmpOffset
      End If

    End If

    Return output

  End Function


#End Region


#End Region
End Class
