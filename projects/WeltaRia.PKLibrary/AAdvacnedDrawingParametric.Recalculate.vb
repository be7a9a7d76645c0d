' Derives a drawing parametric's measurements from its line and radius components, manages its
' child parametrics and assigned dimensions, and raises its events. Recalculate is the entry
' point. When a shape is set, it regenerates the components from that shape through a
' GeneralShapeParametric and then rebuilds the properties. When no shape is set, it goes straight
' to RecalcuatePropertiesFromComponents, which rebuilds bounds, radii, face dimensions, facing and
' a reference point from Me.Components. Shape detection, dimension filtering and measurement-info
' lookups all read the instance's shared Shape, Components, AssignedType and MeasurementsInfo
' state. The sync event raisers read a Handled flag back from their event arguments so the caller
' learns whether a listener took over.
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.WindowClassLibrary
Imports System.ComponentModel

Partial Public MustInherit Class AAdvacnedDrawingParametric
    Inherits ASerializableADP
    Implements IAdvancedDrawingParametric
    Implements INotifyPropertyChanged

#Region "Public Functions/Subs"

#Region "Recalculation Functions"

    Public Overridable Sub Recalculate(RecalculationSource As AAdvacnedDrawingParametric, LastRecalculationSource As AAdvacnedDrawingParametric, RecalculationDirection As RecalculationDirections) Implements IAdvancedDrawingParametric.Recalculate
        ' When Shape is set, the shape drives the components: a copy of this instance tries to
        ' build components from the shape, and only on success are Me.Components replaced and the
        ' properties rebuilt. If generation returns False, the method returns with components and
        ' properties untouched, so a set shape never falls through to the component-only rebuild
        ' below.
        If Me.Shape <> ExtendedShapes.NotSpecified Then
            'First, check for a geometric shape.  If the shape is not a geometric shape, then it will return false
            Dim GeometricShapeParametric As New GeneralShapeParametric
            ' Working on a copy keeps this instance's components intact until generation is known
            ' to succeed.
            GeometricShapeParametric.CopyFromExisting(Me)
            If GeometricShapeParametric.GenerateComponentsFromShape = True Then
                Me.Components.Clear()
                ' Clearing before AddRange makes the generated set replace the old components
                ' rather than append to them.
                Me.Components.AddRange(GeometricShapeParametric.Components)
                Me.RecalcuatePropertiesFromComponents()
            End If
            ' Exiting here stops the properties being rebuilt a second time, or at all when
            ' generation failed.
            Exit Sub
        End If

        'start off with recalculating all dimensions and properties from the components
        Me.RecalcuatePropertiesFromComponents()
    End Sub

    ''' <summary>
    ''' Rebuilds every derived measurement from Me.Components in stages: reset, optional shape
    ''' detection, a bounds pass, a pass for line lengths, radii and facing votes, then derived face
    ''' values, rounding and the reference point. The Double.MaxValue/MinValue starting values mark
    ''' "nothing found", so a property is only overwritten when a qualifying component exists. With
    ''' no components, every reset property stays 0 and Facing stays NotSpecified.
    ''' HorizontalDistance and VerticalFaceDimension are not in the reset list, so they keep earlier
    ''' values when nothing qualifies.
    ''' </summary>
    Public Overridable Sub RecalcuatePropertiesFromComponents() Implements IAdvancedDrawingParametric.RecalcuatePropertiesFromComponents
        ' Zeroing first means a measurement with no matching component, such as a sill radius on a
        ' shape without sill radii, reads as 0 rather than a stale value.
        Me.StartX = 0
        Me.StartY = 0
        Me.Width = 0
        Me.Height = 0
        Me.ShortSide = 0
        Me.FaceDimension = 0
        Me.HorizontalFaceDimension = 0
        Me.HeadLength = 0
        Me.Radius = 0
        Me.MajorRadius = 0
        Me.MinorRadius = 0
        Me.HeadRadius = 0
        Me.HeadMajorRadius = 0
        Me.HeadMinorRadius = 0
        Me.SillRadius = 0
        Me.SillMajorRadius = 0
        Me.SillMinorRadius = 0
        Me.Facing = FacingTypes.NotSpecified

        'update shape first
        If Me.AutoCalculateShape = True Then
            ' Shape is detected before the passes, so the arch check near the end of this method
            ' sees the newly detected shape.
            Me.Shape = Me.RecalculateShapeFromComponents()
        End If

        'Then, iterate through all Components to determine the start X, start Y, width, and height
        'store with a maxValue so that they only get changed if less
        Dim MinimumX As Double = Double.MaxValue
        Dim MinimumY As Double = Double.MaxValue
        Dim MaximumX As Double = Double.MinValue
        Dim MaximumY As Double = Double.MinValue
        Dim MinimumLine As Double = Double.MaxValue
        Dim MinimumShortline As Double = Double.MaxValue
        Dim MinimumRadius As Double = Double.MaxValue
        Dim MaximumRadius As Double = Double.MinValue
        Dim MinimumHeadRadius As Double = Double.MaxValue
        Dim MaximumHeadRadius As Double = Double.MinValue
        Dim MinimumSillRadius As Double = Double.MaxValue
        Dim MaximumSillRadius As Double = Double.MinValue
        Dim MinimumFace As Double = Double.MaxValue
        Dim MinimumHorizontalFace As Double = Double.MaxValue
        Dim FacingDirection As FacingTypes = FacingTypes.NotSpecified
        Dim VerticalLinesCount As Integer = 0
        Dim HorizontalLinesCount As Integer = 0
        Dim BottomFacingCount As Integer = 0
        Dim TopFacingCount As Integer = 0
        ' First pass only folds each line's end points and each radius box into the extremes,
        ' giving the bounding box. Example: lines (0,0)-(10,0) and (10,0)-(10,5) give MinimumX 0,
        ' MaximumX 10, MinimumY 0 and MaximumY 5.
        For Each CurrentComponent As IComponent In Me.Components
            Select Case CurrentComponent.ComponentType
                Case ComponentTypes.Line

                    Dim TempLine As LineComponent = CType(CurrentComponent, LineComponent)
                    If CurrentComponent.StartPoint.X < MinimumX Then MinimumX = CurrentComponent.StartPoint.X
                    If CurrentComponent.EndPoint.X < MinimumX Then MinimumX = CurrentComponent.EndPoint.X

                    If CurrentComponent.StartPoint.Y < MinimumY Then MinimumY = CurrentComponent.StartPoint.Y
                    If CurrentComponent.EndPoint.Y < MinimumY Then MinimumY = CurrentComponent.EndPoint.Y

                    If CurrentComponent.StartPoint.X > MaximumX Then MaximumX = CurrentComponent.StartPoint.X
                    If CurrentComponent.EndPoint.X > MaximumX Then MaximumX = CurrentComponent.EndPoint.X

                    If CurrentComponent.StartPoint.Y > MaximumY Then MaximumY = CurrentComponent.StartPoint.Y
                    If CurrentComponent.EndPoint.Y > MaximumY Then MaximumY = CurrentComponent.EndPoint.Y

                Case ComponentTypes.Radius
                    Dim TempRadius As RadiusComponent = CType(CurrentComponent, RadiusComponent)
                    ' A radius contributes the box from GetRadiusBox rather than its end points,
                    ' so the arc's box and not just its chord sets the bounds.
                    Dim RadiusSystemDrawingBox As System.Drawing.RectangleF = TempRadius.GetRadiusBox
                    If RadiusSystemDrawingBox.Left < MinimumX Then MinimumX = RadiusSystemDrawingBox.Left
                    If RadiusSystemDrawingBox.Bottom < MinimumY Then MinimumY = RadiusSystemDrawingBox.Bottom
                    If RadiusSystemDrawingBox.Right > MaximumX Then MaximumX = RadiusSystemDrawingBox.Right
                    If RadiusSystemDrawingBox.Top > MaximumY Then MaximumY = RadiusSystemDrawingBox.Top

            End Select
        Next

        ' Start position and size are taken only when some line or radius was seen; other
        ' component types leave the markers untouched and these properties stay 0.
        If MinimumX < Double.MaxValue Then
            Me.StartX = MinimumX
        End If
        If MinimumY < Double.MaxValue Then
            Me.StartY = MinimumY
        End If

        If MinimumX < Double.MaxValue And MaximumX > Double.MinValue Then
            ' With the example above, Width = 10 - 0 = 10 and Height = 5 - 0 = 5.
            Me.Width = MaximumX - MinimumX
        End If
        If MinimumY < Double.MaxValue And MinimumY > Double.MinValue Then
            Me.Height = MaximumY - MinimumY
        End If


        'then, iterate through the components to set all other properties
        For Each CurrentComponent As IComponent In Me.Components
            ' This second pass needs the Width and Height from the first pass, so the two loops
            ' cannot be merged.
            Select Case CurrentComponent.ComponentType
                Case ComponentTypes.Line

                    Dim TempLine As LineComponent = CType(CurrentComponent, LineComponent)

                    'find the minimum line that is horizontal but not the width and that's not too small
                    If Math.Abs(CurrentComponent.StartPoint.Y - CurrentComponent.EndPoint.Y) < 0.001 Then
                        ' A horizontal line (end Ys within 0.001) counts only if its length
                        ' differs from Width by at least 0.001, so a full-width edge is skipped.
                        ' With Width 10 and horizontal lines of 10 and 4, MinimumLine becomes 4.
                        If Math.Abs(TempLine.Length - Me.Width) >= 0.001 Then
                            If TempLine.Length < MinimumLine Then
                                MinimumLine = TempLine.Length
                            End If
                        End If
                    End If

                    'find the minimum line that is vertical but not the height and that's not too small
                    If Math.Abs(CurrentComponent.StartPoint.X - CurrentComponent.EndPoint.X) < 0.001 Then
                        ' Same rule for vertical lines against Height: with Height 5 and vertical
                        ' lines of 5 and 2, MinimumShortline becomes 2.
                        If Math.Abs(TempLine.Length - Me.Height) >= 0.001 Then
                            If TempLine.Length < MinimumShortline Then
                                MinimumShortline = TempLine.Length
                            End If
                        End If
                    End If
                Case ComponentTypes.Radius

                    ' Radius extremes are tracked over all radius components and, separately, over
                    ' those located at a head or a sill. Radii at any other location only affect
                    ' the overall pair.
                    Dim TempRadius As RadiusComponent = CType(CurrentComponent, RadiusComponent)
                    'find the smallest and largest radii
                    If TempRadius.Radius > MaximumRadius Then
                        MaximumRadius = TempRadius.Radius
                    End If
                    If TempRadius.Radius < MinimumRadius Then
                        MinimumRadius = TempRadius.Radius
                    End If

                    Select Case TempRadius.ComponentLocation
                        Case ComponentLocations.Head, ComponentLocations.LeftHead, ComponentLocations.RightHead
                            'find smallest and largest head radii
                            If TempRadius.Radius > MaximumHeadRadius Then
                                MaximumHeadRadius = TempRadius.Radius
                            End If
                            If TempRadius.Radius < MinimumHeadRadius Then
                                MinimumHeadRadius = TempRadius.Radius
                            End If
                        Case ComponentLocations.Sill, ComponentLocations.LeftSill, ComponentLocations.RightSill
                            'find smallest and largest sill radii
                            If TempRadius.Radius > MaximumSillRadius Then
                                MaximumSillRadius = TempRadius.Radius
                            End If
                            If TempRadius.Radius < MinimumSillRadius Then
                                MinimumSillRadius = TempRadius.Radius
                            End If
                    End Select


            End Select

            'calculate the facing direction by determining the most common facing on all lines/surfaces
            If CurrentComponent.GetFacing() = FacingTypes.Bottom Then
                ' Facing votes are collected from every component, not only lines and radii, and
                ' only Bottom and Top votes count.
                BottomFacingCount += 1
            ElseIf CurrentComponent.GetFacing() = FacingTypes.Top Then
                TopFacingCount += 1
            End If

            If CurrentComponent.ComponentType = ComponentTypes.Line Then
                Dim TempLineComponent As LineComponent = CType(CurrentComponent, LineComponent)
                Select Case TempLineComponent.GetLineOrientation()
                    Case LineComponent.LineComponentOrientations.Vertical
                        VerticalLinesCount += 1

                    Case LineComponent.LineComponentOrientations.Horizontal
                        HorizontalLinesCount += 1
                End Select


            End If
        Next

        'determine the facing by first taking the most popular facing of all facings
        If BottomFacingCount > 0 Or TopFacingCount > 0 Then
            ' The larger vote count wins; for example, 3 Bottom and 1 Top give Bottom.
            If BottomFacingCount > TopFacingCount Then
                FacingDirection = FacingTypes.Bottom
            ElseIf TopFacingCount > BottomFacingCount Then
                FacingDirection = FacingTypes.Top
            Else
                'both facings are the same, so next try and figure out
                'which is facing by checking the head of the shape
                Dim BottommostPoint As PointD = PointD.Empty
                Dim TopmostPoint As PointD = PointD.Empty
                ' On a tie, the points from GetBottomLeftPoint and GetTopLeftPoint over all
                ' vertices are compared. A greater Y on the top-left point gives Bottom, a smaller
                ' one gives Top, and equal Ys leave Facing NotSpecified.
                BottommostPoint = SharedLibrary.DrawingHelpers.GetBottomLeftPoint(Me.GetAllVerticies)
                TopmostPoint = SharedLibrary.DrawingHelpers.GetTopLeftPoint(Me.GetAllVerticies)

                If TopmostPoint.Y > BottommostPoint.Y Then
                    FacingDirection = FacingTypes.Bottom
                ElseIf BottommostPoint.Y > TopmostPoint.Y Then
                    FacingDirection = FacingTypes.Top
                End If
            End If
        Else
            'if the facing could not be determined by adding the lines above
            'try and figure out facing using corners

            'Instead of one point in the middle, find two points
            Dim BottomLeft As PointD = PointD.Empty
            Dim BottomRight As PointD = PointD.Empty
            Dim TopLeft As PointD = PointD.Empty
            Dim TopRight As PointD = PointD.Empty
            ' With no votes at all, pairs of corner points from GetAllVerticies(True, 10) decide.
            ' As written, BottomLeft and BottomRight hold the results of GetTopLeftPoint and
            ' GetTopRightPoint, while TopLeft and TopRight hold those of GetBottomLeftPoint and
            ' GetBottomRightPoint; the tests below follow these variables.
            BottomLeft = SharedLibrary.DrawingHelpers.GetTopLeftPoint(Me.GetAllVerticies(True, 10))
            BottomRight = SharedLibrary.DrawingHelpers.GetTopRightPoint(Me.GetAllVerticies(True, 10))
            TopLeft = SharedLibrary.DrawingHelpers.GetBottomLeftPoint(Me.GetAllVerticies(True, 10))
            TopRight = SharedLibrary.DrawingHelpers.GetBottomRightPoint(Me.GetAllVerticies(True, 10))
            ' A pair is used only when at least one of its two points is not PointD.Empty;
            ' otherwise Facing stays NotSpecified.
            If BottomLeft <> PointD.Empty Or BottomRight <> PointD.Empty Then
                ' For distinct points, a higher left Y gives Bottom and a higher right Y gives
                ' Top. Equal Ys hand the decision to the second pair, which uses the opposite
                ' mapping.
                If Math.Abs(BottomLeft.X - BottomRight.X) >= 0.001 Or Math.Abs(BottomLeft.Y - BottomRight.Y) >= 0.001 Then

                    'then the two points are not the same points
                    If BottomLeft.Y > BottomRight.Y Then
                        FacingDirection = FacingTypes.Bottom
                    ElseIf BottomRight.Y > BottomLeft.Y Then
                        FacingDirection = FacingTypes.Top
                    Else
                        If TopLeft <> PointD.Empty Or TopRight <> PointD.Empty Then
                            If Math.Abs(TopLeft.X - TopRight.X) >= 0.001 Or Math.Abs(TopLeft.Y - TopRight.Y) >= 0.001 Then

                                'then the two points are not the same points
                                If TopLeft.Y > TopRight.Y Then
                                    FacingDirection = FacingTypes.Top
                                ElseIf TopRight.Y > TopLeft.Y Then
                                    FacingDirection = FacingTypes.Bottom
                                End If


                            Else
                                'sharing the same point
                                If TopLeft.X < Me.StartX + (Me.Width / 2) Then
                                    FacingDirection = FacingTypes.Bottom
                                ElseIf TopLeft.X > Me.StartX + (Me.Width / 2) Then
                                    FacingDirection = FacingTypes.Top
                                End If

                            End If

                        End If
                    End If
                Else
                    'sharing the same point
                    If BottomLeft.X < Me.StartX + (Me.Width / 2) Then
                        FacingDirection = FacingTypes.Top
                    ElseIf BottomLeft.X > Me.StartX + (Me.Width / 2) Then
                        FacingDirection = FacingTypes.Bottom
                    End If

                End If
            End If

        End If

        'set minimum line to head length
        If MinimumLine < Double.MaxValue Then
            ' The shortest non-width horizontal line feeds both HeadLength and HorizontalDistance.
            Me.HeadLength = MinimumLine
            Me.HorizontalDistance = MinimumLine
        End If
        'set minimum line to height
        If MinimumShortline < Double.MaxValue Then
            Me.ShortSide = MinimumShortline
        End If

        ' MajorRadius takes the largest radius, while Radius and MinorRadius share the smallest.
        ' Radii 6 and 9 give MajorRadius 9 and Radius/MinorRadius 6; a single radius sets all
        ' three to the same value.
        If MaximumRadius > Double.MinValue Then
            Me.MajorRadius = MaximumRadius
        End If

        If MinimumRadius < Double.MaxValue Then
            Me.Radius = MinimumRadius
            Me.MinorRadius = MinimumRadius
        End If

        ' Head and sill radii follow the same min/max mapping, limited to components at those
        ' locations.
        If MaximumHeadRadius > Double.MinValue Then
            Me.HeadMajorRadius = MaximumHeadRadius
        End If

        If MinimumHeadRadius < Double.MaxValue Then
            Me.HeadRadius = MinimumHeadRadius
            Me.HeadMinorRadius = MinimumHeadRadius
        End If

        If MaximumSillRadius > Double.MinValue Then
            Me.SillMajorRadius = MaximumSillRadius
        End If

        If MinimumSillRadius < Double.MaxValue Then
            Me.SillRadius = MinimumSillRadius
            Me.SillMinorRadius = MinimumSillRadius
        End If

        ' VerticalFaceDimension becomes the smaller positive value of Height and ShortSide, and
        ' HorizontalFaceDimension the smaller positive value of Width and HeadLength. For example,
        ' Height 30 and ShortSide 12 give 12. Zero values are skipped, so an absent short side
        ' does not force 0. These use the values before the rounding below.
        If Me.Height > 0 Then
            If Me.Height < MinimumFace Then MinimumFace = Me.Height
        End If

        If Me.Width > 0 Then
            If Me.Width < MinimumHorizontalFace Then MinimumHorizontalFace = Me.Width
        End If

        If Me.ShortSide > 0 Then
            If Me.ShortSide < MinimumFace Then MinimumFace = Me.ShortSide
        End If

        If Me.HeadLength > 0 Then
            If Me.HeadLength < MinimumHorizontalFace Then MinimumHorizontalFace = Me.HeadLength
        End If

        If MinimumFace < Double.MaxValue Then
            Me.VerticalFaceDimension = MinimumFace
        End If

        If MinimumHorizontalFace < Double.MaxValue Then
            Me.HorizontalFaceDimension = MinimumHorizontalFace
        End If

        ' Facing is assigned once after all tests, so any path that chose nothing leaves
        ' NotSpecified.
        Me.Facing = FacingDirection

        'face dimension is only set for arch shapes, due to Expert Drawing
        Select Case Me.Shape
            ' Only for these two shapes does FaceDimension become the spread of radii across all
            ' radius components; radii 20 and 24 give 4. Every other shape leaves it at the reset
            ' value 0.
            Case ExtendedShapes.ArchOutArchIn, ExtendedShapes.InvArchOutInvArchIn

                Dim MinimumRadiusInComponents As Double = Double.MaxValue
                Dim MaximumRadiusInComponents As Double = Double.MinValue

                For Each CurrentComponent As IComponent In Me.Components
                    If CurrentComponent.ComponentType = ComponentTypes.Radius Then
                        If CType(CurrentComponent, RadiusComponent).Radius < MinimumRadiusInComponents Then
                            MinimumRadiusInComponents = CType(CurrentComponent, RadiusComponent).Radius
                        End If
                        If CType(CurrentComponent, RadiusComponent).Radius > MaximumRadiusInComponents Then
                            MaximumRadiusInComponents = CType(CurrentComponent, RadiusComponent).Radius
                        End If
                    End If
                Next
                Me.FaceDimension = MaximumRadiusInComponents - MinimumRadiusInComponents

        End Select

        ' Only HeadLength, ShortSide and FaceDimension are rounded to 0.001; HorizontalDistance
        ' and the face dimensions above keep unrounded values.
        Me.HeadLength = SharedLibrary.MathHelpers.Round(Me.HeadLength, 0.001, GeneralMath.RoundDirection.Rounded)
        Me.ShortSide = SharedLibrary.MathHelpers.Round(Me.ShortSide, 0.001, GeneralMath.RoundDirection.Rounded)
        Me.FaceDimension = SharedLibrary.MathHelpers.Round(Me.FaceDimension, 0.001, GeneralMath.RoundDirection.Rounded)
        'set face location reference point
        Me.FaceLocationReferencePoint = Me.RecalculateFaceLocationReferencePoint

    End Sub

    ''' <summary>
    ''' Matches metadata generated from this instance against two shape lists. The rail list is
    ''' tried first when ShapeLookupList is RailList, and the standard list first otherwise. The
    ''' first entry of the first non-empty result wins, and if both come back empty the result is
    ''' NotSpecified. Metadata is generated again for the second lookup rather than reused.
    ''' </summary>
    Protected Overridable Function RecalculateShapeFromComponents() As ExtendedShapes
        Dim CalculatedShape As ExtendedShapes = ExtendedShapes.NotSpecified

        Select Case Me.ShapeLookupList
            Case TwoDimensionalShapeMetadataLists.RailList
                Dim ReturnedRailList As List(Of ExtendedShapes) = TwoDimensionalShapeMetadata.GenerateMetadataInformation(Me).GetMatchedRailExtendedShapes()
                If ReturnedRailList.Count > 0 Then
                    CalculatedShape = ReturnedRailList(0)
                Else
                    ReturnedRailList = TwoDimensionalShapeMetadata.GenerateMetadataInformation(Me).GetMatchedStandardExtendedShapes()
                    If ReturnedRailList.Count > 0 Then
                        CalculatedShape = ReturnedRailList(0)
                    End If
                End If
            Case Else
                Dim ReturnedList As List(Of ExtendedShapes) = TwoDimensionalShapeMetadata.GenerateMetadataInformation(Me).GetMatchedStandardExtendedShapes()
                If ReturnedList.Count > 0 Then
                    CalculatedShape = ReturnedList(0)
                Else
                    ReturnedList = TwoDimensionalShapeMetadata.GenerateMetadataInformation(Me).GetMatchedRailExtendedShapes()
                    If ReturnedList.Count > 0 Then
                        CalculatedShape = ReturnedList(0)
                    End If
                End If
        End Select

        Return CalculatedShape

    End Function

    ''' <summary>
    ''' Picks the shortest line whose start and end X agree within 0.001; since only a strictly
    ''' shorter length replaces it, the earliest such line wins ties. The point keeps that line's
    ''' start X and takes the Y reached by following the line's vector at half magnitude from its
    ''' start point. With no such line the result is Nothing.
    ''' </summary>
    Protected Overridable Function RecalculateFaceLocationReferencePoint() As PointD

        'set face location reference point
        Dim ReferencePointLine As PointD = Nothing

        Dim SmallestHorizontalLine As Double = Double.MaxValue
        Dim SmallestHorizontalLineComponent As LineComponent = Nothing
        For Each CurrentComponent As IComponent In Me.Components
            If CurrentComponent.ComponentType = ComponentTypes.Line Then
                Dim TempLineComponent As LineComponent = CType(CurrentComponent, LineComponent)
                If Math.Abs(CurrentComponent.StartPoint.X - CurrentComponent.EndPoint.X) < 0.001 Then
                    If TempLineComponent.Length < SmallestHorizontalLine Then
                        SmallestHorizontalLine = TempLineComponent.Length
                        SmallestHorizontalLineComponent = TempLineComponent
                    End If
                End If
            End If
        Next

        If IsNothing(SmallestHorizontalLineComponent) = False Then

            'at this point, get the facing midpoint of the line
            'and use vector class to calculate this


            Dim TempLineVector As VectorComponent = SmallestHorizontalLineComponent.GetVector()
            ' Halving the magnitude before GetDestinationPoint is what places the reference at the
            ' line's midpoint height.
            TempLineVector.Magnitude = TempLineVector.Magnitude / 2
            ReferencePointLine = New PointD(SmallestHorizontalLineComponent.StartPoint.X, TempLineVector.GetDestinationPoint(SmallestHorizontalLineComponent.StartPoint).Y)

        End If

        Return ReferencePointLine

    End Function

    ''' <summary>
    ''' The base implementation allows recalculation unconditionally; derived classes can override
    ''' it and use the protected IsShapeValidToRecalculate check below.
    ''' </summary>
    Public Overridable Function IsValidToRecalculate() As Boolean Implements IAdvancedDrawingParametric.IsValidToRecalculate
        Return True
    End Function

    ''' <summary>
    ''' With no shape set, any component at all makes recalculation valid. With a shape set,
    ''' GetUnavailableDimensionsList must return an empty list for the shape's measurement types. An
    ''' instance with no shape and no components is never valid.
    ''' </summary>
    Protected Function IsShapeValidToRecalculate() As Boolean
        Dim IsShapeValid As Boolean = False
        'a shape is valid to recalculate if one of the following is true:
        If Me.Shape = ExtendedShapes.NotSpecified Then
            'if the shape is not set and there are any components
            If Me.Components.Count > 0 Then
                IsShapeValid = True
            End If
        Else
            'if the shape is set and there are enough dimensions assigned to the shape
            If Me.GetUnavailableDimensionsList(Me.GetMeasurementTypesForShape(Me.Shape)).Count = 0 Then
                IsShapeValid = True
            End If
        End If

        Return IsShapeValid
    End Function

#End Region

#Region "Child ADP Functions"
    ''' <summary>
    ''' Always requests a recursive search. The base GetChildADPs returns an empty array, so
    ''' children appear only when a derived class overrides it.
    ''' </summary>
    Public Function GetAllChildADPs() As AAdvacnedDrawingParametric()
        Return Me.GetChildADPs(True)
    End Function

    Public Overridable Function GetChildADPs(ByVal SearchRecursively As Boolean) As AAdvacnedDrawingParametric()
        Return {}
    End Function

    ''' <summary>
    ''' The base class never reports a match; derived classes supply the comparison.
    ''' </summary>
    Public Overridable Function MatchToADP(TargetADP As AAdvacnedDrawingParametric) As Boolean
        Return False
    End Function

    Public Overridable Sub CreateChildADPs()

    End Sub

    ''' <summary>
    ''' The result lists this instance first, when CheckCurrent is True and its SubUnitType matches,
    ''' then matching descendants in GetAllChildADPs order. No match gives an empty array rather
    ''' than Nothing.
    ''' </summary>
    Public Function GetChildADPsBySubUnitType(ByVal TargetType As SubUnitTypes, ByVal CheckCurrent As Boolean) As AAdvacnedDrawingParametric()
        Dim TargetADPs As List(Of AAdvacnedDrawingParametric) = New List(Of AAdvacnedDrawingParametric)
        If CheckCurrent = True AndAlso Me.SubUnitType = TargetType Then
            TargetADPs.Add(Me)
        End If

        For Each CurrentADP As AAdvacnedDrawingParametric In Me.GetAllChildADPs()
            If CurrentADP.SubUnitType = TargetType Then
                TargetADPs.Add(CurrentADP)
            End If
        Next

        Return TargetADPs.ToArray

    End Function

    ''' <summary>
    ''' Walks up ParentADP links and returns the nearest ancestor with the requested manager type,
    ''' never this instance itself. Reaching a node without a parent returns Nothing.
    ''' </summary>
    Public Function FindParentByManagerType(ByVal ManagerType As ADPManagerTypes) As AAdvacnedDrawingParametric
        If Not Me.ParentADP Is Nothing Then
            If Me.ParentADP.ADPManagerType = ManagerType Then
                Return Me.ParentADP
            Else
                Return Me.ParentADP.FindParentByManagerType(ManagerType)
            End If
        Else
            Return Nothing
        End If
    End Function

#End Region

#Region "Dimension Functions"

    'filters the assigned dimensions so as to keep only those assigned to the currently displayed measurements
    'all other dimensions will be set to invisible and unlocked
    Public Sub FilterAssignedDimensions()
        ' Uses the dimension list of whichever item AssignedType names; any other AssignedType
        ' value does nothing.
        Select Case Me.AssignedType
            Case ADPAssignedItemTypes.Window
                Me.FilterAssignedDimensions(Me.AssignedWindow.Dimensions)
            Case ADPAssignedItemTypes.Windowset
                Me.FilterAssignedDimensions(Me.AssignedWindowset.Dimensions)
            Case ADPAssignedItemTypes.WindowGroup
                Me.FilterAssignedDimensions(Me.AssignedWindowGroup.Dimensions)
        End Select
    End Sub

    ''' <summary>
    ''' Each call to FilterAssignedDimension changes only the one dimension it is given.
    ''' </summary>
    Protected Overridable Sub FilterAssignedDimensions(ByVal SourceDimensions As DimensionList)
        For Each CurrentDimension As Dimension In SourceDimensions
            Me.FilterAssignedDimension(CurrentDimension)
        Next
    End Sub

    Protected Overridable Sub FilterAssignedDimension(ByVal SourceDimension As Dimension)
        'sets the source dimension to the correct visiblity state
        'if the assigned dimension is one of the currently displayed dimensions, then keep it visible
        'otherwise hide it
        'also lock that dimension if this is a window group and that window group is square
        Select Case SourceDimension.MeasurementKind
            ' Every handled case first resets the dimension to hidden and unlocked, then
            ' re-enables what applies, so the outcome never depends on its previous state. Face1
            ' and Face2 are always shown.
            Case MeasurementTypes.Face1
                Me.ResetDimensionVisibilityAndLockedState(SourceDimension)
                SourceDimension.Visible = True
                ' Locking applies only to a window group whose TipToTipType is set; windows and
                ' windowsets leave the dimension unlocked.
                If Me.AssignedType = ADPAssignedItemTypes.WindowGroup AndAlso Me.AssignedWindowGroup.TipToTipType <> TipToTipTypes.NotSpecified Then
                    SourceDimension.Locked = True
                End If
            Case MeasurementTypes.Face2
                Me.ResetDimensionVisibilityAndLockedState(SourceDimension)
                SourceDimension.Visible = True
                If Me.AssignedType = ADPAssignedItemTypes.WindowGroup AndAlso Me.AssignedWindowGroup.TipToTipType <> TipToTipTypes.NotSpecified Then
                    SourceDimension.Locked = True
                End If
            Case MeasurementTypes.ArchHead
                Me.ResetDimensionVisibilityAndLockedState(SourceDimension)
                ' ArchHead is shown only for the six listed shapes; for any other shape it stays
                ' hidden after the reset.
                Select Case Me.Shape
                    Case ExtendedShapes.RectArch, ExtendedShapes.VertRectArch, ExtendedShapes.DoubleRadDblArch, ExtendedShapes.DoubleRadInvArch, ExtendedShapes.DoubleRadVert, ExtendedShapes.DoubleRadInvVert
                        SourceDimension.Visible = True
                End Select
                If Me.AssignedType = ADPAssignedItemTypes.WindowGroup AndAlso Me.AssignedWindowGroup.TipToTipType <> TipToTipTypes.NotSpecified Then
                    SourceDimension.Locked = True
                End If
            Case MeasurementTypes.ArchSill
                Me.ResetDimensionVisibilityAndLockedState(SourceDimension)
                ' ArchSill is shown for the same six shapes plus RectAngledSillCuts and
                ' ArchSillCut.
                Select Case Me.Shape
                    Case ExtendedShapes.RectArch, ExtendedShapes.VertRectArch, ExtendedShapes.DoubleRadDblArch, ExtendedShapes.DoubleRadInvArch, ExtendedShapes.DoubleRadVert, ExtendedShapes.DoubleRadInvVert, ExtendedShapes.RectAngledSillCuts, _
                        ExtendedShapes.ArchSillCut
                        SourceDimension.Visible = True
                End Select
                If Me.AssignedType = ADPAssignedItemTypes.WindowGroup AndAlso Me.AssignedWindowGroup.TipToTipType <> TipToTipTypes.NotSpecified Then
                    SourceDimension.Locked = True
                End If
            Case Else

                'below are text dimensions, which cannot be handled by enumeration; use backendname

                Select Case SourceDimension.BackendName
                    ' Hold Width and Hold Height are shown only when the parent is a grid manager.
                    ' Lock Width and Lock Height stay hidden in every case, since the explicit
                    ' False repeats the reset. A dimension whose kind and backend name match no
                    ' case keeps its current visibility and lock state.
                    Case "Hold Width"
                        Me.ResetDimensionVisibilityAndLockedState(SourceDimension)
                        If Not Me.ParentADP Is Nothing AndAlso Me.ParentADP.ADPManagerType = ADPManagerTypes.GridManager Then
                            SourceDimension.Visible = True
                        End If
                    Case "Hold Height"
                        Me.ResetDimensionVisibilityAndLockedState(SourceDimension)
                        If Not Me.ParentADP Is Nothing AndAlso Me.ParentADP.ADPManagerType = ADPManagerTypes.GridManager Then
                            SourceDimension.Visible = True
                        End If
                    Case "Lock Width"
                        Me.ResetDimensionVisibilityAndLockedState(SourceDimension)
                        If Not Me.ParentADP Is Nothing AndAlso Me.ParentADP.ADPManagerType = ADPManagerTypes.GridManager Then
                            SourceDimension.Visible = False
                        End If
                    Case "Lock Height"
                        Me.ResetDimensionVisibilityAndLockedState(SourceDimension)
                        If Not Me.ParentADP Is Nothing AndAlso Me.ParentADP.ADPManagerType = ADPManagerTypes.GridManager Then
                            SourceDimension.Visible = False
                        End If
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Called by every handled case above so each starts from hidden and unlocked.
    ''' </summary>
    Protected Sub ResetDimensionVisibilityAndLockedState(ByVal SourceDimension As Dimension)
        SourceDimension.Visible = False
        SourceDimension.Locked = False
    End Sub

#End Region

#Region "Measurement Functions"

    ''' <summary>
    ''' True only when the key exists and its stored info is not Nothing, so a key mapped to Nothing
    ''' counts as unavailable.
    ''' </summary>
    Public Function IsMeasurementInfoAvailable(ByVal SourceMeasurementType As ExtendedMeasurementTypes) As Boolean Implements IAdvancedDrawingParametric.IsMeasurementInfoAvailable
        If Me.MeasurementsInfo.ContainsKey(SourceMeasurementType) AndAlso Not Me.MeasurementsInfo(SourceMeasurementType) Is Nothing Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing both for a missing key and for a key stored as Nothing; the two cases cannot
    ''' be told apart from the result.
    ''' </summary>
    Public Function GetMeasurementInfo(ByVal SourceMeasurementType As ExtendedMeasurementTypes) As IMeasurementInfo Implements IAdvancedDrawingParametric.GetMeasurementInfo
        If Me.MeasurementsInfo.ContainsKey(SourceMeasurementType) Then
            Return Me.MeasurementsInfo(SourceMeasurementType)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Only replaces info for an existing key and returns False otherwise, so new measurement types
    ''' are never added here. Storing Nothing is accepted and then reads as unavailable.
    ''' </summary>
    Public Function SetMeasurementInfo(ByVal SourceMeasurementType As ExtendedMeasurementTypes, ByVal SourceInfo As IMeasurementInfo) As Boolean Implements IAdvancedDrawingParametric.SetMeasurementInfo
        If Me.MeasurementsInfo.ContainsKey(SourceMeasurementType) Then
            Me.MeasurementsInfo.Item(SourceMeasurementType) = SourceInfo
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Replaces the info with a new object from AMeasurementInfo.GetMeasurementInfo only when the
    ''' key exists and the sizing method differs. When the method already matches nothing changes,
    ''' so a different SetByUser value alone is not applied.
    ''' </summary>
    Protected Sub SetMeasurementSizingMethod(ByVal SourceMeasurementType As ExtendedMeasurementTypes, ByVal SizingMethod As MeasurementSizingMethods, ByVal SetByUser As Boolean)
        If Me.MeasurementsInfo.ContainsKey(SourceMeasurementType) AndAlso Me.MeasurementsInfo.Item(SourceMeasurementType).SizingMethod <> SizingMethod Then
            Me.MeasurementsInfo.Item(SourceMeasurementType) = AMeasurementInfo.GetMeasurementInfo(SizingMethod, SetByUser)
        End If
    End Sub

#End Region

#End Region

#Region "Protected/Friend Functions/Subs"

    Protected Overridable Sub OnPropertyChanged(ByVal PropertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(PropertyName))
    End Sub

    Protected Overridable Sub OnDimensionChanged(ByVal DimensionName As String)
        RaiseEvent DimensionChanged(Me, New DimensionChangedEventArgs(DimensionName))
    End Sub

    Protected Overridable Sub OnRecalculated(RecalculationSource As AAdvacnedDrawingParametric, LastRecalculationSource As AAdvacnedDrawingParametric, RecalculationDirection As RecalculationDirections)
        ' All three recalculation arguments are passed through unchanged so handlers can see where
        ' the recalculation started and its direction.
        RaiseEvent Recalculated(Me, New RecalculatedEventArgs(RecalculationSource, LastRecalculationSource, RecalculationDirection))
    End Sub

    Protected Overridable Sub OnSubParametricAdded(ParentParametric As AAdvacnedDrawingParametric, NewParametric As AAdvacnedDrawingParametric)
        RaiseEvent SubParametricAdded(Me, New SubParametricAddedEventArgs(ParentParametric, NewParametric))
    End Sub

    Protected Overridable Sub OnSubParametricRemoved(RemovedParametric As AAdvacnedDrawingParametric)
        ' Removal reuses SubParametricAddedEventArgs, with this instance as the parent.
        RaiseEvent SubParametricRemoved(Me, New SubParametricAddedEventArgs(Me, RemovedParametric))
    End Sub

    Protected Overridable Sub OnDefaultPropertyRequested(RequestedDimensions() As ExtendedMeasurementTypes)
        ' This overload sends an empty parameter-name array rather than Nothing.
        RaiseEvent DefaultPropertyRequested(Me, New DefaultPropertyRequestedEventArgs(Me, RequestedDimensions, New String() {}))
    End Sub

    Protected Overridable Sub OnDefaultPropertyRequested(RequestedDimensions() As ExtendedMeasurementTypes, RequestedParameters() As String)
        RaiseEvent DefaultPropertyRequested(Me, New DefaultPropertyRequestedEventArgs(Me, RequestedDimensions, RequestedParameters))
    End Sub

    Protected Overridable Sub OnSyncToWindowRequestedFromRecalculation(RecalculationSource As AAdvacnedDrawingParametric, LastRecalculationSource As AAdvacnedDrawingParametric, RecalculationDirection As RecalculationDirections)
        ' Carries the same arguments as OnRecalculated, tagged with the Recalculated reason so
        ' listeners can tell why the sync was requested.
        RaiseEvent SyncToWindowRequested(Me, New SyncToWindowRequestedEventArgs(SyncToWindowRequestReasons.Recalculated, _
                                        New RecalculatedRequestReasonDetails(RecalculationSource, LastRecalculationSource, RecalculationDirection)))
    End Sub

    Protected Overridable Sub OnAssignedWindowChanged()
        ' The four assignments are exclusive: assigning a window clears the windowset, group and
        ' mull, while assigning Nothing clears nothing else. The event is raised only after
        ' ResetPropertyBindings has returned.
        If Not Me.AssignedWindow Is Nothing Then
            Me.AssignedWindowset = Nothing
            Me.AssignedWindowGroup = Nothing
            Me.AssignedMull = Nothing
        End If
        Me.ResetPropertyBindings()
        RaiseEvent AssignedWindowChanged(Me, New EventArgs())
    End Sub

    Protected Overridable Sub OnAssignedWindowsetChanged()
        ' Same exclusivity rule when a windowset is assigned.
        If Not Me.AssignedWindowset Is Nothing Then
            Me.AssignedWindow = Nothing
            Me.AssignedWindowGroup = Nothing
            Me.AssignedMull = Nothing
        End If
        Me.ResetPropertyBindings()
        RaiseEvent AssignedWindowsetChanged(Me, New EventArgs())
    End Sub

    Protected Overridable Sub OnAssignedWindowGroupChanged()
        ' Same exclusivity rule when a window group is assigned.
        If Not Me.AssignedWindowGroup Is Nothing Then
            Me.AssignedWindow = Nothing
            Me.AssignedWindowset = Nothing
            Me.AssignedMull = Nothing
        End If
        Me.ResetPropertyBindings()
        RaiseEvent AssignedWindowGroupChanged(Me, New EventArgs())
    End Sub

    Protected Overridable Sub OnAssignedMullChanged()
        ' Same exclusivity rule when a mull is assigned.
        If Not Me.AssignedMull Is Nothing Then
            Me.AssignedWindow = Nothing
            Me.AssignedWindowset = Nothing
            Me.AssignedWindowGroup = Nothing
        End If
        Me.ResetPropertyBindings()
        RaiseEvent AssignedMullChanged(Me, New EventArgs())
    End Sub

    Protected Overridable Sub OnValidationErrorOccured(ByVal ErrorMessage As String)
        RaiseEvent ValidationErrorOccured(Me, New ValidationErrorOccuredEventArgs(ErrorMessage))
    End Sub

#Region "Syncing Functions"

    Protected Overridable Sub OnResettingPropertyBindings(ByRef Handled As Boolean)
        ' All handlers share one argument object, and whatever value Handled holds after the last
        ' handler is copied back through the ByRef parameter.
        Dim Args As New ResettingSyncEventArgs
        RaiseEvent ResettingPropertyBindings(Me, Args)
        Handled = Args.Handled
    End Sub

    Protected Overridable Sub OnSyncingFromAssignedDimension(ByVal PropertyName As String, ByVal TargetDimension As Dimension, ByRef Handled As Boolean)
        ' Same Handled round trip, with the property name and target dimension passed to handlers.
        Dim Args As New DimensionSyncEventArgs(PropertyName, TargetDimension)
        RaiseEvent SyncingFromAssignedDimension(Me, Args)
        Handled = Args.Handled
    End Sub

    Protected Overridable Sub OnSyncingFromAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As Question, ByRef Handled As Boolean)
        ' Same Handled round trip, passing the target question.
        Dim Args As New QuestionSyncEventArgs(PropertyName, TargetQuestion)
        RaiseEvent SyncingFromAssignedQuestion(Me, Args)
        Handled = Args.Handled
    End Sub

    Protected Overridable Sub OnSyncingFromAssignedOther(ByVal PropertyName As String, ByVal TargetObject As Object, ByRef Handled As Boolean)
        ' Same Handled round trip, for any other kind of target object.
        Dim Args As New OtherSyncEventArgs(PropertyName, TargetObject)
        RaiseEvent SyncingFromAssignedOther(Me, Args)
        Handled = Args.Handled
    End Sub

    Protected Overridable Sub OnSyncingToAssignedDimension(ByVal PropertyName As String, ByVal TargetDimension As Dimension, ByRef Handled As Boolean)
        ' Same Handled round trip for syncing a property out to a dimension.
        Dim Args As New DimensionSyncEventArgs(PropertyName, TargetDimension)
        RaiseEvent SyncingToAssignedDimension(Me, Args)
        Handled = Args.Handled
    End Sub

    Protected Overridable Sub OnSyncingToAssignedQuestion(ByVal PropertyName As String, ByVal TargetQuestion As Question, ByRef Handled As Boolean)
        ' Same Handled round trip for syncing a property out to a question.
        Dim Args As New QuestionSyncEventArgs(PropertyName, TargetQuestion)
        RaiseEvent SyncingToAssignedQuestion(Me, Args)
        Handled = Args.Handled
    End Sub

#End Region

#End Region

End Class
