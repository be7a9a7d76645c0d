' Traces a closed outline through a set of line and arc components, and turns a parametric drawing
' into render layers. GetComponentsFromOuterCalculationV2 starts at a point on one component and
' cuts that component at the nearest intersection. It then picks the next component at that
' junction by turn angle and recurses until the outline returns to the origin or reaches a depth
' cap. GetComponentsFromOuterCalculation does a similar walk that keeps a shared list of visited
' points and follows every tied branch. DrawMeLayers calls ValidForDrawing first, then builds
' either one filled region or separate primitives from Components, and appends dimension-report,
' adorner and drawing-detail layers. The breakout, adorner, detail and report methods each return
' ArrayLists of layer containers, which callers join together.
Imports System.Drawing
Imports TormeVex.GeneralMath.MathHelpers
Imports WeltaRia.COMMON.Utilities
Imports WeltaRia.[Interface]
Imports ZALDETIA.Controls.RenderControl
Imports System.Collections.Generic

Partial Public MustInherit Class AAdvacnedDrawingParametric
    Inherits ASerializableADP
    Implements System.ComponentModel.INotifyPropertyChanged, IAdvancedDrawingParametric


    ''' <summary>
    ''' Returns the trimmed segments of one outline, one segment per recursion level, ending with a
    ''' closing segment when the origin lies on the current component. LastPoint is where the walk
    ''' stands on LastComponent. ReverseCompare makes a line be followed along its own start-to-end
    ''' direction (True) or against it. AutoCorrectComponentDirections decides whether that flag is
    ''' derived from geometry for the next step or forced to True. Arcs ignore ReverseCompare and
    ''' choose the next point by sweep distance from the arc's start.
    ''' </summary>
    Private Shared Function GetComponentsFromOuterCalculationV2(SourceComponents As IComponent(), OriginPoint As PointD, LastPoint As PointD, LastComponent As IComponent, ReverseCompare As Boolean, AutoCorrectComponentDirections As Boolean, CurrentIteration As Integer) As IComponent()
        Dim Result As New List(Of IComponent)
        ' NextPoint starts at LastPoint. When no intersection qualifies, the zero-length test
        ' below then skips adding a segment, and the connection search runs at the current point.
        Dim NextPoint As PointD = LastPoint
        Dim ConnectedComponents As New List(Of IComponent)
        Dim NextComponent As IComponent = Nothing
        Dim NextReverse As Boolean = False
        Dim ReachedOrigin As Boolean = False

        ' CurrentIteration is passed by value, so it counts recursion depth rather than total
        ' calls. Starting from 0, levels 1 to 49 do work and the 50th returns an empty array,
        ' which ends the walk without a closing segment.
        CurrentIteration += 1
        If CurrentIteration >= 50 Then
            Return Result.ToArray()
        End If

        ' Only Line and Radius components produce a segment. Any other type adds nothing here, but
        ' the connection search below still runs from LastPoint.
        Select Case LastComponent.ComponentType
            Case ComponentTypes.Line
                Dim LastVector As VectorComponent = CType(LastComponent, LineComponent).GetVector()
                Dim SearchDirection As Double = 0
                Dim ShortestDistance As Double = Double.MaxValue

                ' The search runs along the line's own direction when ReverseCompare is set,
                ' otherwise along the opposite one. Example: a line at 0.5 rad gives 0.5 + π ≈
                ' 3.64 when not reversed, and one at 4.0 gives 4.0 − π ≈ 0.86, which keeps the
                ' result below 2π.
                If ReverseCompare Then
                    SearchDirection = LastVector.AbsoluteDirection
                ElseIf LastVector.AbsoluteDirection >= Math.PI Then
                    SearchDirection = LastVector.AbsoluteDirection - Math.PI
                Else
                    SearchDirection = LastVector.AbsoluteDirection + Math.PI
                End If
                ' Headings of 2π and 0 are the same, so 2π is folded to 0 to let the equality
                ' tests below match them.
                If Math.Abs(SearchDirection - Math.PI * 2) < 0.001 Then
                    SearchDirection = 0
                End If

                For Each SourceComponent As IComponent In SourceComponents
                    ' Only intersections that lie in the search direction from LastPoint count,
                    ' and the closest one becomes NextPoint. Intersections at LastPoint itself
                    ' (magnitude under 0.001) are dropped so the walk cannot stall on the point it
                    ' came from.
                    For Each IntersectionPoint As PointD In LastComponent.GetIntersectionPoints(SourceComponent)
                        Dim TestVector As New VectorComponent
                        TestVector.GenerateFromStartPointEndPoint(LastPoint, IntersectionPoint)
                        ' The test vector gets the same 2π-to-0 fold as SearchDirection before it
                        ' is compared.
                        If Math.Abs(TestVector.AbsoluteDirection - Math.PI * 2) < 0.001 Then
                            TestVector.Direction = 0
                        End If
                        ' The direction tolerance here is 0.0001 rad, tighter than the 0.001
                        ' distance tolerance, so intersections slightly off the search ray are
                        ' rejected.
                        If Math.Abs(0 - TestVector.Magnitude) >= 0.001 AndAlso Math.Abs(TestVector.AbsoluteDirection - SearchDirection) < 0.0001 AndAlso TestVector.Magnitude < ShortestDistance Then
                            ShortestDistance = TestVector.Magnitude
                            NextPoint = IntersectionPoint
                        End If
                    Next
                Next

                Dim TestLine As New LineComponent
                TestLine.StartPoint = LastPoint
                TestLine.EndPoint = NextPoint
                ' A segment is emitted only when NextPoint differs from LastPoint by 0.001 or more
                ' on either axis, so a search with no match adds nothing at this level.
                If Not (Math.Abs(TestLine.StartPoint.X - TestLine.EndPoint.X) < 0.001 And Math.Abs(TestLine.StartPoint.Y - TestLine.EndPoint.Y) < 0.001) Then
                    ' When the origin lies on this component, the outline closes here with a line
                    ' to the origin instead of to NextPoint, and ReachedOrigin stops the recursion
                    ' below. The closing line is skipped if it would have zero length. The
                    ' LastPoint check keeps a walk that starts at the origin from closing at once.
                    If LastComponent.IsPointOnLine(OriginPoint) And LastPoint <> OriginPoint Then
                        ReachedOrigin = True
                        Dim ClosingLine As New LineComponent
                        ClosingLine.StartPoint = LastPoint
                        ClosingLine.EndPoint = OriginPoint
                        If Not (Math.Abs(ClosingLine.StartPoint.X - ClosingLine.EndPoint.X) < 0.001 And Math.Abs(ClosingLine.StartPoint.Y - ClosingLine.EndPoint.Y) < 0.001) Then
                            Result.Add(ClosingLine)
                        End If
                    Else
                        Dim NextLine As New LineComponent
                        NextLine.StartPoint = LastPoint
                        NextLine.EndPoint = NextPoint
                        Result.Add(NextLine)
                    End If
                End If

            ' Arcs are cut by sweep distance from the arc's start, not by straight-line distance.
            ' StartSweep is where LastPoint sits along the arc, and the next cut is the smallest
            ' intersection sweep beyond it.
            Case ComponentTypes.Radius
                Dim LastRadius As RadiusComponent = CType(LastComponent, RadiusComponent)
                Dim ShortestSweep As Double = Double.MaxValue
                Dim Sweep As Double = 0
                Dim StartSweep As Double = 0

                Sweep = SharedLibrary.DrawingHelpers.GetSweepDistanceFromStart(LastRadius, LastPoint)
                ' A negative sweep counts as not on the arc. StartSweep then stays 0, so the new
                ' arc begins at the original start angle.
                If Sweep >= 0 And Sweep > StartSweep Then
                    StartSweep = Sweep
                End If

                ' Example: with StartSweep 0.5 and intersections at sweeps 0.2, 1.0 and 2.0,
                ' ShortestSweep becomes 1.0. The 0.2 intersection lies behind LastPoint, and 2.0
                ' is farther along.
                For Each IntersectionPoint As PointD In LastRadius.GetIntersectionPoints(SourceComponents)
                    If Not (Math.Abs(IntersectionPoint.X - LastPoint.X) < 0.001 And Math.Abs(IntersectionPoint.Y - LastPoint.Y) < 0.001) Then
                        Sweep = SharedLibrary.DrawingHelpers.GetSweepDistanceFromStart(LastRadius, IntersectionPoint)
                        If Sweep >= 0 And Sweep < ShortestSweep And Sweep > StartSweep Then
                            ShortestSweep = Sweep
                            NextPoint = IntersectionPoint
                        End If
                    End If
                Next

                ' If the origin lies past StartSweep by more than 0.0001, its sweep replaces the
                ' intersection found above, and the walk stops at this arc. NextPoint still holds
                ' the intersection point, which the connection search below uses.
                Sweep = SharedLibrary.DrawingHelpers.GetSweepDistanceFromStart(LastRadius, OriginPoint)
                If Sweep >= 0 And Sweep > StartSweep + 0.0001 Then
                    ShortestSweep = Sweep
                    ReachedOrigin = True
                End If

                ' The new arc keeps the centre and radius and spans StartSweep to ShortestSweep,
                ' measured in the direction of the original SweepAngle's sign. Example: StartAngle
                ' 1.0 with a negative sweep, StartSweep 0.2 and ShortestSweep 0.7 give StartAngle
                ' 0.8 and EndAngle 0.3. Nothing is added when no cut was found.
                If ShortestSweep < Double.MaxValue And ShortestSweep > 0 Then
                    Dim NewArc As New RadiusComponent
                    NewArc.BrabeRen = LastRadius.BrabeRen
                    NewArc.Radius = LastRadius.Radius
                    If LastRadius.SweepAngle > 0 Then
                        NewArc.StartAngle = LastRadius.StartAngle + StartSweep
                    Else
                        NewArc.StartAngle = LastRadius.StartAngle - StartSweep
                    End If
                    If LastRadius.SweepAngle > 0 Then
                        NewArc.EndAngle = LastRadius.StartAngle + ShortestSweep
                    Else
                        NewArc.EndAngle = LastRadius.StartAngle - ShortestSweep
                    End If
                    Result.Add(NewArc)
                End If
        End Select

        ' The candidates for the next component are all source components other than the current
        ' one (compared by reference) that pass through NextPoint.
        For Each SourceComponent As IComponent In SourceComponents
            If SourceComponent IsNot LastComponent AndAlso SourceComponent.IsPointOnLine(NextPoint) Then
                ConnectedComponents.Add(SourceComponent)
            End If
        Next

        ' Each candidate is tried from both of its ends. The direction from NextPoint toward that
        ' end is measured against BackVector, which points back along the way just travelled. The
        ' candidate with the largest angle wins, together with the end it heads toward.
        If ConnectedComponents.Count > 0 Then
            Dim BackVector As New VectorComponent
            Dim ForwardVector As New VectorComponent
            Dim LargestAngle As Double = Double.MinValue
            BackVector.GenerateFromStartPointEndPoint(NextPoint, LastPoint)
            ForwardVector.GenerateFromStartPointEndPoint(LastPoint, NextPoint)

            For Each Component As IComponent In ConnectedComponents
                Dim ComponentVector As New VectorComponent
                Dim StartVector As New VectorComponent
                Dim EndVector As New VectorComponent
                ComponentVector.GenerateFromStartPointEndPoint(Component.StartPoint, Component.EndPoint)
                StartVector.GenerateFromStartPointEndPoint(NextPoint, Component.StartPoint)
                EndVector.GenerateFromStartPointEndPoint(NextPoint, Component.EndPoint)
                Dim Angle As Double

                ' The start end is considered only when it is not NextPoint itself, since a
                ' zero-length vector has no direction.
                If Math.Abs(StartVector.Magnitude - 0) >= 0.001 Then
                    Angle = StartVector.Direction
                    ' For an arc, the chord to its far end is replaced by a short chord toward the
                    ' start angle. That chord covers one sixteenth of the angular gap from
                    ' NextPoint's angle about the centre, which approximates the arc's heading as
                    ' it leaves NextPoint.
                    If Component.ComponentType = ComponentTypes.Radius Then
                        Dim ConnectedRadius As RadiusComponent = CType(Component, RadiusComponent)
                        Dim TangentVector As New VectorComponent
                        Dim AngleStep As Double
                        Dim CenterVector As New VectorComponent
                        CenterVector.GenerateFromStartPointEndPoint(ConnectedRadius.BrabeRen, NextPoint)
                        AngleStep = (ConnectedRadius.StartAngle - CenterVector.Direction) / 16
                        TangentVector.GenerateFromStartPointEndPoint(NextPoint, New PointD(ConnectedRadius.BrabeRen.X + Math.Cos(CenterVector.Direction + AngleStep) * ConnectedRadius.Radius, ConnectedRadius.BrabeRen.Y + Math.Sin(CenterVector.Direction + AngleStep) * ConnectedRadius.Radius))
                        Angle = TangentVector.Direction
                    End If
                    ' Angles below BackVector's direction are raised by 2π, so every candidate
                    ' lies in [back, back + 2π). Example: with a back direction of π, candidates
                    ' at 0.5 and 2.0 become 6.78 and 8.28, so the one at 2.0 is chosen.
                    If Angle < BackVector.Direction Then
                        Angle += Math.PI * 2
                    End If
                    If Angle > LargestAngle Then
                        LargestAngle = Angle
                        NextComponent = Component
                        Select Case Component.ComponentType
                            Case ComponentTypes.Line
                                ' With auto-correction, NextReverse is True only when the
                                ' direction from NextPoint to the line's start equals the line's
                                ' own start-to-end direction. Heading toward the start normally
                                ' runs against that direction, which gives False, so the next
                                ' level searches backward along the line. Without auto-correction
                                ' the flag is always True.
                                If AutoCorrectComponentDirections Then
                                    Dim StartDirection As Double = StartVector.AbsoluteDirection
                                    Dim StartComponentDirection As Double = ComponentVector.AbsoluteDirection
                                    If Math.Abs(StartDirection - Math.PI * 2) < 0.0001 Then
                                        StartDirection = 0
                                    End If
                                    If Math.Abs(StartComponentDirection - Math.PI * 2) < 0.0001 Then
                                        StartComponentDirection = 0
                                    End If
                                    If Math.Abs(StartDirection - StartComponentDirection) < 0.001 Then
                                        NextReverse = True
                                    Else
                                        NextReverse = False
                                    End If
                                Else
                                    NextReverse = True
                                End If
                            ' For arcs, NextReverse compares NextPoint's centre angle with
                            ' StartAngle against the sign of SweepAngle. The next level's arc case
                            ' does not read this flag.
                            Case ComponentTypes.Radius
                                Dim ArcCenterVector As New VectorComponent
                                ArcCenterVector.GenerateFromStartPointEndPoint(CType(Component, RadiusComponent).BrabeRen, NextPoint)
                                If AutoCorrectComponentDirections Then
                                    If CType(Component, RadiusComponent).SweepAngle > 0 And ArcCenterVector.AbsoluteDirection - CType(Component, RadiusComponent).StartAngle > 0 Or CType(Component, RadiusComponent).SweepAngle < 0 And ArcCenterVector.AbsoluteDirection - CType(Component, RadiusComponent).StartAngle < 0 Then
                                        NextReverse = True
                                    Else
                                        NextReverse = False
                                    End If
                                Else
                                    NextReverse = True
                                End If
                        End Select
                    End If
                End If

                ' The end end mirrors the start end: arcs step toward EndAngle, and the comparison
                ' uses EndVector.
                If Math.Abs(EndVector.Magnitude - 0) >= 0.001 Then
                    Angle = EndVector.Direction
                    If Component.ComponentType = ComponentTypes.Radius Then
                        Dim ConnectedRadius As RadiusComponent = CType(Component, RadiusComponent)
                        Dim TangentVector As New VectorComponent
                        Dim AngleStep As Double
                        Dim CenterVector As New VectorComponent
                        CenterVector.GenerateFromStartPointEndPoint(ConnectedRadius.BrabeRen, NextPoint)
                        ' When NextPoint's centre angle sits at the 0/2π seam, it is snapped to
                        ' whichever of 0 or 2π an arc endpoint uses, so the one-sixteenth step
                        ' crosses the arc instead of going around the circle. Example: with
                        ' StartAngle 0, EndAngle π/2 and a reported angle of 2π, the step would be
                        ' −3π/32, but snapping to 0 gives +π/32.
                        If Math.Abs(CenterVector.AbsoluteDirection) < 0.0001 Or Math.Abs(CenterVector.AbsoluteDirection - Math.PI * 2) < 0.0001 Then
                            If Math.Abs(ConnectedRadius.StartAngle) < 0.0001 Or Math.Abs(ConnectedRadius.EndAngle) < 0.0001 Then
                                CenterVector.Direction = 0
                            ElseIf Math.Abs(ConnectedRadius.StartAngle - Math.PI * 2) < 0.0001 Or Math.Abs(ConnectedRadius.EndAngle - Math.PI * 2) < 0.0001 Then
                                CenterVector.Direction = Math.PI * 2
                            End If
                        End If
                        AngleStep = (ConnectedRadius.EndAngle - CenterVector.Direction) / 16
                        TangentVector.GenerateFromStartPointEndPoint(NextPoint, New PointD(ConnectedRadius.BrabeRen.X + Math.Cos(CenterVector.Direction + AngleStep) * ConnectedRadius.Radius, ConnectedRadius.BrabeRen.Y + Math.Sin(CenterVector.Direction + AngleStep) * ConnectedRadius.Radius))
                        Angle = TangentVector.Direction
                    End If
                    If Angle < BackVector.Direction Then
                        Angle += Math.PI * 2
                    End If
                    If Angle > LargestAngle Then
                        LargestAngle = Angle
                        NextComponent = Component
                        Dim EndDirection, ComponentDirection As Double
                        Select Case Component.ComponentType
                            Case ComponentTypes.Line
                                ' This is the same test as for the start end, but against
                                ' EndVector. Moving toward the end along the line's own direction
                                ' gives True, so the next level searches forward along the line.
                                If AutoCorrectComponentDirections Then
                                    EndDirection = EndVector.AbsoluteDirection
                                    ComponentDirection = ComponentVector.AbsoluteDirection
                                    If Math.Abs(EndDirection - Math.PI * 2) < 0.0001 Then
                                        EndDirection = 0
                                    End If
                                    If Math.Abs(ComponentDirection - Math.PI * 2) < 0.0001 Then
                                        ComponentDirection = 0
                                    End If
                                    If Math.Abs(EndDirection - ComponentDirection) < 0.001 Then
                                        NextReverse = True
                                    Else
                                        NextReverse = False
                                    End If
                                Else
                                    NextReverse = True
                                End If
                            ' The arc flag uses EndAngle minus NextPoint's centre angle, signed
                            ' against SweepAngle.
                            Case ComponentTypes.Radius
                                Dim ArcCenterVector As New VectorComponent
                                ArcCenterVector.GenerateFromStartPointEndPoint(CType(Component, RadiusComponent).BrabeRen, NextPoint)
                                If AutoCorrectComponentDirections Then
                                    If CType(Component, RadiusComponent).SweepAngle > 0 And CType(Component, RadiusComponent).EndAngle - ArcCenterVector.AbsoluteDirection > 0 Or CType(Component, RadiusComponent).SweepAngle < 0 And CType(Component, RadiusComponent).EndAngle - ArcCenterVector.AbsoluteDirection < 0 Then
                                        NextReverse = True
                                    Else
                                        NextReverse = False
                                    End If
                                Else
                                    NextReverse = True
                                End If
                        End Select
                    End If
                End If
            Next
        End If

        ' Recursion continues only while a next component was chosen and the origin was not
        ' reached. Deeper results are appended after this level's segment, so the array lists
        ' segments in walk order.
        If Not IsNothing(NextPoint) And Not IsNothing(NextComponent) AndAlso Not ReachedOrigin Then
            Result.AddRange(GetComponentsFromOuterCalculationV2(SourceComponents, OriginPoint, NextPoint, NextComponent, NextReverse, AutoCorrectComponentDirections, CurrentIteration))
        End If

        Return Result.ToArray()
    End Function

    ''' <summary>
    ''' Returns whole source components, not trimmed segments, along every path from LastPoint that
    ''' reaches the origin. UsedPoints is changed in place and shared across all branches, so a
    ''' point visited in one branch is also blocked for later branches, which ends cycles. The
    ''' Radius case does no search.
    ''' </summary>
    Private Function GetComponentsFromOuterCalculation(SourceComponents As IComponent(), UsedPoints As List(Of PointD), OriginPoint As PointD, LastPoint As PointD, LastComponent As IComponent) As IComponent()
        Dim Result As New List(Of IComponent)
        Dim NextPoint As PointD = Nothing
        Dim NextComponents As New List(Of IComponent)

        UsedPoints.Add(LastPoint)

        Select Case LastComponent.ComponentType
            Case ComponentTypes.Line
                Dim LastVector As VectorComponent = CType(LastComponent, LineComponent).GetVector()
                Dim SearchDirection As Double = 0
                Dim ShortestDistance As Double = Double.MaxValue

                ' There is no reverse option, and Direction is used without folding 2π to 0, so
                ' the search always runs against the line's start-to-end direction.
                If LastVector.Direction >= Math.PI Then
                    SearchDirection = LastVector.Direction - Math.PI
                Else
                    SearchDirection = LastVector.Direction + Math.PI
                End If

                For Each SourceComponent As IComponent In SourceComponents
                    For Each IntersectionPoint As PointD In LastComponent.GetIntersectionPoints(SourceComponent)
                        Dim TestVector As New VectorComponent
                        TestVector.GenerateFromStartPointEndPoint(LastPoint, IntersectionPoint)
                        If Math.Abs(0 - TestVector.Magnitude) >= 0.001 AndAlso Math.Abs(TestVector.Direction - SearchDirection) < 0.001 Then
                            ' Intersections at the same shortest distance (within 0.001) are kept
                            ' as tied candidates, and each is explored as its own branch. A
                            ' strictly closer intersection resets the list.
                            If Math.Abs(TestVector.Magnitude - ShortestDistance) < 0.001 Then
                                NextComponents.Add(SourceComponent)
                            ElseIf TestVector.Magnitude < ShortestDistance Then
                                ShortestDistance = TestVector.Magnitude
                                NextPoint = IntersectionPoint
                                NextComponents.Clear()
                                NextComponents.Add(SourceComponent)
                            End If
                        End If
                    Next
                Next
            Case ComponentTypes.Radius
        End Select

        If Not IsNothing(NextPoint) And Not IsNothing(NextComponents) Then
            Dim ReachedOrigin As Boolean = False
            ' The origin closes this branch only when it lies on the current component and is no
            ' farther away than the next intersection. The closing line runs from LastPoint to the
            ' point OriginVector reaches from it.
            If LastComponent.IsPointOnLine(OriginPoint) And OriginPoint <> LastPoint Then
                Dim OriginVector As New VectorComponent
                Dim NextVector As New VectorComponent
                OriginVector.GenerateFromStartPointEndPoint(LastPoint, OriginPoint)
                NextVector.GenerateFromStartPointEndPoint(LastPoint, NextPoint)
                If NextVector.Magnitude >= OriginVector.Magnitude Then
                    ReachedOrigin = True
                    Result.Add(New LineComponent(LastPoint, OriginVector.GetDestinationPoint(LastPoint), False))
                End If
            End If

            If Not ReachedOrigin Then
                Dim PointUsed As Boolean = False
                ' An already-visited point stops the branch, using a tolerance of 0.001 on each
                ' axis.
                For Each UsedPoint As PointD In UsedPoints
                    If Math.Abs(NextPoint.X - UsedPoint.X) < 0.001 And Math.Abs(NextPoint.Y - UsedPoint.Y) < 0.001 Then
                        PointUsed = True
                        Exit For
                    End If
                Next

                If Not PointUsed Then
                    For Each NextComponent As IComponent In NextComponents
                        Dim FollowingComponents As IComponent() = GetComponentsFromOuterCalculation(SourceComponents, UsedPoints, OriginPoint, NextPoint, NextComponent)
                        ' A branch is kept only if its recursion returned something, so dead ends
                        ' drop out and each kept chain ends in a closing line. The component
                        ' reached is added before its continuation.
                        If FollowingComponents.Length > 0 Then
                            Result.Add(NextComponent)
                            Result.AddRange(FollowingComponents)
                        End If
                    Next
                End If
            End If
        End If

        Return Result.ToArray()
    End Function

    ''' <summary>
    ''' Builds the main layer plus report, adorner and detail layers. Returns an empty list when
    ''' ValidForDrawing fails.
    ''' </summary>
    Public Overridable Function DrawMeLayers(Optional ByRef oALLayers As ArrayList = Nothing) As ArrayList
        Dim Layers As New ArrayList

        If ValidForDrawing() Then
            Dim Layer As New Primes.LayerContainer(DrawingSettings.LayerName)
            ' The assigned window's sub-unit name replaces the configured layer name only when the
            ' setting is on, a window is assigned and its name is non-empty. AndAlso keeps
            ' SubUnitName from being read when AssignedWindow is Nothing.
            If DrawingSettings.UseAssignedWindowNameForLayerName And Not IsNothing(AssignedWindow) AndAlso AssignedWindow.SubUnitName.Length > 0 Then
                Layer.sLayerName = AssignedWindow.SubUnitName
            End If
            Layer.DrawOrder = DrawingSettings.LayerDrawOrder

            Dim HighlightShape As Boolean = False
            Dim HighlightColor As Color = Color.Green

            ' A closed shape becomes a single DrawRegion holding every line and arc of every
            ' component, so it can be filled. Only exact DrawLine and DrawArc types are copied in;
            ' other primitives are dropped.
            If CloseShape Then
                Dim ShapeRegion As New Primes.DrawRegion(FillStyle)
                ShapeRegion.LineColor = oDrawingSettings.PrimesColor
                If HighlightShape Then
                    ShapeRegion.Fill = HighlightColor
                End If

                For Each Component As IComponent In Components
                    Dim PrimeItems As Primes.ADrawItems() = Component.GenerateGeneralPrimeList()
                    For Each PrimeItem As Object In PrimeItems
                        If PrimeItem.GetType() Is GetType(Primes.DrawLine) Then
                            Dim LineItem As Primes.DrawLine = CType(PrimeItem, Primes.DrawLine)
                            If oDrawingSettings.DrawingType = ADPDrawingTypes.Dashed Then
                                ShapeRegion.LineStyle = CShort(oDrawingSettings.GetLineStyleIndex())
                            End If
                            ShapeRegion.AddLine(LineItem.X1, LineItem.Y1, LineItem.X2, LineItem.Y2)
                        ElseIf PrimeItem.GetType() Is GetType(Primes.DrawArc) Then
                            Dim ArcItem As Primes.DrawArc = CType(PrimeItem, Primes.DrawArc)
                            If oDrawingSettings.DrawingType = ADPDrawingTypes.Dashed Then
                                ShapeRegion.LineStyle = CShort(oDrawingSettings.GetLineStyleIndex())
                            End If
                            ' The arc is passed starting at its raw end angle, with a sweep of
                            ' start minus end, which traces the same arc from its other end.
                            ShapeRegion.AddArc(ArcItem.CenterX, ArcItem.CenterY, ArcItem.Radius, CDbl(ArcItem.EndAngleRaw), CDbl(ArcItem.StartAngleRaw) - CDbl(ArcItem.EndAngleRaw))
                        End If
                    Next
                Next

                If DrawingSettings.DrawImage Then
                    ShapeRegion.SetImage(DrawingSettings.ImagePath)
                End If
                Layer.AddPrime(ShapeRegion)
            Else
                For Each Component As IComponent In Components
                    Dim PrimeItems As Primes.ADrawItems() = Component.GenerateGeneralPrimeList()
                    For Each PrimeItem As Primes.ADrawItems In PrimeItems
                        Dim CurrentColor As Color
                        Select Case PrimeItem.GetType().ToString()
                            Case "ZALDETIA.Controls.RenderControl.Primes.DrawLine"
                                Dim LineItem As Primes.DrawLine = CType(PrimeItem, Primes.DrawLine)
                                If oDrawingSettings.DrawingType = ADPDrawingTypes.Dashed Then
                                    LineItem.LineStyle = CShort(oDrawingSettings.GetLineStyleIndex())
                                End If
                                CurrentColor = LineItem.LineColor
                                If CurrentColor.Equals(Color.White) Then
                                    LineItem.LineColor = oDrawingSettings.PrimesColor
                                End If
                                If HighlightShape Then
                                    LineItem.LineColor = Color.Green
                                End If
                                Layer.AddPrime(LineItem)
                            Case "ZALDETIA.Controls.RenderControl.Primes.DrawArc"
                                Dim ArcItem As Primes.DrawArc = CType(PrimeItem, Primes.DrawArc)
                                If oDrawingSettings.DrawingType = ADPDrawingTypes.Dashed Then
                                    ArcItem.LineStyle = CShort(oDrawingSettings.GetLineStyleIndex())
                                End If
                                CurrentColor = ArcItem.LineColor
                                If CurrentColor.Equals(Color.White) Then
                                    ArcItem.LineColor = oDrawingSettings.PrimesColor
                                End If
                                If HighlightShape Then
                                    ArcItem.LineColor = Color.Green
                                End If
                                Layer.AddPrime(ArcItem)
                            Case "ZALDETIA.Controls.RenderControl.Primes.DrawRegion"
                                Dim RegionItem As Primes.DrawRegion = CType(PrimeItem, Primes.DrawRegion)
                                CurrentColor = RegionItem.Fill
                                If CurrentColor.Equals(Color.White) Then
                                    RegionItem.Fill = oDrawingSettings.PrimesColor
                                End If
                                CurrentColor = RegionItem.LineColor
                                If CurrentColor.Equals(Color.White) Then
                                    RegionItem.LineColor = oDrawingSettings.PrimesColor
                                End If
                                If HighlightShape Then
                                    RegionItem.LineColor = Color.Green
                                End If
                                Layer.AddPrime(RegionItem)
                            Case "ZALDETIA.Controls.RenderControl.Primes.DrawText"
                                Dim TextItem As Primes.DrawText = CType(PrimeItem, Primes.DrawText)
                                CurrentColor = TextItem.FontColor
                                If CurrentColor.Equals(Color.White) Then
                                    TextItem.FontColor = oDrawingSettings.PrimesColor
                                End If
                                If HighlightShape Then
                                    TextItem.FontColor = Color.Green
                                End If
                                Layer.AddPrime(TextItem)
                        End Select
                    Next
                Next
            End If

            ' The returned list holds the main layer first, then any dimension reports, the
            ' adorner layers, and the layers of each drawing detail.
            Layers.Add(Layer)
            If AddReportingLayers Then
                Layers.AddRange(DrawDimensionReports(DimensionReportingSettings))
            End If
            Layers.AddRange(DrawAdorners())

            For Each Detail As KeyValuePair(Of String, AADPDrawingDetail) In DrawingDetails
                Layers.AddRange(Detail.Value.DrawMe(Me))
            Next
        End If

        Return Layers
    End Function

    ''' <summary>
    ''' Rejects drawing when the parametric is switched off or has no components, or when its shape
    ''' dimensions or component endpoints are out of range. The dimension checks apply only to
    ''' shapes other than None.
    ''' </summary>
    Public Overridable Function ValidForDrawing() As Boolean
        If Not DrawParametric Then
            Return False
        ElseIf Components.Count <= 0 Then
            Return False
        End If

        If Shape <> ExtendedShapes.None Then
            If Width <= 0 Then
                Return False
            End If
            If Height <= 0 Then
                Return False
            End If

            Select Case Shape
                Case ExtendedShapes.LeftPentagon, ExtendedShapes.RightPentagon
                    ' HeadLength must lie from 0 to Width for pentagons, and ShortSide from 0 to
                    ' Height for rakes and pentagons. Both bounds are inclusive.
                    If HeadLength < 0 Or HeadLength > Width Then
                        Return False
                    End If
            End Select

            Select Case Shape
                Case ExtendedShapes.LeftRake, ExtendedShapes.RightRake, ExtendedShapes.LeftPentagon, ExtendedShapes.RightPentagon
                    If ShortSide < 0 Or ShortSide > Height Then
                        Return False
                    End If
            End Select

            ' An eyebrow needs a radius of at least half its width. For example, Width 40 requires
            ' Radius 20 or more, since a smaller circle cannot span that chord.
            If Shape = ExtendedShapes.Eyebrow AndAlso Radius < Width / 2 Then
                Return False
            End If
        End If

        ' Any NaN or infinite coordinate at either end of any component makes the whole parametric
        ' undrawable.
        For Each Component As IComponent In Components
            If Double.IsNaN(Component.StartPoint.X) Or Double.IsInfinity(Component.StartPoint.X) Or (Double.IsNaN(Component.StartPoint.Y) Or Double.IsInfinity(Component.StartPoint.Y)) Then
                Return False
            End If
            If Double.IsNaN(Component.EndPoint.X) Or Double.IsInfinity(Component.EndPoint.X) Or (Double.IsNaN(Component.EndPoint.Y) Or Double.IsInfinity(Component.EndPoint.Y)) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' The default breakout location is X = StartX + Width + 5 and Y = StartY − Height − 5,
    ''' forwarded to the four-argument overload.
    ''' </summary>
    Public Overridable Function DrawComponentBreakout() As ArrayList
        Return Me.DrawComponentBreakout(StartX + Width + 5, StartY - Height - 5, False, Nothing)
    End Function

    Public Overridable Function DrawComponentBreakout(ByRef XLocation As Double, ByRef YLocation As Double) As ArrayList
        Return DrawComponentBreakout(XLocation, YLocation, False, Nothing)
    End Function

    Public Overridable Function DrawComponentBreakout(DrawReporting As Boolean, ReportingSettings As StandardDimensionReportingLocations) As ArrayList
        Return Me.DrawComponentBreakout(StartX + Width + 5, StartY - Height - 5, DrawReporting, ReportingSettings)
    End Function

    ''' <summary>
    ''' Returns DrawMeLayers plus, when asked, a report layer built from ReportingSettings.
    ''' DrawMeLayers already adds reports from DimensionReportingSettings when AddReportingLayers is
    ''' set, so both sets can appear.
    ''' </summary>
    Public Overridable Function DrawComponentBreakout(ByRef XLocation As Double, ByRef YLocation As Double, DrawReporting As Boolean, ReportingSettings As StandardDimensionReportingLocations) As ArrayList
        Dim Layers As New ArrayList
        Layers.AddRange(Me.DrawMeLayers(Nothing))
        If DrawReporting Then
            Layers.AddRange(DrawDimensionReports(ReportingSettings))
        End If
        Return Layers
    End Function

    ''' <summary>
    ''' Each adorner draws its own layers, and the dictionary keys are not used.
    ''' </summary>
    Public Overridable Function DrawAdorners() As ArrayList
        Dim Layers As New ArrayList
        For Each Adorner As KeyValuePair(Of String, AADPAdorner) In Adorners
            Layers.AddRange(Adorner.Value.DrawMeLayers(Nothing))
        Next
        Return Layers
    End Function

    ''' <summary>
    ''' Returns the same detail layers that DrawMeLayers appends, with this parametric passed to
    ''' each detail.
    ''' </summary>
    Public Function DrawDrawingDetails() As ArrayList
        Dim Layers As New ArrayList
        For Each Detail As KeyValuePair(Of String, AADPDrawingDetail) In DrawingDetails
            Layers.AddRange(Detail.Value.DrawMe(Me))
        Next
        Return Layers
    End Function

    ''' <summary>
    ''' All reports go into one layer named "Dimension Reporting", each as a white dimension line
    ''' with the same text settings.
    ''' </summary>
    Public Overridable Function DrawDimensionReports(ReportLocations As StandardDimensionReportingLocations) As ArrayList
        Dim Layers As New ArrayList
        Dim Layer As New Primes.LayerContainer("Dimension Reporting")

        ' Width is drawn at StartY − 2 across the width, and height at StartX − 2 along the
        ' height. Radius is a 20-unit horizontal leader from (StartX + Width, StartY + Height),
        ' and the shape name sits at StartX + 50. Labels are rounded to DecimalTolerance digits,
        ' which Math.Round accepts only from 0 to 15.
        If ReportLocations.Width Then
            Layer.AddPrime(New Primes.DrawDimensionLine(CSng(StartX), CSng(StartY - 2), CSng(StartX + Width), CSng(StartY - 2), 0, "Width: " & Math.Round(Width, ReportLocations.DecimalTolerance).ToString(), 10, Color.White, "Arial", 0, Primes.DimensionOrientation.Horizontal, True))
        End If
        If ReportLocations.Height Then
            Layer.AddPrime(New Primes.DrawDimensionLine(CSng(StartX - 2), CSng(StartY), CSng(StartX - 2), CSng(StartY + Height), 0, "Height: " & Math.Round(Height, ReportLocations.DecimalTolerance).ToString(), 10, Color.White, "Arial", 0, Primes.DimensionOrientation.Vertical, True))
        End If
        If ReportLocations.Radius Then
            Layer.AddPrime(New Primes.DrawDimensionLine(CSng(StartX + Width), CSng(StartY + Height), CSng(StartX + Width + 20), CSng(StartY + Height), 0, "Radius: " & SharedLibrary.MathHelpers.Round(Radius, CDbl(ReportLocations.DecimalTolerance), TormeVex.GeneralMath.RoundDirection.Nearest), 10, Color.White, "Arial", 0, Primes.DimensionOrientation.Aligned, True))
        End If
        If ReportLocations.Shape Then
            Layer.AddPrime(New Primes.DrawDimensionLine(CSng(StartX + 50), CSng(StartY), CSng(StartX + 50), CSng(StartY + Height), 0, Shape.ToString(), 10, Color.White, "Arial", 0, Primes.DimensionOrientation.Vertical, True))
        End If

        ' Only line components get length labels. Each vector becomes a unit vector at the line's
        ' direction + π/2, and both endpoints shift by it, so the dimension sits 1 unit beside the
        ' line.
        If ReportLocations.ShowComponentDimensions Then
            For Each Component As IComponent In Components
                If Component.ComponentType = ComponentTypes.Line Then
                    Dim OffsetVector As VectorComponent = CType(Component, LineComponent).GetVector()
                    OffsetVector.GenerateFromMagnitudeAndDirection(1, OffsetVector.Direction + Math.PI / 2)
                    Dim LineStart As PointD = OffsetVector.GetDestinationPoint(Component.StartPoint)
                    Dim LineEnd As PointD = OffsetVector.GetDestinationPoint(Component.EndPoint)
                    Layer.AddPrime(New Primes.DrawDimensionLine(CSng(LineStart.X), CSng(LineStart.Y), CSng(LineEnd.X), CSng(LineEnd.Y), 0, CStr(Math.Round(Component.Length, ReportLocations.DecimalTolerance)), 10, Color.White, "Arial", 0, Primes.DimensionOrientation.Aligned, True))
                End If
            Next
        End If

        Layers.Add(Layer)
        Return Layers
    End Function

    ''' <summary>
    ''' Recalculates this parametric from its current state through the three-argument overload,
    ''' passing Nothing as the second argument.
    ''' </summary>
    Public Overridable Sub Recalculate()
        Recalculate(Me, Nothing, RecalculationDirections.FromCurrent)
    End Sub

End Class
