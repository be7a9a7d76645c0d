' Builds new drawing shapes from regions of this one. Each method picks seed points and edges and
' passes them to GetComponentsFromOuterCalculationV2 or GetFilledObject, whose returned components
' form the new shape. GetFilledObjectFromBottomLeftVertex seeds from a vertex and the edge leaving
' it at the smallest absolute direction. AdvancedCarve seeds from points 0.1 units along this
' shape's edges next to each crossing with a target shape. GetSubdividedADP seeds from points
' offset beside the midpoints between a bisecting shape's crossings with this one. Vertex matching
' uses a 0.001 tolerance on each axis.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports WeltaRia.PKLibrary.SharedLibrary.MathHelpers
Imports WeltaRia.PKLibrary.SharedLibrary.DrawingHelpers
Imports System.Xml.Serialization
Imports System.Drawing
Partial Public MustInherit Class AAdvacnedDrawingParametric
    Inherits ASerializableADP
    Implements IAdvancedDrawingParametric



    ''' <summary>
    ''' Rturns the filled object within the parametric from a reference point. Returns a florr plan with the same outer boundaries but filled with the given refence point.
    ''' </summary>
    ''' <param name="CompairComponents"></param>
    ''' <param name="FillSource"></param>
    ''' <returns></returns>
    Function GetFilledObjectFromBottomLeftVertex(CompairComponents As IComponent(), FillSource As PointD) As AAdvacnedDrawingParametric


        ' Returned with no components when no component touches FillSource or no starting edge is
        ' chosen, so callers should check Components.Count.
        Dim OutObj As New GeneralShapeParametric
        ' Placeholder pairing with a Nothing component list; it is replaced on the first match,
        ' and that Nothing list is why the Else branch checks IsNothing before adding.
        Dim PointCompairs As New PointComponentsParing(New PointD(), Nothing)
        Dim FoundPoint As Boolean = False
        'find components related to the source point
        For Each cp In CompairComponents
            Dim target As Boolean = False
            ' A component touches the fill point when either end is within 0.001 on both X and Y;
            ' which end matched is worked out again below to orient the vector.
            If Math.Abs(cp.StartPoint.X - FillSource.X) < 0.001 And Math.Abs(cp.StartPoint.Y - FillSource.Y) < 0.001 Then
                target = True
            ElseIf Math.Abs(cp.EndPoint.X - FillSource.X) < 0.001 And Math.Abs(cp.EndPoint.Y - FillSource.Y) < 0.001 Then
                target = True
            End If
            If target Then
                ' The first match creates the list with FillSource as source point, and later
                ' matches are appended to it.
                If Not FoundPoint Then
                    FoundPoint = True
                    PointCompairs = New PointComponentsParing(FillSource, New List(Of IComponent))
                    PointCompairs.Components.Add(cp)
                Else
                    If Not IsNothing(PointCompairs.Components) Then
                        PointCompairs.Components.Add(cp)
                    End If

                End If
            End If
        Next

        'if point was found find the bottom left extream component and follow it out in a clockwise manner
        If FoundPoint Then
            Dim TargetObject As IComponent = Nothing
            Dim TargetDirection As Double = Double.MaxValue
            Dim FoundComponents As New Dictionary(Of IComponent, IComponent)
            For Each Component In PointCompairs.Components
                ' The vector runs from the shared vertex out to the component's far end, so its
                ' direction describes the edge as it leaves the vertex.
                Dim PointVector As VectorComponent = Nothing
                If Math.Abs(Component.StartPoint.X - PointCompairs.SourcePoint.X) < 0.001 And Math.Abs(Component.StartPoint.Y - PointCompairs.SourcePoint.Y) < 0.001 Then
                    PointVector = New VectorComponent
                    PointVector.GenerateFromStartPointEndPoint(PointCompairs.SourcePoint, Component.EndPoint)
                ElseIf Math.Abs(Component.EndPoint.X - PointCompairs.SourcePoint.X) < 0.001 And Math.Abs(Component.EndPoint.Y - PointCompairs.SourcePoint.Y) < 0.001 Then
                    PointVector = New VectorComponent
                    PointVector.GenerateFromStartPointEndPoint(PointCompairs.SourcePoint, Component.StartPoint)
                End If

                If Not IsNothing(PointVector) Then
                    ' The edge leaving at the smallest absolute direction becomes the starting
                    ' edge. Strict less-than keeps the earliest component when two edges tie.
                    If PointVector.AbsoluteDirection < TargetDirection Then
                        TargetDirection = PointVector.AbsoluteDirection
                        TargetObject = Component
                    End If
                End If
            Next

            If Not IsNothing(FillSource) And Not IsNothing(TargetObject) Then
                Dim SingleCC As Boolean = False
                Dim CCScanVector As New VectorComponent
                CCScanVector.GenerateFromStartPointEndPoint(TargetObject.StartPoint, TargetObject.EndPoint)
                ' SingleCC comes from the chosen edge's own start-to-end direction, not from the
                ' vector away from the vertex. A direction of 0 or exactly π/2 gives True, while π
                ' or 3π/2 gives False.
                If CCScanVector.Direction > Math.PI * 3 / 2 Or CCScanVector.Direction <= Math.PI / 2 Then
                    SingleCC = True
                Else
                    SingleCC = False
                End If
                ' Starts and ends at FillSource with TargetObject as the first edge, using the
                ' full CompairComponents set.
                OutObj.Components.AddRange(AAdvacnedDrawingParametric.GetComponentsFromOuterCalculationV2(CompairComponents, FillSource, FillSource, TargetObject, SingleCC, True, 0))

            End If
            ' Runs only for a non-empty result. Components are ordered clockwise first so that
            ' location assignment and recalculated properties follow that order.
            If OutObj.Components.Count > 0 Then
                OutObj.SortComponentsClockwise()
                AssignGenericComponentLocations(OutObj.Components.ToArray)
                OutObj.RecalcuatePropertiesFromComponents()
            End If
        End If
        Return OutObj

    End Function



    ''' <summary>
    ''' Iterates through the vertixes of the target parameric and finds the internal/exterior connections to this parametric. Carves and returns floor plans from this parametric that excludes the areas described by the target parameric.
    ''' </summary>
    ''' <param name="TargetParametric"></param>
    ''' <returns></returns>
    Public Function AdvancedCarve(TargetParametric As AAdvacnedDrawingParametric) As AAdvacnedDrawingParametric()

        ' One shape is produced per crossing whose probe lies inside TargetParametric. Crossings
        ' already covered by an earlier result are skipped.
        Dim outputparametrics As New List(Of AAdvacnedDrawingParametric)
        ' Holds crossings that did not lead into the target and every vertex of shapes already
        ' produced, so the same region is not built twice.
        Dim UsedPoints As New List(Of PointD)
        Dim TargetComponent As IComponent = TargetParametric.Components(TargetParametric.Components.Count - 1)
        Dim FoundPoints As Boolean = False
        ' Every target edge is tested against every edge of this shape, so the work grows with the
        ' product of the two component counts.
        For Each Target In TargetParametric.Components
            For Each compair In Components
                For Each Point In Target.GetIntersectionPoints(compair)
                    ' isnewpoint turns True when the crossing is within 0.001 of a point already
                    ' in UsedPoints, and such a crossing is skipped.
                    Dim isnewpoint As Boolean = False
                    For Each up In UsedPoints
                        If Math.Abs(up.X - Point.X) < 0.001 And Math.Abs(up.Y - Point.Y) < 0.001 Then
                            isnewpoint = True
                            Exit For
                        End If
                    Next
                    If Not isnewpoint Then
                        ' Probe distance along this shape's edge, used to test which side of the
                        ' crossing lies inside the target.
                        Dim PointScanMagnitude As Double = 0.1
                        Dim TargetPoint As New PointD
                        Dim foundtargetpoint As Boolean = False
                        Dim ScanLineLine As VectorComponent = Nothing
                        ' On the edge's start the probe heads toward its end; on its end it heads
                        ' toward its start. Either way it moves along the edge instead of off it.
                        If Math.Abs(Point.X - compair.StartPoint.X) < 0.001 And Math.Abs(Point.Y - compair.StartPoint.Y) < 0.001 Then
                            ScanLineLine = New VectorComponent
                            ScanLineLine.GenerateFromStartPointEndPoint(compair.StartPoint, compair.EndPoint)
                            ScanLineLine.Magnitude = PointScanMagnitude
                            Dim TestPoint = ScanLineLine.GetDestinationPoint(compair.StartPoint)
                            If TargetParametric.IsPointInside(TestPoint) Then
                                foundtargetpoint = True
                            End If
                            TargetPoint = TestPoint
                        ElseIf Math.Abs(Point.X - compair.EndPoint.X) < 0.001 And Math.Abs(Point.Y - compair.EndPoint.Y) < 0.001 Then
                            ScanLineLine = New VectorComponent
                            ScanLineLine.GenerateFromStartPointEndPoint(compair.EndPoint, compair.StartPoint)
                            ScanLineLine.Magnitude = PointScanMagnitude
                            Dim TestPoint = ScanLineLine.GetDestinationPoint(compair.EndPoint)
                            If TargetParametric.IsPointInside(TestPoint) Then
                                foundtargetpoint = True
                            End If
                            TargetPoint = TestPoint
                        Else
                            'scan forward to the target parmeter
                            ScanLineLine = New VectorComponent
                            ' A mid-edge crossing is probed toward the start first and, only if
                            ' that probe is outside the target, toward the end. For an edge from
                            ' (0,0) to (10,0) crossed at (4,0), the probes are (3.9,0) then
                            ' (4.1,0).
                            ScanLineLine.GenerateFromStartPointEndPoint(Point, compair.StartPoint)
                            ScanLineLine.Magnitude = PointScanMagnitude
                            Dim TestPoint As PointD = Nothing
                            TestPoint = ScanLineLine.GetDestinationPoint(Point)
                            If TargetParametric.IsPointInside(TestPoint) Then
                                foundtargetpoint = True
                            Else
                                ScanLineLine.GenerateFromStartPointEndPoint(Point, compair.EndPoint)
                                ScanLineLine.Magnitude = PointScanMagnitude
                                TestPoint = ScanLineLine.GetDestinationPoint(Point)
                                If TargetParametric.IsPointInside(TestPoint) Then
                                    foundtargetpoint = True
                                End If
                            End If
                            ' TargetPoint keeps the last probe tried even when neither was inside;
                            ' it is used only when foundtargetpoint is True.
                            TargetPoint = TestPoint
                        End If

                        If foundtargetpoint Then
                            ' The clone keeps this shape's other data while its components are
                            ' replaced.
                            Dim NewObj = Me.Clone
                            Dim NewComponentCollection As New List(Of IComponent)
                            NewComponentCollection.AddRange(Me.Components)
                            NewComponentCollection.AddRange(TargetParametric.GetReversedComponents)
                            NewObj.Components.Clear()
                            ' Starts and ends at the inside probe, begins on the crossed edge
                            ' compair, and passes True for the flag that
                            ' GetFilledObjectFromBottomLeftVertex derives from edge direction.
                            NewObj.Components.AddRange(AAdvacnedDrawingParametric.GetComponentsFromOuterCalculationV2(NewComponentCollection.ToArray, TargetPoint, TargetPoint, compair, True, True, 0))
                            If NewObj.Components.Count > 0 Then
                                NewObj.SortComponentsClockwise()
                                ' Same post-processing as GetFilledObjectFromBottomLeftVertex,
                                ' with SimplifyComponents added between the clockwise sort and
                                ' location assignment.
                                NewObj.SimplifyComponents()
                                AssignGenericComponentLocations(NewObj.Components.ToArray)
                                NewObj.RecalcuatePropertiesFromComponents()
                            End If
                            ' The clone is added even when no components were returned.
                            outputparametrics.Add(NewObj)
                            ' Recording every vertex of the new shape stops later crossings on its
                            ' boundary from starting a duplicate build.
                            For Each c In NewObj.GetAllVerticies
                                UsedPoints.Add(c)
                            Next
                        Else
                            ' A crossing whose probes fell outside the target is recorded so it is
                            ' not probed again from another edge pair.
                            UsedPoints.Add(Point)
                        End If

                    End If
                Next
            Next
        Next
        Return outputparametrics.ToArray

    End Function



    ''' <summary>
    ''' Returns new floor plans that is the outer boundaries of the subdivided parameteric. The parameter FoundPoints returns the spacing points that the new parcels are based around.
    ''' </summary>
    ''' <param name="BisectingADP">The parmeteric that defines with area that will be used to bisect this ADP</param>
    ''' <param name="TestingResolution">The resolution in which the drawing will test if its within or outside of the BisectingADP, to increase the accuracy of the boolean operations</param>
    ''' <param name="FoundPoints">Returns the spacing points that the new parcels are based around</param>
    ''' <returns></returns>
    Public Function GetSubdividedADP(BisectingADP As AAdvacnedDrawingParametric, TestingResolution As Double, ByRef FoundPoints As List(Of PointD)) As AAdvacnedDrawingParametric()
        ' Stays empty when either this shape or the filtered bisecting set has no components, so
        ' an empty array is returned.
        Dim ReturnObj As New List(Of AAdvacnedDrawingParametric)
        Dim ThisObjectComponents As New List(Of IComponent)
        Dim BisectingComponents As New List(Of IComponent)
        Dim ComponentCollection As New List(Of IComponent)
        Dim SubdivisionPoints As New List(Of PointD)

        ' This shape's edges are used reversed, both for intersection tests and in the collection
        ' given to GetFilledObject.
        ThisObjectComponents.AddRange(Me.GetReversedComponents)
        For Each C In BisectingADP.Components
            Dim addcomponent As Boolean = True
            ' A bisecting line is dropped when both its ends lie on one of this shape's lines, so
            ' edges shared with the boundary make no cuts. Arcs are never dropped here.
            For Each S In Me.Components
                If C.ComponentType = ComponentTypes.Line And S.ComponentType = ComponentTypes.Line Then
                    If S.IsPointOnLine(C.StartPoint) And S.IsPointOnLine(C.EndPoint) Then
                        addcomponent = False
                        Exit For
                    End If
                End If
            Next
            If addcomponent Then
                BisectingComponents.Add(C)
            End If
        Next
        ComponentCollection.AddRange(ThisObjectComponents)
        ComponentCollection.AddRange(BisectingComponents)
        If ThisObjectComponents.Count > 0 And BisectingComponents.Count > 0 Then

            ' Each remaining bisecting edge is cut at its crossings with this shape. Midpoints
            ' between consecutive crossings, nudged sideways by TestingResolution, become seeds.
            For Each bc In BisectingComponents

                Select Case bc.ComponentType
                    Case ComponentTypes.Line
                        Dim bcv = CType(bc, LineComponent).GetVector
                        Dim dist As New List(Of Double)
                        For Each tc In ThisObjectComponents.ToArray

                            If tc.ComponentType = ComponentTypes.Line Then
                                Dim tv = CType(tc, LineComponent).GetVector
                                ' Only a direction difference under 0.0001 is skipped, so lines
                                ' pointing the opposite way are still intersected.
                                If Math.Abs(bcv.Direction - tv.Direction) < 0.0001 Then
                                    Continue For
                                End If
                            End If
                            For Each interpoint In bc.GetIntersectionPoints(tc)
                                Dim distvect As New VectorComponent
                                ' Crossings are stored as distances from the bisecting line's
                                ' start, so sorting them orders them along the line.
                                distvect.GenerateFromStartPointEndPoint(bc.StartPoint, interpoint)
                                dist.Add(distvect.Magnitude)
                            Next

                        Next
                        ' Each kept distance marks every other distance within 0.001 of it, and
                        ' each marked value is then removed once. For [2, 5, 5.0004] the value
                        ' 5.0004 is marked, giving [2, 5]. For [5, 5] one copy is removed, leaving
                        ' [5].
                        Dim remidx As New List(Of Double)
                        For i = 0 To dist.Count - 1
                            If remidx.Contains(dist(i)) Then Continue For
                            For t = 0 To dist.Count - 1
                                If Not i = t Then
                                    If Math.Abs(dist(i) - dist(t)) < 0.001 Then
                                        remidx.Add(dist(t))
                                    End If

                                End If
                            Next
                        Next
                        For Each idx In remidx
                            dist.Remove(idx)
                        Next
                        dist.Sort()
                        ' Each distinct crossing is reported through FoundPoints. It must already
                        ' be a list, since it is only appended to and never cleared.
                        For Each d In dist
                            Dim dv As New VectorComponent
                            dv.GenerateFromStartPointEndPoint(bc.StartPoint, bc.EndPoint)
                            dv.Magnitude = d
                            FoundPoints.Add(dv.GetDestinationPoint(bc.StartPoint))
                        Next
                        If dist.Count > 1 Then
                            Dim even As Boolean = False
                            Dim [rem] = dist.Count Mod 2
                            ' With sorted distances [2, 6] and TestingResolution 0.5, the seed is
                            ' the point 4 along the line from its start, moved 0.5 a quarter turn
                            ' (π/2 added to the line's direction) to one side.
                            For i = 1 To dist.Count - 1
                                Dim rv As New VectorComponent
                                rv.GenerateFromMagnitudeAndDirection(dist(i - 1) + ((dist(i) - dist(i - 1)) / 2), bcv.Direction)
                                Dim p = rv.GetDestinationPoint(bc.StartPoint)
                                rv.GenerateFromMagnitudeAndDirection(TestingResolution, bcv.Direction + (Math.PI / 2))
                                SubdivisionPoints.Add(rv.GetDestinationPoint(p))
                            Next

                        End If

                    Case ComponentTypes.Radius
                        Dim dist As New List(Of Double)
                        Dim dirs As New List(Of Double)
                        For Each tc In ThisObjectComponents.ToArray

                            ' An arc of this shape lying on the bisecting arc (same centre
                            ' BrabeRen, radius within 0.001, both ends on it) is not intersected,
                            ' so overlapping arcs add no cuts.
                            Dim addcomponent As Boolean = True
                            If tc.ComponentType = ComponentTypes.Radius Then
                                If SharedLibrary.MathHelpers.PointsAreEqual(CType(bc, RadiusComponent).BrabeRen, CType(tc, RadiusComponent).BrabeRen) _
                                AndAlso Math.Abs(CType(bc, RadiusComponent).Radius - CType(tc, RadiusComponent).Radius) < 0.001 _
                                AndAlso (bc.IsPointOnLine(tc.StartPoint) And bc.IsPointOnLine(tc.EndPoint)) Then
                                    addcomponent = False

                                End If
                            End If
                            If addcomponent Then
                                For Each interpoint In bc.GetIntersectionPoints(tc)

                                    Dim distvect As New VectorComponent
                                    ' A copy of the bisecting arc ending at the crossing gives the
                                    ' crossing's distance along the arc through Length, and its
                                    ' angle through EndAngle.
                                    Dim newrad As New RadiusComponent
                                    distvect.GenerateFromStartPointEndPoint(CType(bc, RadiusComponent).BrabeRen, interpoint)
                                    newrad.BrabeRen = CType(bc, RadiusComponent).BrabeRen
                                    newrad.Radius = CType(bc, RadiusComponent).Radius
                                    newrad.StartAngle = CType(bc, RadiusComponent).StartAngle
                                    ' When the start angle lies outside 0 to 2π, the crossing
                                    ' angle is shifted by 2π into the sweep's range. For a
                                    ' positive sweep starting at -π/2, a crossing at 7π/4 is
                                    ' stored as -π/4.
                                    If CType(bc, RadiusComponent).SweepAngle > 0 And newrad.StartAngle < 0 And distvect.Direction > newrad.StartAngle + Math.PI * 2 - 0.0001 Then
                                        newrad.EndAngle = distvect.Direction - Math.PI * 2
                                    ElseIf CType(bc, RadiusComponent).SweepAngle < 0 And newrad.StartAngle > Math.PI * 2 And distvect.Direction < newrad.StartAngle - Math.PI * 2 + 0.0001 Then
                                        newrad.EndAngle = distvect.Direction + Math.PI * 2
                                    Else
                                        newrad.EndAngle = distvect.Direction

                                    End If
                                    dist.Add(newrad.Length)
                                    dirs.Add(newrad.EndAngle)
                                Next
                            End If


                        Next
                        ' Same near-duplicate removal as for lines, but entries are removed by
                        ' index so each removed distance takes its paired angle out of dirs too.
                        Dim remidx As New List(Of Double)
                        For i = 0 To dist.Count - 1
                            If remidx.Contains(dist(i)) Then Continue For
                            For t = 0 To dist.Count - 1
                                If Not i = t Then
                                    If Math.Abs(dist(i) - dist(t)) < 0.001 Then
                                        remidx.Add(dist(t))
                                    End If

                                End If
                            Next
                        Next
                        For Each idx In remidx
                            Dim k As Integer = dist.IndexOf(idx)
                            If k >= 0 Then
                                dist.RemoveAt(k)
                                dirs.RemoveAt(k)
                            End If
                        Next
                        ' The two lists are sorted separately. From here on, only the angles in
                        ' dirs place the found points and the seeds.
                        dist.Sort()
                        dirs.Sort()
                        For Each d In dirs
                            Dim dv As New VectorComponent
                            dv.GenerateFromMagnitudeAndDirection(CType(bc, RadiusComponent).Radius, d)
                            FoundPoints.Add(dv.GetDestinationPoint(CType(bc, RadiusComponent).BrabeRen))
                        Next
                        If dist.Count > 1 Then
                            Dim even As Boolean = False
                            Dim [rem] = dist.Count Mod 2
                            ' Seeds sit at the mean of consecutive sorted angles; both branches
                            ' build the same vector of length Radius from the centre.
                            For i = 1 To dist.Count - 1
                                Dim rv As New VectorComponent
                                If CType(bc, RadiusComponent).SweepAngle > 0 Then

                                    rv.GenerateFromMagnitudeAndDirection(CType(bc, RadiusComponent).Radius, dirs(i - 1) + ((dirs(i) - dirs(i - 1)) / 2))
                                Else
                                    rv.GenerateFromMagnitudeAndDirection(CType(bc, RadiusComponent).Radius, dirs(i - 1) + ((dirs(i) - dirs(i - 1)) / 2))
                                End If
                                Dim p = rv.GetDestinationPoint(CType(bc, RadiusComponent).BrabeRen)
                                ' For a positive sweep the seed moves TestingResolution back
                                ' toward the centre (direction plus π). Otherwise the radial
                                ' vector is shortened to TestingResolution, moving the seed that
                                ' far outward from the circle.
                                If CType(bc, RadiusComponent).SweepAngle > 0 Then
                                    rv.GenerateFromMagnitudeAndDirection(TestingResolution, rv.Direction + (Math.PI))
                                Else
                                    rv.Magnitude = TestingResolution

                                End If

                                SubdivisionPoints.Add(rv.GetDestinationPoint(p))
                            Next

                        End If
                End Select
            Next
            If SubdivisionPoints.Count > 0 Then

                ' A seed becomes a parcel only when it is inside this shape and not inside any
                ' parcel already built, so each region is filled once.
                For Each p In SubdivisionPoints
                    Dim radd As Boolean = True
                    If Not Me.IsPointInside(p) Then
                        radd = False
                    Else
                        For Each r In ReturnObj
                            If r.IsPointInside(p) Then radd = False

                        Next
                    End If

                    If radd Then
                        Dim NewLCADP As New GeneralShapeParametric
                        ' GetFilledObject receives the seed and ComponentCollection (this shape's
                        ' reversed edges plus the kept bisecting edges), and its result is copied
                        ' into a fresh GeneralShapeParametric.
                        DirectCast(NewLCADP, AAdvacnedDrawingParametric).CopyFromExisting(NewLCADP.GetFilledObject(ComponentCollection.ToArray, p))
                        If NewLCADP.Components.Count > 0 Then
                            ReturnObj.Add(NewLCADP)
                        End If

                        ' The seed is reported whether or not the fill returned components.
                        FoundPoints.Add(p)
                    End If
                Next


            Else
                ' With no seeds, the shape itself, not a copy, is the single result.
                ReturnObj.Add(Me)
            End If
        End If

        Return ReturnObj.ToArray

    End Function


End Class
