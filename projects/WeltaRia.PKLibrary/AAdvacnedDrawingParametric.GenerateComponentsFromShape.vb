' Rebuilds the outline of a drawing parametric as an ordered list of line and arc components in
' oComponents, for whichever ExtendedShapes value is passed in. It first checks that every
' measurement the shape needs has a value, gives OnDefaultPropertyRequested one chance to fill any
' gaps, and gives up with False if values are still missing. Simple outlines are built inline from
' StartX, StartY, Width, Height, ShortSide, HeadLength, Radius and Facing. They are laid out as
' chains where each edge begins where the previous one ended, and most return to their first
' point. The compound shapes are handed to the GC_ helper methods. For every handled shape,
' RecalcuatePropertiesFromComponents then runs on the finished list.
Imports System.ComponentModel

Partial Public MustInherit Class AAdvacnedDrawingParametric
    Inherits ASerializableADP
    Implements IAdvancedDrawingParametric
    Implements INotifyPropertyChanged



#Region "MethodsRelatingToCreateGeometricLinesFromValues"


    ''' <summary>
    ''' Generates the geometric lines in the <see cref="oComponents"/> property
    ''' from the basic shape and overall data fields of the shape.
    ''' </summary>
    ''' <param name="SourceShape">The <see cref="ExtendedShapes">Shape</see>
    ''' for which geometric lines will be generated.</param>
    ''' <returns>False if there was an error in the generation process, True if
    ''' processing was completed with no errors</returns>
    ''' <remarks>Creates the basic set of lines for generating
    ''' the arch base shapes. When the lines have been created the
    ''' <see cref="Width">Width</see>, <see cref="Height">Height</see>, 
    ''' <see cref="StartX">StartX</see>, and <see cref="StartY">StartY</see> 
    ''' properties are recalculated from the components in the 
    ''' <see cref="oComponents">Components</see> property</remarks>
    Public Overridable Function GenerateComponentsFromShape(ByVal SourceShape As ExtendedShapes) As Boolean Implements IAdvancedDrawingParametric.GenerateComponentsFromShape
        ' Only the GC_ helper branches overwrite this flag, so every inline shape below returns
        ' True once it has been built.
        Dim bReturnVal As Boolean = True
        ' Clearing happens before validation. On the early False returns below the list is
        ' therefore left empty, and RecalcuatePropertiesFromComponents is not called for it.
        oComponents.Clear()
        'Pre-process to get known dimensions
        Dim oMeasurementTypeList As List(Of ExtendedMeasurementTypes) = GetMeasurementTypesForShape(SourceShape)
        ' The CType needs GetUnavailableDimensionsList to hand back an actual List(Of
        ' ExtendedMeasurementTypes); any other collection type would make the conversion throw.
        ' The result holds the types from oMeasurementTypeList that still have no usable value.
        Dim oMissingMeasurementTypeList As List(Of ExtendedMeasurementTypes) =
                CType(GetUnavailableDimensionsList(oMeasurementTypeList), List(Of ExtendedMeasurementTypes))
        If oMissingMeasurementTypeList.Count > 0 Then
            ' The missing types are passed as an array so that whatever handles the request can
            ' supply defaults for exactly those measurements.
            OnDefaultPropertyRequested(oMissingMeasurementTypeList.ToArray())
            ' The check is repeated against the same required types rather than the old missing
            ' list, so values filled in by the request drop out of the new list.
            oMissingMeasurementTypeList = CType(GetUnavailableDimensionsList(oMeasurementTypeList), List(Of ExtendedMeasurementTypes))
            ' A second shortfall is final: there is no further retry, and no partial outline is
            ' built from incomplete dimensions.
            If oMissingMeasurementTypeList.Count > 0 Then
                Return False
            End If
        End If
        ' In every inline branch the sill edges lie at StartY and the head edges reach up to
        ' StartY + Height. Points are therefore built by adding offsets to StartX and StartY,
        ' never by subtracting.
        Select Case SourceShape
            ' Both rectangle types share one outline of four edges in the order LeftSide, Head,
            ' RightSide, Sill. The order starts and ends at (StartX, StartY), so the loop closes
            ' exactly.
            Case ExtendedShapes.Rectangle, ExtendedShapes.StandardRect
                'generate lines from corner points
                oComponents.Add(New LineComponent(New PointD(StartX, StartY),
                                                      New PointD(StartX, StartY + Height), ComponentLocations.LeftSide, False))
                ' The start is copied from the previous edge's EndPoint. The end X is StartX +
                ' (Width - (prevEndX - StartX)), and because the left side ends at X = StartX this
                ' reduces to StartX + Width. For example, StartX 10 and Width 50 give 10 + (50 -
                ' 0) = 60.
                oComponents.Add(New LineComponent(
                      New PointD(oComponents.Item(oComponents.Count - 1).EndPoint.X, oComponents.Item(oComponents.Count - 1).EndPoint.Y),
                      New PointD(StartX + (Width - (oComponents.Item(oComponents.Count - 1).EndPoint.X - StartX)), StartY + Height),
                      ComponentLocations.Head, False))
                ' This edge runs from the top-right corner straight down to (StartX + Width,
                ' StartY).
                oComponents.Add(New LineComponent(New PointD(oComponents.Item(oComponents.Count - 1).EndPoint.X, oComponents.Item(oComponents.Count - 1).EndPoint.Y),
                                                  New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
                ' The sill goes back to the first edge's start point, which closes the rectangle.
                oComponents.Add(New LineComponent(New PointD(oComponents.Item(oComponents.Count - 1).EndPoint.X, oComponents.Item(oComponents.Count - 1).EndPoint.Y),
                                                  New PointD(StartX, StartY),
                                                  ComponentLocations.Sill, False))
            Case ExtendedShapes.RightTriangle
                ' Only Right and Left are handled. Any other Facing value adds no components, yet
                ' the method still recalculates and returns True.
                Select Case Facing
                    Case FacingTypes.Right
                        ' For a right-facing triangle the sloped Head rises from the origin to the
                        ' top-right corner. Width 40 and Height 30 at the origin give points
                        ' (0,0), (40,30), (40,0), (0,0).
                        oComponents.Add(New LineComponent(New PointD(StartX, StartY),
                                                          New PointD(StartX + Width, StartY + Height),
                                                          ComponentLocations.Head, False))
                        ' Here the previous component is passed in place of a start point, so this
                        ' edge is tied to the end of the one before it and no coordinates are
                        ' repeated.
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX + Width, StartY),
                                                          ComponentLocations.RightSide, False))
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX, StartY),
                                                          ComponentLocations.Sill, False))
                    ' The left-facing triangle is the mirror image. A vertical LeftSide rises to
                    ' full Height, and the sloped Head descends to (StartX + Width, StartY), so
                    ' the right angle sits at the origin.
                    Case FacingTypes.Left
                        oComponents.Add(New LineComponent(New PointD(StartX, StartY),
                                                        New PointD(StartX, StartY + Height),
                                                        ComponentLocations.LeftSide, False))
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX + Width, StartY),
                                                          ComponentLocations.Head, False))
                        ' The sill goes from the Head's end back to (StartX, StartY), giving three
                        ' edges in all.
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX, StartY),
                                                          ComponentLocations.Sill, False))

                End Select
            ' The apex sits halfway across. Width 60 and Height 40 at the origin give (0,0),
            ' (30,40), (60,0), then back to (0,0), labelled LeftHead, RightHead and Sill.
            Case ExtendedShapes.IsoscelesTriangle
                'generate lines from corner points
                oComponents.Add(New LineComponent(New PointD(StartX, StartY),
                                                  New PointD(StartX + Width / 2, StartY + Height),
                                                  ComponentLocations.LeftHead, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + Width, StartY),
                                                  ComponentLocations.RightHead, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX, StartY),
                                                  ComponentLocations.Sill, False))
            ' ShortSide is the height of the lower vertical side, and Height is the top of the
            ' slope. Right facing with Width 100, Height 80 and ShortSide 30 gives (0,0), (0,30),
            ' (100,80), (100,0), (0,0).
            Case ExtendedShapes.ExtendedRightTriangle
                Select Case Facing
                    Case FacingTypes.Right
                        oComponents.Add(New LineComponent(New PointD(StartX, StartY),
                                                          New PointD(StartX, StartY + ShortSide),
                                                          ComponentLocations.LeftSide, False))
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX + Width, StartY + Height),
                                                          ComponentLocations.Head, False))
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX + Width, StartY),
                                                          ComponentLocations.RightSide, False))
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX, StartY),
                                                          ComponentLocations.Sill, False))
                    ' Left facing swaps the two side heights: the left side is full Height and the
                    ' slope falls to ShortSide on the right. With the same numbers this gives
                    ' (0,0), (0,80), (100,30), (100,0), (0,0).
                    Case FacingTypes.Left
                        oComponents.Add(New LineComponent(New PointD(StartX, StartY),
                                                          New PointD(StartX, StartY + Height),
                                                          ComponentLocations.LeftSide, False))
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX + Width, StartY + ShortSide),
                                                          ComponentLocations.Head, False))
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX + Width, StartY),
                                                          ComponentLocations.RightSide, False))
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX, StartY),
                                                          ComponentLocations.Sill, False))
                End Select
            ' This is a five-edge outline, with both vertical sides at ShortSide and the apex at
            ' mid-width at full Height. Width 60, Height 50 and ShortSide 20 give (0,0), (0,20),
            ' (30,50), (60,20), (60,0).
            Case ExtendedShapes.ExtendedIsoscelesTriangle
                'generate lines from corner points
                oComponents.Add(New LineComponent(New PointD(StartX, StartY),
                                                  New PointD(StartX, StartY + ShortSide),
                                                  ComponentLocations.LeftSide, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + Width / 2, StartY + Height),
                                                  ComponentLocations.LeftHead, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + Width, StartY + ShortSide),
                                                  ComponentLocations.RightHead, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + Width, StartY),
                                                  ComponentLocations.RightSide, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX, StartY),
                                                  ComponentLocations.Sill, False))
            ' HeadLength is the length of the flat top edge, measured back from the high side.
            ' Right facing with Width 100, Height 80, ShortSide 30 and HeadLength 60 gives (0,0),
            ' (0,30), (40,80), (100,80), (100,0), (0,0).
            Case ExtendedShapes.ClippedCorner
                Select Case Facing
                    Case FacingTypes.Right
                        oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + ShortSide), ComponentLocations.LeftSide, False))
                        oComponents.Add(New LineComponent(oComponents.Item(oComponents.Count - 1),
                                                          New PointD(StartX + (Width - HeadLength), StartY + Height), ComponentLocations.LeftHead, False))
                        oComponents.Add(New LineComponent(oComponents.Item(oComponents.Count - 1),
                                                          New PointD(StartX + Width, StartY + Height), ComponentLocations.Head, False))
                        oComponents.Add(New LineComponent(oComponents.Item(oComponents.Count - 1),
                                                                              New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
                        oComponents.Add(New LineComponent(oComponents.Item(oComponents.Count - 1),
                                                          New PointD(StartX, StartY), ComponentLocations.Sill, False))
                    ' In the left-facing version the flat Head runs from the left corner to X =
                    ' StartX + HeadLength, and the clipped RightHead drops to ShortSide. With the
                    ' numbers above it gives (0,0), (0,80), (60,80), (100,30), (100,0).
                    Case FacingTypes.Left
                        oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + Height), ComponentLocations.LeftSide, False))
                        oComponents.Add(New LineComponent(oComponents.Item(oComponents.Count - 1),
                                                          New PointD(StartX + HeadLength, StartY + Height), ComponentLocations.Head, False))
                        oComponents.Add(New LineComponent(oComponents.Item(oComponents.Count - 1),
                                                          New PointD(StartX + Width, StartY + ShortSide), ComponentLocations.RightHead, False))
                        oComponents.Add(New LineComponent(oComponents.Item(oComponents.Count - 1),
                                                                              New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
                        oComponents.Add(New LineComponent(oComponents.Item(oComponents.Count - 1),
                                                          New PointD(StartX, StartY), ComponentLocations.Sill, False))
                End Select
            ' The width not taken by HeadLength is split evenly between the two clipped corners.
            ' Width 100 and HeadLength 60 put the flat head from X = 20 to X = 80, with both sides
            ' rising to ShortSide.
            Case ExtendedShapes.DoubleClippedCorner
                'generate lines from corner points
                oComponents.Add(New LineComponent(New PointD(StartX, StartY), New PointD(StartX, StartY + ShortSide), ComponentLocations.LeftSide, False))
                oComponents.Add(New LineComponent(oComponents.Item(oComponents.Count - 1),
                                                  New PointD(StartX + (Width - HeadLength) / 2, StartY + Height), ComponentLocations.LeftHead, False))
                oComponents.Add(New LineComponent(oComponents.Item(oComponents.Count - 1),
                                                  New PointD(StartX + Width - (Width - HeadLength) / 2, StartY + Height), ComponentLocations.Head, False))
                oComponents.Add(New LineComponent(oComponents.Item(oComponents.Count - 1),
                                                  New PointD(StartX + Width, StartY + ShortSide), ComponentLocations.RightHead, False))
                oComponents.Add(New LineComponent(oComponents.Item(oComponents.Count - 1),
                                                  New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
                oComponents.Add(New LineComponent(oComponents.Item(oComponents.Count - 1),
                                                  New PointD(StartX, StartY), ComponentLocations.Sill, False))
            Case ExtendedShapes.Hexagon
                ' The horizontal inset of the sloping edges is half the height times tan(π/6).
                ' Height 100 gives 50 × 0.5774 ≈ 28.87, so the left and right points sit at
                ' mid-height, and the top and bottom edges start 28.87 in from each side.
                Dim dHexToLeftXFromCentre As Double = (Height / 2) * Math.Tan(Math.PI / 6)
                'generate lines from corner points
                oComponents.Add(New LineComponent(New PointD(StartX + dHexToLeftXFromCentre, StartY),
                                                  New PointD(StartX, StartY + Height / 2), ComponentLocations.LeftSill, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + dHexToLeftXFromCentre, StartY + Height),
                                                  ComponentLocations.LeftHead, False))
                ' The X value simplifies to StartX + Width - inset. With Width 120 and an inset of
                ' 28.87, the head runs from 28.87 to 91.13, a length of 62.26.
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + dHexToLeftXFromCentre + (Width - dHexToLeftXFromCentre * 2), StartY + Height),
                                                  ComponentLocations.Head, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + Width, StartY + Height / 2),
                                                  ComponentLocations.RightHead, False))
                ' The RightSill slopes down from the mid-height right point to the bottom edge, at
                ' the same inset from the right side.
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + Width - dHexToLeftXFromCentre, StartY), ComponentLocations.RightSill, False))
                ' The bottom edge closes the hexagon back at the first edge's start point, giving
                ' six edges in all.
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + dHexToLeftXFromCentre, StartY), ComponentLocations.Sill, False))
            Case ExtendedShapes.Octagon
                'LeftSill and Sill will both be constructed as single (45 degree angles) 
                Dim dCornerNotchActual As Double
                Dim dMainMaxDimensionActual As Double
                Dim dCornerOffsetFromRectCornerActual As Double
                ' The shorter of Width and Height decides the corner size. The extra length of the
                ' longer dimension is added to the straight edges running along it, so the
                ' diagonal corners stay the same size on both branches.
                If Height >= Width Then
                    ' For Width = Height = 100 the notch is 100 × tan(0.39269908175) ≈ 41.42, the
                    ' vertical edges are also ≈ 41.42, and the corner offset is (100 − 41.42) / 2
                    ' ≈ 29.29. As a check, 29.29 + 41.42 + 29.29 = 100.
                    dCornerNotchActual = Width * Math.Tan(0.39269908175)
                    dMainMaxDimensionActual = dCornerNotchActual + 0 + Height - Width
                    dCornerOffsetFromRectCornerActual = (Width - dCornerNotchActual) / 2
                Else
                    ' For Width 150 and Height 100 the vertical edges are ≈ 41.42 and the offset
                    ' is (100 − 41.42) / 2 ≈ 29.29. The head and sill then run from 29.29 to 150 −
                    ' 29.29 = 120.71.
                    dMainMaxDimensionActual = Height * Math.Tan(0.39269908175)
                    dCornerNotchActual = dMainMaxDimensionActual + 0 + Width - Height
                    dCornerOffsetFromRectCornerActual = (Height - dMainMaxDimensionActual) / 2
                End If
                'generate lines from corner points
                oComponents.Add(New LineComponent(New PointD(StartX + dCornerOffsetFromRectCornerActual, StartY),
                                                  New PointD(StartX, StartY + dCornerOffsetFromRectCornerActual), ComponentLocations.LeftSill, False))
                ' The left side rises from the offset to offset plus the vertical edge length. In
                ' the square case that is 29.29 to 70.71, leaving a 29.29 rise for the diagonal to
                ' reach Height.
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX, StartY + dCornerOffsetFromRectCornerActual + dMainMaxDimensionActual), ComponentLocations.LeftSide, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + dCornerOffsetFromRectCornerActual, StartY + Height), ComponentLocations.LeftHead, False))
                ' The head end X simplifies to StartX + Width − offset, which mirrors the start of
                ' the LeftHead diagonal.
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + dCornerOffsetFromRectCornerActual + (Width - dCornerOffsetFromRectCornerActual * 2), StartY + Height), ComponentLocations.Head, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + Width, StartY + dCornerOffsetFromRectCornerActual + dMainMaxDimensionActual), ComponentLocations.RightHead, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + Width, StartY + dCornerOffsetFromRectCornerActual), ComponentLocations.RightSide, False))
                ' This sill-side diagonal ends at the same X as the head's end, so the bottom and
                ' top straight edges line up vertically.
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + dCornerOffsetFromRectCornerActual + (Width - dCornerOffsetFromRectCornerActual * 2), StartY), ComponentLocations.RightSill, False))
                ' The last edge returns to the octagon's first point, one offset in from StartX
                ' along StartY, giving eight edges in all.
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + dCornerOffsetFromRectCornerActual, StartY), ComponentLocations.Sill, False))
            ' The four points are the midpoints of the bounding box's sides. Width 80 and Height
            ' 60 give (0,30), (40,60), (80,30), (40,0), then back to (0,30).
            Case ExtendedShapes.Diamond
                'generate lines from corner points
                oComponents.Add(New LineComponent(New PointD(StartX, StartY + Height / 2), New PointD(StartX + Width / 2, StartY + Height), ComponentLocations.LeftHead, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + Width, StartY + Height / 2), ComponentLocations.RightHead, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + Width / 2, StartY), ComponentLocations.RightSill, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX, StartY + Height / 2), ComponentLocations.LeftSill, False))
            ' The arc is computed between the two bottom corners with the given Radius, so Width
            ' must not exceed twice Radius for an arc through both points to exist. Only the arc
            ' and one sill edge are produced.
            Case ExtendedShapes.HalfRound, ExtendedShapes.Eyebrow
                Dim oTopRadius As New RadiusComponent(ComponentLocations.Head)
                oTopRadius.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width, StartY),
                                                                      New PointD(StartX, StartY), Radius)
                oTopRadius = oTopRadius.GenerateReverseLine 'Reverse makes it intuitive that this is the 'head'.
                oComponents.Add(oTopRadius)
                ' The sill is chained from the reversed arc and ends at (StartX, StartY). It
                ' closes the outline only if the reversal leaves the arc ending at the right-hand
                ' corner.
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX, StartY), ComponentLocations.Sill, False))

            ' This is the same arc as the half round, raised to ShortSide with vertical sides
            ' beneath it. Width 100 and ShortSide 20 span the arc from (0,20) to (100,20) over a
            ' rectangle 20 high.
            Case ExtendedShapes.ExtendedHalfRound, ExtendedShapes.ExtendedEyebrow
                oComponents.Add(New LineComponent(New PointD(StartX, StartY),
                                                  New PointD(StartX, StartY + ShortSide), ComponentLocations.LeftSide, False))
                Dim oTopRadius As New RadiusComponent(ComponentLocations.Head)
                oTopRadius.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width, StartY + ShortSide),
                                                                      New PointD(StartX, StartY + ShortSide), Radius)
                oTopRadius = oTopRadius.GenerateReverseLine 'Reverse makes it intuitive that this is the 'head'.
                oComponents.Add(oTopRadius)
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX, StartY), ComponentLocations.Sill, False))
            Case ExtendedShapes.QuarterRound, ExtendedShapes.QuarterEyebrow
                Select Case Facing
                    Case FacingTypes.Right
                        ' The arc spans diagonally from the bottom-left origin to the top-right
                        ' corner, so with Width = Height = Radius it describes one quarter of a
                        ' circle.
                        Dim oTopRadius As New RadiusComponent(ComponentLocations.Head)
                        oTopRadius.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width, StartY + Height),
                                                                          New PointD(StartX, StartY), Radius)
                        oTopRadius = oTopRadius.GenerateReverseLine 'Reverse makes it intuitive that this is the 'head'.
                        oComponents.Add(oTopRadius)
                        ' The right side drops from the end of the reversed arc to (StartX +
                        ' Width, StartY). That end therefore has to be the top-right corner for
                        ' the outline to stay connected.
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX, StartY), ComponentLocations.Sill, False))
                    Case FacingTypes.Left
                        ' When facing left, the vertical side is on the left at full Height, and
                        ' the arc falls from the top-left corner to the bottom-right corner.
                        oComponents.Add(New LineComponent(New PointD(StartX, StartY),
                                                          New PointD(StartX, StartY + Height), ComponentLocations.LeftSide, False))
                        Dim oTopRadius As New RadiusComponent(ComponentLocations.Head)
                        oTopRadius.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width, StartY),
                                                                          New PointD(StartX, StartY + Height), Radius)
                        oTopRadius = oTopRadius.GenerateReverseLine 'Reverse makes it intuitive that this is the 'head'.
                        oComponents.Add(oTopRadius)
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX, StartY), ComponentLocations.Sill, False))

                End Select
            Case ExtendedShapes.ExtendedQuarterRound, ExtendedShapes.ExtendedQuarterEyebrow
                Select Case Facing
                    Case FacingTypes.Right
                        ' This is the quarter arc raised on a ShortSide left wall. It rises from
                        ' (StartX, StartY + ShortSide) to the full-Height top-right corner, and
                        ' then a full-height right side follows.
                        oComponents.Add(New LineComponent(New PointD(StartX, StartY),
                                                          New PointD(StartX, StartY + ShortSide), ComponentLocations.LeftSide, False))
                        Dim oTopRadius As New RadiusComponent(ComponentLocations.Head)
                        oTopRadius.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width, StartY + Height),
                                                                          New PointD(StartX, StartY + ShortSide), Radius)
                        oTopRadius = oTopRadius.GenerateReverseLine 'Reverse makes it intuitive that this is the 'head'.
                        oComponents.Add(oTopRadius)
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX, StartY), ComponentLocations.Sill, False))
                    Case FacingTypes.Left
                        ' Mirrored: a full-height left wall, then an arc descending to ShortSide
                        ' on the right, then a short right side down to StartY.
                        oComponents.Add(New LineComponent(New PointD(StartX, StartY),
                                                          New PointD(StartX, StartY + Height), ComponentLocations.LeftSide, False))
                        Dim oTopRadius As New RadiusComponent(ComponentLocations.Head)
                        oTopRadius.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width, StartY + ShortSide),
                                                                          New PointD(StartX, StartY + Height), Radius)
                        oTopRadius = oTopRadius.GenerateReverseLine 'Reverse makes it intuitive that this is the 'head'.
                        oComponents.Add(oTopRadius)
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
                        oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                          New PointD(StartX, StartY), ComponentLocations.Sill, False))

                End Select
            ' Two arcs of the same Radius meet at the apex (StartX + Width / 2, StartY + Height).
            ' Each is computed from one base corner to the apex and then reversed. Both are
            ' labelled Head, and the sill closes the point.
            Case ExtendedShapes.GothicEyebrow
                'start & end points are properly left intact for this shape
                'generate lines from corner points
                Dim oRightRadius As New RadiusComponent(ComponentLocations.Head)
                oRightRadius.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width / 2, StartY + Height),
                                                                    New PointD(StartX, StartY), Radius)
                oRightRadius = oRightRadius.GenerateReverseLine
                oComponents.Add(oRightRadius)
                Dim oLeftRadius As New RadiusComponent(ComponentLocations.Head)
                ' The second arc runs between the right base corner and the apex. After reversal
                ' it is the last arc in the list, so the following sill is chained to it.
                oLeftRadius.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width, StartY),
                                                                   New PointD(StartX + Width / 2, StartY + Height), Radius)
                oLeftRadius = oLeftRadius.GenerateReverseLine
                oComponents.Add(oLeftRadius)
                ' The sill is chained from the second arc and returns to (StartX, StartY), giving
                ' three components in all.
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX, StartY), ComponentLocations.Sill, False))
            ' This is the gothic point raised on vertical sides of ShortSide. Both arcs use
            ' ShortSide as their base level, and the apex stays at full Height.
            Case ExtendedShapes.ExtendedGothicEyebrow
                oComponents.Add(New LineComponent(New PointD(StartX, StartY),
                                                  New PointD(StartX, StartY + ShortSide), ComponentLocations.LeftSide, False))
                Dim oLeftRadius As New RadiusComponent(ComponentLocations.Head)
                oLeftRadius.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width / 2, StartY + Height),
                                                                   New PointD(StartX, StartY + ShortSide), Radius)
                oLeftRadius = oLeftRadius.GenerateReverseLine
                oComponents.Add(oLeftRadius)
                Dim oRightRadius As New RadiusComponent(ComponentLocations.Head)
                oRightRadius.CalculateFromStartPointEndPointRadius(New PointD(StartX + Width, StartY + ShortSide),
                                                                           New PointD(StartX + Width / 2, StartY + Height), Radius)
                oRightRadius = oRightRadius.GenerateReverseLine
                oComponents.Add(oRightRadius)
                ' The right side starts from the second arc's end and drops to StartY, and then
                ' the sill closes the outline.
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX, StartY), ComponentLocations.Sill, False))

            ' A full circle is a single arc component. Its size comes from Radius alone; Width and
            ' Height are not used when it is built.
            Case ExtendedShapes.FullCircle
                Dim oRadius As New RadiusComponent(ComponentLocations.Head)
                ' With Radius 25 and a start of (0,0) the point assigned here is (25,25). A circle
                ' of that radius about it spans 0 to 50 on both axes.
                oRadius.BrabeRen = New PointD(StartX + Radius, StartY + Radius)
                oRadius.Radius = Radius
                oRadius.StartAngle = 0
                ' A sweep from 0 to 2π covers the whole circle, so no closing line is needed.
                oRadius.EndAngle = 2 * Math.PI
                oRadius = oRadius.GenerateReverseLine  'Create the Reverse Line
                oComponents.Add(oRadius)

            ' Both vertical sides run to full Height, and the arc joins their tops. Unlike the
            ' other arcs it is not reversed, so it is stored running from the top-left to the
            ' top-right, which is the point where the chained right side begins.
            Case ExtendedShapes.ExtendedInverseEyebrow
                oComponents.Add(New LineComponent(New PointD(StartX, StartY),
                                                  New PointD(StartX, StartY + Height), ComponentLocations.LeftSide, False))
                Dim oRadius As New RadiusComponent(ComponentLocations.Head)
                oRadius.CalculateFromStartPointEndPointRadius(New PointD(StartX, StartY + Height),
                                                               New PointD(StartX + Width, StartY + Height), Radius)
                oComponents.Add(oRadius)
                ' The right side is chained from the unreversed arc's end, (StartX + Width, StartY
                ' + Height), and drops to StartY.
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
                oComponents.Add(New LineComponent(oComponents(oComponents.Count - 1),
                                                  New PointD(StartX, StartY), ComponentLocations.Sill, False))

            ' This computes sqrt((2R)² − (Width/2)²) by way of cos(asin). Width 100 and Radius 40
            ' give asin(0.625) ≈ 0.675, cos ≈ 0.781, and × 80 ≈ 62.45. If Width / 2 exceeds 2R,
            ' Math.Asin returns NaN.
            Case ExtendedShapes.ExtendedOgeeEyebrow
                '2 x radii, common point that the 2 radii start/stop at, the apex of the arc.
                Dim dFromRadiusStartXToApexBase As Double = Math.Cos(Math.Asin((Width / 2) / (Radius + Radius))) * (Radius + Radius)
                'Centres of the arcs
                Dim oPt1 As New PointD(StartX, StartY + ShortSide + Radius)
                ' This point lies Width/2 across and 62.45 below the side centres, so its distance
                ' from each is sqrt(50² + 62.45²) = 80 = 2R. Three circles of radius R about these
                ' centres therefore touch in pairs, which lets the arcs meet smoothly.
                Dim oApexBase As New PointD(StartX + Width / 2, oPt1.Y - dFromRadiusStartXToApexBase)
                Dim oPt2 As New PointD(StartX + Width, StartY + ShortSide + Radius)
                'Compute absolute directions of arc start/stops so IC can be subtly displaced from apex for straight lines to abut.
                Dim oArcStartStop1 As New VectorComponent
                Dim dAbsDir1 As Double
                ' The direction from the left centre toward the apex-base centre is where the
                ' first arc must stop. Adding π then gives the opposite direction, from the
                ' apex-base centre back toward the left centre, where the middle arc starts.
                oArcStartStop1.GenerateFromStartPointEndPoint(oPt1, oApexBase)
                dAbsDir1 = oArcStartStop1.AbsoluteDirection
                oArcStartStop1.Direction += Math.PI : Dim dAbsDir1b As Double = oArcStartStop1.AbsoluteDirection
                Dim oArcStartStop2 As New VectorComponent
                Dim dAbsDir2 As Double
                ' The same pair of directions is taken for the right centre. dAbsDir2b is where
                ' the middle arc ends, and dAbsDir2 is where the right arc starts.
                oArcStartStop2.GenerateFromStartPointEndPoint(oPt2, oApexBase)
                dAbsDir2 = oArcStartStop2.AbsoluteDirection
                oArcStartStop2.Direction += Math.PI : Dim dAbsDir2b As Double = oArcStartStop2.AbsoluteDirection

                ' The left side ends at (StartX, StartY + ShortSide), exactly Radius below oPt1.
                ' That is the point the first arc's 1.5π angle is meant to pick out.
                oComponents.Add(New LineComponent(New PointD(StartX, StartY),
                                                  New PointD(StartX, StartY + ShortSide), ComponentLocations.LeftSide, False))
                ' The angles passed here run from 1.5π to dAbsDir1. With the usual angle
                ' convention, 1.5π points straight down from oPt1, which starts this arc at the
                ' top of the left side.
                Dim oTopRadius2 As New RadiusComponent(Radius, oPt1, 1.5 * Math.PI, dAbsDir1, ComponentLocations.Head)
                oComponents.Add(oTopRadius2)
                ' The middle arc is centred on the apex base and spans between the two reversed
                ' directions. Its ends are therefore the tangent points shared with the outer
                ' arcs.
                Dim oTopRadius3 As New RadiusComponent(Radius, oApexBase, dAbsDir1b, dAbsDir2b, ComponentLocations.Head)
                oComponents.Add(oTopRadius3)
                ' This arc mirrors the first. It starts at the tangent point and ends at 1.5π
                ' below oPt2, which is the top of the right side.
                Dim oTopRadius4 As New RadiusComponent(Radius, oPt2, dAbsDir2, 1.5 * Math.PI, ComponentLocations.Head)
                oComponents.Add(oTopRadius4)
                ' The right side is built from an explicit start point rather than chained,
                ' because it must begin at (StartX + Width, StartY + ShortSide), the point the
                ' right arc ends on.
                oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY + ShortSide),
                                                  New PointD(StartX + Width, StartY), ComponentLocations.RightSide, False))
                ' The sill is also given both of its points explicitly, from the bottom-right
                ' corner back to (StartX, StartY). This closes the ogee outline with six
                ' components.
                oComponents.Add(New LineComponent(New PointD(StartX + Width, StartY),
                                                  New PointD(StartX, StartY), ComponentLocations.Sill, False))

            Case ExtendedShapes.StandardVerticalRect
                ' From here on, each compound shape has its own GC_ method. That method is
                ' responsible for filling oComponents, and its Boolean result becomes this
                ' method's return value.
                bReturnVal = GC_StandardVerticalRect()

            Case ExtendedShapes.StandardHorizontalRect
                bReturnVal = GC_StandardHorizontalRect()

            Case ExtendedShapes.ArchOutArchIn
                bReturnVal = GC_ArchOutArchIn()

            Case ExtendedShapes.ArchOutRectIn
                bReturnVal = GC_ArchOutRectIn()

            Case ExtendedShapes.RectOutArchIn
                bReturnVal = GC_RectOutArchIn()

            Case ExtendedShapes.InvArchOutInvArchIn
                bReturnVal = GC_InvArchOutInvArchIn()

            Case ExtendedShapes.InvArchOutRectIn
                bReturnVal = GC_InvArchOutRectIn()

            Case ExtendedShapes.RectOutInvArchIn
                bReturnVal = GC_RectOutInvArchIn()

            Case ExtendedShapes.ArchOutInvArchIn
                bReturnVal = GC_ArchOutInvArchIn()

            Case ExtendedShapes.QuarterArchOutQuarterArchIn
                ' The quarter-arch and ogee families follow the same pattern. Only the helper
                ' decides which components are built and whether it succeeded.
                bReturnVal = GC_QtrArchOutQtrArchIn()

            Case ExtendedShapes.QuarterArchOutRectIn
                bReturnVal = GC_QtrArchOutRectIn()

            Case ExtendedShapes.RectOutQuarterArchIn
                bReturnVal = GC_RectOutQtrArchIn()

            Case ExtendedShapes.InvQuarterArchOutInvQuarterArchIn
                bReturnVal = GC_InvQtrArchOutInvQtrArchIn()

            Case ExtendedShapes.InvQuarterArchOutRectIn
                bReturnVal = GC_InvQtrArchOutRectIn()

            Case ExtendedShapes.RectOutInvQuarterArchIn
                bReturnVal = GC_RectOutInvQtrArchIn()

            Case ExtendedShapes.OgeeOutOgeeIn
                bReturnVal = GC_OgeeOutOgeeIn()

            Case ExtendedShapes.OgeeOutRectIn
                bReturnVal = GC_OgeeOutRectIn()

            Case ExtendedShapes.RectOutOgeeIn
                bReturnVal = GC_RectOutOgeeIn()

            Case ExtendedShapes.InvOgeeOutInvOgeeIn
                bReturnVal = GC_InvOgeeOutInvOgeeIn()

            Case ExtendedShapes.InvOgeeOutRectIn
                bReturnVal = GC_InvOgeeOutRectIn()

            Case ExtendedShapes.RectOutInvOgeeIn
                bReturnVal = GC_RectOutInvOgeeIn()

            Case ExtendedShapes.OgeeOutInvOgeeIn
                bReturnVal = GC_OgeeOutInvOgeeIn()

            Case ExtendedShapes.InvOgeeOutOgeeIn
                bReturnVal = GC_InvOgeeOutOgeeIn()

            Case ExtendedShapes.HalfOgeeOutHalfOgeeIn
                bReturnVal = GC_HalfOgeeOutHalfOgeeIn()

            Case ExtendedShapes.FrenchOgeeOutFrenchOgeeIn
                bReturnVal = GC_FrenchOgeeOutFrenchOgeeIn()

            Case ExtendedShapes.FrenchOgeeOutRectIn
                bReturnVal = GC_FrenchOgeeOutRectIn()

            Case ExtendedShapes.RectOutFrenchOgeeIn
                bReturnVal = GC_RectOutFrenchOgeeIn()

            Case ExtendedShapes.BulletRail
                ' The rail and scallop shapes likewise depend entirely on their helpers, using the
                ' same shape properties already validated above.
                bReturnVal = GC_BulletRail()

            Case ExtendedShapes.ArchDefRectOutArchDefRectIn
                bReturnVal = GC_ArchDefRectOutArchDefRectIn()

            Case ExtendedShapes.TrueCircleRail
                bReturnVal = GC_TrueCircleRail()

            Case ExtendedShapes.PeakedOutInvPeakedIn
                bReturnVal = GC_PeakedOutInvPeakedIn()

            Case ExtendedShapes.ScallopOutInvScallopIn
                bReturnVal = GC_ScallopOutInvScallopIn()

            Case ExtendedShapes.RectOutDoubleArchIn
                bReturnVal = GC_RectOutDoubleArchIn()


            Case Else
                ' An unhandled shape returns before recalculation. Because of the earlier Clear,
                ' oComponents is left empty.
                Return False

        End Select
        ' Recalculation runs for every handled shape, even when a GC_ helper reported False. It
        ' therefore works on whatever components that helper managed to add.
        RecalcuatePropertiesFromComponents()

        ' This is True for every inline shape. For delegated shapes it is whatever the helper
        ' returned.
        Return bReturnVal
    End Function
#End Region


End Class
